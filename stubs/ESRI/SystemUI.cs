// Stand-in for ArcObjects ESRI.ArcGIS.SystemUI (menu and toolbar definitions), see README.md.
namespace ESRI.ArcGIS.SystemUI
{
    /// <summary>One entry of a menu or toolbar: the ProgID of a command or menu, and whether a new group starts there.</summary>
    public interface IItemDef
    {
        string ID { get; set; }
        bool Group { get; set; }
    }

    /// <summary>Implemented by the plug-in's menu class (exactly these four members).</summary>
    public interface IMenuDef
    {
        string Caption { get; }
        void GetItemInfo(int pos, IItemDef itemDef);
        int ItemCount { get; }
        string Name { get; }
    }

    /// <summary>Implemented by the plug-in's toolbar class (exactly these four members).</summary>
    public interface IToolBarDef
    {
        string Caption { get; }
        void GetItemInfo(int pos, IItemDef itemDef);
        int ItemCount { get; }
        string Name { get; }
    }

    /// <summary>What the host hands to GetItemInfo and then reads back.</summary>
    public class ItemDefClass : IItemDef
    {
        public string ID { get; set; }
        public bool Group { get; set; }
    }
}
