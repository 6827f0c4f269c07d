// Stand-in for ArcObjects ESRI.ArcGIS.Utility.BaseClasses (BaseCommand) and ESRI.ArcGIS.Utility.CATIDs
// (MxCommandBars component-category registration), see README.md.
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace ESRI.ArcGIS.Utility.BaseClasses
{
    /// <summary>Base class of a command: ArcMap creates it by ProgID, calls OnCreate with the
    /// application, reads its caption, bitmap and state, and calls OnClick when it is clicked.</summary>
    public abstract class BaseCommand
    {
        protected string m_caption;

        protected BaseCommand()
        {
        }

        /// <summary>Handle of the command's bitmap; 0 for none.</summary>
        public virtual int Bitmap { get { return 0; } }
        public virtual string Caption { get { return m_caption; } }
        public virtual string Category { get { return ""; } }
        public virtual string Message { get { return Tooltip; } }
        public virtual string Tooltip { get { return Caption; } }
        public virtual bool Checked { get { return false; } }
        public virtual bool Enabled { get { return true; } }

        public abstract void OnClick();
        public abstract void OnCreate(object hook);
    }
}

namespace ESRI.ArcGIS.Utility.CATIDs
{
    /// <summary>The component category "ESRI Mx CommandBars": the classes that ArcMap shows as menus and toolbars.</summary>
    public static class MxCommandBars
    {
        private const string CategoryKey =
            @"Software\Classes\Component Categories\{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}\Implementations";

        /// <summary>regKey is the class's registration key, e.g. HKEY_CLASSES_ROOT\CLSID\{...}.</summary>
        public static void Register(string regKey)
        {
            string id = ClassId(regKey);
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(CategoryKey + "\\" + id))
            {
                // Mono's registry keeps key names in lower case: the value keeps the CLSID as given.
                key.SetValue("", id);
            }
        }

        public static void Unregister(string regKey)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(CategoryKey, true))
            {
                if (key != null)
                    key.DeleteSubKeyTree(ClassId(regKey), false);
            }
        }

        /// <summary>The {CLSID}s registered in the category (read by the ArcMap stand-in).</summary>
        public static string[] RegisteredClasses()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(CategoryKey))
            {
                if (key == null)
                    return new string[0];
                List<string> ids = new List<string>();
                foreach (string name in key.GetSubKeyNames())
                {
                    using (RegistryKey sub = key.OpenSubKey(name))
                    {
                        object id = sub == null ? null : sub.GetValue("");
                        ids.Add(id is string && ((string)id).Length > 0 ? (string)id : name);
                    }
                }
                return ids.ToArray();
            }
        }

        private static string ClassId(string regKey)
        {
            if (string.IsNullOrEmpty(regKey))
                throw new ArgumentException("No registration key given.", "regKey");
            string id = regKey.TrimEnd('\\');
            id = id.Substring(id.LastIndexOf('\\') + 1);
            if (id.Length == 0)
                throw new ArgumentException("The registration key names no class: " + regKey, "regKey");
            return id;
        }
    }
}
