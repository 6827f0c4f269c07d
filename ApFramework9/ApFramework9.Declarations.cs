namespace ApFramework9
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using ESRI.ArcGIS.ArcMapUI;
    using ESRI.ArcGIS.Carto;
    using ESRI.ArcGIS.DataSourcesRaster;
    using ESRI.ArcGIS.Display;
    using ESRI.ArcGIS.Framework;
    using ESRI.ArcGIS.Geodatabase;
    using ESRI.ArcGIS.Geometry;
    using MSXML2;

    /// <summary>
    /// Keys of the server's resource strings: node names, attribute names and parameter keys of the
    /// XML configuration, and the keys of the dCollection that GetApLayersByCollection reads.
    /// ApProgWorkMgr.GetResString gives the string of each.
    /// </summary>
    [Guid("0F2B7C61-3E0A-4C58-9B4D-6A1E2D5F7C30")]
    public enum ApKeyConstants
    {
        K_T_TAG_NODE_CONST = 0,
        K_APUTILS_PF_CONFIGS_APPNAMES = 1,
        tvKey_Application_Program = 2,
        K_XMLNODE_ProgramNode = 3,
        K_XMLNODE_ApplicationFunctionConfigs = 4,
        K_XMLNODE_ApplicationFunctionConfig = 5,
        K_XMLNODE_Datasets = 6,
        K_XMLATTR_FunctionName = 7,
        K_XMLATTR_ActiveNode = 8,
        K_STR_TAG_NAME_CONST = 9,
        K_STR_ID_CONST = 10,
        K_T_FUNCTIONCONFIGS_CONST = 11,
        K_T_FUNCTIONCONFIG_CONST = 12,
        K_T_APLAYERS_CONST = 13,
        K_LOCATIONFOLDER = 14,
        strFunctionKeyWord = 15,
        strLayers = 16,
        strLayerName = 17,
        lb_MapFileName = 18,
        strHelpFileNameParam = 19,
        tb_HelpFileName = 20,
        strHelpTopicParam = 21,
        lb_HelpTopic = 22,
        strCheckByLayer = 23,
        lb_ReturnValueOptions = 24,
        strCheckByMap = 25,
        lb_MapName = 26,
        strConfigNodeName = 27,
        tb_ConfigNodeName = 28
    }

    [Guid("5C0E8A43-9D27-4B61-8E3F-2A7D4C1B9E05")]
    public enum ApHas
    {
        E_HasNot = 0
    }

    [Guid("7A3D1F92-4E6B-4C85-A0D7-3B9E2F6C8D14")]
    public enum ApFieldMustExist
    {
        K_FALSE = 0,
        K_TRUE = 1
    }

    /// <summary>
    /// The general utilities of the server: the members IxtaZa calls, with ApUtilsGenClass's signatures
    /// and DispIds.
    /// </summary>
    [Guid("3E6F0B2D-8C41-4A97-B5E2-9D7A1C3F6E28")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _ApUtilsGen
    {
        [DispId(1610809352)]
        IRasterDataset OpenRasterDataset([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FileName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string Path, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IRasterWorkspace pRasterWK);

        [DispId(1610809353)]
        IRasterWorkspace OpenRasterWorkspace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sPath);

        /// <summary>Both workspace openers return the workspace as IUnknown (object), Nothing on failure.</summary>
        [DispId(1610809384)]
        object OpenAccessWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

        [DispId(1610809385)]
        object OpenVectorWorkSpace([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sLocation, [In] [Out] [ComAliasName("stdole.OLE_HANDLE")] ref int hParentHwnd);

        [DispId(1610809424)]
        string GetMapElementName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMxDocument pMxDoc, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sName, [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap);

        [DispId(1610809426)]
        ILayer GetpLayerByDatasetName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string sDataSetNameIn, [In] [MarshalAs(UnmanagedType.BStr)] string WorkspacePath = "");

        [DispId(1610809451)]
        IRgbColor GetRGBColor([In] [Out] ref int yourRed, [In] [Out] ref int yourGreen, [In] [Out] ref int yourBlue);

        [DispId(1610809452)]
        ILayer GetpLayerByName([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IMap pMap, [In] [MarshalAs(UnmanagedType.BStr)] string LayerName, [In] [Out] [Optional] [DefaultParameterValue(false)] [MarshalAs(UnmanagedType.Struct)] ref object bCaseSensitive);

        /// <summary>The folder of the map document, ending with a backslash.</summary>
        [DispId(1610809477)]
        string GetMxdPath([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref AppRef pApp);

        [DispId(1610809494)]
        bool Try2RegisterAsVersioned([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IDataset TargetDataset, [In] [Out] [Optional] [DefaultParameterValue(true)] ref bool AsVersioned);

        [DispId(1610809500)]
        IFeatureClass OpenFeatureClass([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref IFeatureWorkspace pFeatureWorkspace, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FeatureClassName);
    }

    [Guid("3E6F0B2D-8C41-4A97-B5E2-9D7A1C3F6E28")]
    [ComImport()]
    [CoClass(typeof(ApUtilsGenStandIn))]
    public interface ApUtilsGen : _ApUtilsGen
    {
    }

    /// <summary>
    /// An ordered collection of values under string keys. Add and GetValue take their arguments by
    /// reference, as the COM server declares them.
    /// </summary>
    [Guid("B4E1D2C7-6A39-4F05-9C8B-1E7D3A5F2B96")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _dCollection : IEnumerable
    {
        [DispId(0x60690002)]
        bool Add([In, Out] [MarshalAs(UnmanagedType.Struct)] ref object objNewMember, [In, Out] [MarshalAs(UnmanagedType.BStr)] ref string sKey);

        /// <summary>The value under sKey, or Nothing when there is none.</summary>
        [DispId(0x60690005)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetValue([In, Out] [MarshalAs(UnmanagedType.BStr)] ref string sKey);

        [DispId(0x6069000E)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetValueString([In, Out] [MarshalAs(UnmanagedType.BStr)] ref string sKey);

        /// <summary>The keys in the order they were added.</summary>
        [DispId(0x6069000C)]
        [return: MarshalAs(UnmanagedType.Interface)]
        VBA.Collection ReturnKeys();

        [DispId(-4)]
        [TypeLibFunc(((short)(64)))]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }

    [Guid("B4E1D2C7-6A39-4F05-9C8B-1E7D3A5F2B96")]
    [ComImport()]
    [CoClass(typeof(dCollectionStandIn))]
    public interface dCollection : _dCollection
    {
    }

    /// <summary>A keyed collection of ApLayer, enumerated in the order of adding.</summary>
    [Guid("D8A3F5E1-2B74-4C96-8E0A-5F1C7B3D9A42")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    public interface _ApLayers : IEnumerable
    {
        [DispId(0x60030002)]
        bool Add([In, Out, MarshalAs(UnmanagedType.Interface)] ref ApLayer oApLayer, [MarshalAs(UnmanagedType.BStr), In, Out, Optional] ref string sKey);

        [DispId(0x68030004)]
        int Count { get; }

        [DispId(-4)]
        [TypeLibFunc(((short)(64)))]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        /// <summary>Creates an ApLayer (not added); omitted arguments take the declared defaults.</summary>
        [DispId(0x60030013)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ApLayer Create([MarshalAs(UnmanagedType.BStr), In, Out] ref string TagName, [In, Out] ref bool ForInput, [Optional, Out, In] ref ApLayerType LayerType, [Optional, Out, In] ref ApLayerCreation CanCreate, [Out, Optional, In, MarshalAs(UnmanagedType.Interface)] ref ApFields Fields, [Optional, Out, In, DefaultParameterValue(esriGeometryType.esriGeometryPoint)] ref esriGeometryType ShapeType, [In, Out, DefaultParameterValue(esriFeatureType.esriFTSimple), Optional] ref esriFeatureType FeatureType, [Optional, Out, In, DefaultParameterValue(false)] ref bool AllowNull, [MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("")] ref string Name, [Optional, DefaultParameterValue(""), Out, In, MarshalAs(UnmanagedType.BStr)] ref string Desc, [In, Out, DefaultParameterValue(""), Optional, MarshalAs(UnmanagedType.BStr)] ref string Alias, [In, Out, DefaultParameterValue(""), Optional, MarshalAs(UnmanagedType.BStr)] ref string SubTypeName, [Optional, Out, In, DefaultParameterValue(ApHas.E_HasNot)] ref ApHas hasZ, [In, Out, DefaultParameterValue(ApHas.E_HasNot), Optional] ref ApHas hasM, [Optional, Out, In, DefaultParameterValue(""), MarshalAs(UnmanagedType.BStr)] ref string strLayerKey, [Optional, In, Out, DefaultParameterValue(true)] ref bool AllowNullWhenExistIn);

        /// <summary>The layers as XML text, each line prefixed with LeadingSpaces.</summary>
        [DispId(0x60030014)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString([MarshalAs(UnmanagedType.BStr), Optional, In, Out, DefaultParameterValue("")] ref string LeadingSpaces);
    }

    [Guid("D8A3F5E1-2B74-4C96-8E0A-5F1C7B3D9A42")]
    [ComImport()]
    [CoClass(typeof(ApLayersStandIn))]
    public interface ApLayers : _ApLayers
    {
    }

    /// <summary>
    /// A configured layer: what the configuration says of it, and the map layer (pLayer) or table
    /// (pTable) it was matched to.
    /// </summary>
    [Guid("C5751A30-9304-45C0-A2D3-AF2EA19AF97A")]
    [ComImport()]
    [CoClass(typeof(ApLayerStandIn))]
    public interface ApLayer : _ApLayer
    {
        [DispId(1745027072)]
        string TagName { get; }

        [DispId(1745027073)]
        string Name { get; }

        [DispId(1745027074)]
        string Alias { get; }

        [DispId(1745027075)]
        string Desc { get; }

        [DispId(1745027076)]
        ApLayerType LayerType { get; }

        [DispId(1745027077)]
        esriGeometryType ShapeType { get; }

        [DispId(1745027078)]
        bool ForInput { get; set; }

        /// <summary>"KEY=VALUE;KEY=VALUE", read by GetAdditionalParams.</summary>
        [DispId(1745027079)]
        string AdditionalParams { get; set; }

        [DispId(1745027080)]
        ILayer pLayer { get; set; }

        [DispId(1745027081)]
        ITable pTable { get; }

        [DispId(1745027090)]
        ApFields Fields { get; }
    }

    [Guid("B9D82623-744B-48C7-A43C-62E93253757E")]
    [ComImport()]
    [CoClass(typeof(ApFieldsClass))]
    public interface ApFields : _ApFields
    {
        [DispId(1745027072)]
        int Count { get; }
    }

    [Guid("A9C665E6-AFB5-4A67-A8FB-B7E2BAD7A5F3")]
    [ComImport()]
    [CoClass(typeof(ApFieldClass))]
    public interface ApField : _ApField
    {
        [DispId(1745027072)]
        string TagName { get; }

        [DispId(1745027073)]
        string Name { get; }

        [DispId(1745027074)]
        string Alias { get; }

        [DispId(1745027075)]
        ApFieldMustExist MustExist { get; set; }

        [DispId(1745027076)]
        bool Required { get; set; }

        [DispId(1745027077)]
        object Value { get; set; }

        /// <summary>The index of the field in the cursor being read, -1 when it has none.</summary>
        [DispId(1745027078)]
        int index { get; set; }

        [DispId(1745027079)]
        string AdditionalParams { get; set; }
    }

    /// <summary>Path queries and edits over the configuration document.</summary>
    [Guid("E2C7A9B4-5D13-4F68-9A0E-8B6D2F4C1A73")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    [CoClass(typeof(ApXmlMgrClass))]
    public interface ApXmlMgr
    {
        /// <summary>The node at a path from the document ("Root/Child/Node[@Attr='value']/...").</summary>
        [DispId(1610809344)]
        IXMLDOMNode GetNodeByName([MarshalAs(UnmanagedType.BStr)] string sPath, [Optional, DefaultParameterValue(null)] IXMLDOMNode pStartNode);

        /// <summary>The attribute's value; sDefault (or "") when the node or attribute is missing.</summary>
        [DispId(1610809345)]
        string GetAttributeValue(IXMLDOMNode pNode, [MarshalAs(UnmanagedType.BStr)] string sAttrName, [Optional, DefaultParameterValue("")] string sDefault);

        /// <summary>The first child matching "Name" or "Name[@Attr='value']"; Nothing when none.</summary>
        [DispId(1610809346)]
        IXMLDOMNode GetChildNodeByName(IXMLDOMNode pNode, [MarshalAs(UnmanagedType.BStr)] string sName, [Optional, DefaultParameterValue(true)] bool bChildOnly);

        [DispId(1610809347)]
        IXMLDOMNodeList GetChildNodesByName(IXMLDOMNode pNode, [MarshalAs(UnmanagedType.BStr)] string sName);

        [DispId(1610809348)]
        string GetFullPath(IXMLDOMNode pNode);

        /// <summary>A new element of the document (not yet placed).</summary>
        [DispId(1610809349)]
        IXMLDOMNode CreateNode([MarshalAs(UnmanagedType.BStr)] string sName, [MarshalAs(UnmanagedType.BStr)] string sText, tagDOMNodeType NodeType, IXMLDOMNode pParent);

        /// <summary>Appends pChild under pParent, replacing the children of the same name.</summary>
        [DispId(1610809350)]
        IXMLDOMNode InsertNodeUnder(IXMLDOMNode pParent, IXMLDOMNode pChild, [Optional, DefaultParameterValue(true)] bool bReplace);
    }

    [Guid("F1B8D3A6-7C29-4E54-B0A1-6D9E3C5F2B87")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    [CoClass(typeof(ApErrorClass))]
    public interface ApError
    {
        [DispId(1745027072)]
        string Description { get; }
    }

    /// <summary>
    /// The ArcMap extension "ApFramework9.ApProgWorkMgr": the program's XML configuration, its
    /// resource strings, layers and messages.
    /// </summary>
    [Guid("9D4A6E2B-1F83-4C07-A5B9-2E8C7D3F1A64")]
    [ComImport()]
    [TypeLibType(((short)(4304)))]
    [CoClass(typeof(ApProgWorkMgrClass))]
    public interface ApProgWorkMgr
    {
        [DispId(1745027072)]
        IApplication pApp { get; }

        [DispId(1745027073)]
        IMxDocument pMxDoc { get; }

        [DispId(1745027074)]
        IMap pMap { get; }

        [DispId(1745027075)]
        ApUtilsGen pUtils { get; }

        [DispId(1745027076)]
        ApXmlMgr pXMLMgr { get; }

        [DispId(1745027077)]
        int iProgDebug { get; set; }

        /// <summary>Reads the configuration file; returns the configuration node name, "" on failure.</summary>
        [DispId(1610809344)]
        string LoadXml([MarshalAs(UnmanagedType.BStr)] string sFileName);

        [DispId(1610809345)]
        string GetResString(ApKeyConstants Key);

        [DispId(1610809346)]
        string GetHelpFileName([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName);

        [DispId(1610809347)]
        string GetProgramParam([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sParamName);

        /// <summary>The program parameter node sKey of an application, or of one of its map elements; created when missing.</summary>
        [DispId(1610809348)]
        IXMLDOMNode GetProgramParamNode([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sKey, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809349)]
        IXMLDOMNode GetMapViewsNode([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName);

        [DispId(1610809350)]
        IXMLDOMNode GetFunctionNode([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sFunctionName, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809351)]
        string GetFunctionParam([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sFunctionName, [MarshalAs(UnmanagedType.BStr)] string sParamName, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809352)]
        IXMLDOMNode GetFunctionParamNode([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sFunctionName, [MarshalAs(UnmanagedType.BStr)] string sParamName, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        /// <summary>Sets the text of an existing function parameter; False when the function or the parameter is missing.</summary>
        [DispId(1610809353)]
        bool SetFunctionParam([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sFunctionName, [MarshalAs(UnmanagedType.BStr)] string sParamName, [MarshalAs(UnmanagedType.BStr)] string sValue, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809354)]
        string GetElementName(IMap pMap);

        /// <summary>The ApLayers described by the children of pNode, keyed by their attribute sKeyAttr.</summary>
        [DispId(1610809355)]
        ApLayers GetApLayers(IXMLDOMNode pNode, [MarshalAs(UnmanagedType.BStr)] string sKeyAttr);

        /// <summary>Matches the layers to the map; "0" holds the matched ApLayers (Nothing on failure), "1" an ApError.</summary>
        [DispId(1610809356)]
        dCollection GetApLayersByCollection(ApLayers pApLayers, dCollection pParams);

        [DispId(1610809357)]
        bool SetVectorLocation([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sLocation, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809358)]
        bool SetRasterLocation([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sLocation, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809359)]
        bool SetTimeSeriesLocation([MarshalAs(UnmanagedType.BStr)] string sConfigNodeName, [MarshalAs(UnmanagedType.BStr)] string sLocation, [MarshalAs(UnmanagedType.BStr)] string sMapElementName);

        [DispId(1610809360)]
        void SetMsg([MarshalAs(UnmanagedType.BStr)] string sMsg);

        [DispId(1610809361)]
        void Write2LogFile([MarshalAs(UnmanagedType.BStr)] string sMsg, [Optional, DefaultParameterValue(true)] bool bTimeStamp);

        [DispId(1610809362)]
        void ShowMsgBox([MarshalAs(UnmanagedType.BStr)] string sMsg, [MarshalAs(UnmanagedType.BStr)] string sTitle, object pOwner, [Optional, DefaultParameterValue(VBRUN.FormShowConstants.vbModal)] VBRUN.FormShowConstants Modal);
    }
}
