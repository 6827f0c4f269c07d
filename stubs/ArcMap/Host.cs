// Stand-in for the ArcMap host program: the host's part only. It registers a plug-in as regasm does
// (--register / --unregister), opens a document folder, loads ArcMap's extensions, creates classes by
// ProgID and builds the command bars registered in MxCommandBars, see README.md.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Utility.BaseClasses;
using Microsoft.Win32;

namespace ArcMap
{
    public static class Host
    {
        /// <summary>Per-user class registrations (HKEY_CURRENT_USER\Software\Classes), Mono's registry here.</summary>
        private const string ClassesKey = @"Software\Classes\";

        /// <summary>The extensions ArcMap loads into every document.</summary>
        private static readonly string[] ExtensionProgIds = { "ApFramework9.ApProgWorkMgr", "esriCore.editor" };

        // ---------------------------------------------------------------- registration (regasm)

        /// <summary>Registers (or unregisters) every public class of the assembly that has a CLSID: records
        /// ProgID and CLSID with the assembly path, and calls the class's [ComRegisterFunction]
        /// ([ComUnregisterFunction]) methods with "HKEY_CLASSES_ROOT\CLSID\{CLSID}". Returns the classes done.</summary>
        public static int Register(string assemblyPath, bool unregister)
        {
            string path = Path.GetFullPath(assemblyPath);
            Assembly assembly = Assembly.LoadFrom(path);
            int count = 0;
            foreach (Type type in assembly.GetExportedTypes())
            {
                string clsid = ClassIdOf(type);
                if (!type.IsClass || type.IsAbstract || clsid == null)
                    continue;
                string progId = ProgIdOf(type);
                string regKey = @"HKEY_CLASSES_ROOT\CLSID\" + clsid;
                if (unregister)
                {
                    CallRegistrationMethods(type, typeof(ComUnregisterFunctionAttribute), regKey);
                    Registry.CurrentUser.DeleteSubKeyTree(ClassesKey + progId, false);
                    Registry.CurrentUser.DeleteSubKeyTree(ClassesKey + @"CLSID\" + clsid, false);
                }
                else
                {
                    foreach (string key in new[] { ClassesKey + progId, ClassesKey + @"CLSID\" + clsid })
                        using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key))
                        {
                            k.SetValue("ProgID", progId);
                            k.SetValue("CLSID", clsid);
                            k.SetValue("Class", type.FullName);
                            k.SetValue("Assembly", path);
                        }
                    CallRegistrationMethods(type, typeof(ComRegisterFunctionAttribute), regKey);
                }
                Console.WriteLine((unregister ? "Unregistered " : "Registered ") + progId + " " + clsid);
                count++;
            }
            return count;
        }

        /// <summary>Calls the static methods marked with the attribute, of the class and its bases, as
        /// regasm does: with the registration key (a string parameter) or the class (a Type parameter).</summary>
        private static void CallRegistrationMethods(Type type, Type attribute, string regKey)
        {
            for (Type t = type; t != null && t != typeof(object); t = t.BaseType)
                foreach (MethodInfo m in t.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                {
                    if (!m.IsDefined(attribute, false))
                        continue;
                    ParameterInfo[] ps = m.GetParameters();
                    if (ps.Length != 1)
                        continue;
                    object arg = ps[0].ParameterType == typeof(Type) ? (object)type : regKey;
                    try
                    {
                        m.Invoke(null, new[] { arg });
                    }
                    catch (TargetInvocationException e)
                    {
                        throw new InvalidOperationException(t.FullName + "." + m.Name + " failed: " + e.InnerException.Message, e.InnerException);
                    }
                }
        }

        /// <summary>"{CLSID}" in upper case from GuidAttribute or VB's ComClassAttribute.ClassID; null for none.</summary>
        public static string ClassIdOf(Type type)
        {
            GuidAttribute guid = (GuidAttribute)Attribute.GetCustomAttribute(type, typeof(GuidAttribute), false);
            string id = guid != null ? guid.Value : null;
            if (string.IsNullOrEmpty(id))
            {
                Microsoft.VisualBasic.ComClassAttribute cc = (Microsoft.VisualBasic.ComClassAttribute)
                    Attribute.GetCustomAttribute(type, typeof(Microsoft.VisualBasic.ComClassAttribute), false);
                id = cc != null ? cc.ClassID : null;
            }
            return string.IsNullOrEmpty(id) ? null : "{" + new Guid(id).ToString().ToUpperInvariant() + "}";
        }

        /// <summary>The ProgID of a class: its ProgIdAttribute, else namespace.class name.</summary>
        public static string ProgIdOf(Type type)
        {
            ProgIdAttribute p = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute), false);
            return p != null ? p.Value : type.FullName;
        }

        /// <summary>The ProgID registered for a CLSID, or null.</summary>
        public static string ProgIdFromClassId(string clsid)
        {
            using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ClassesKey + @"CLSID\" + clsid))
                return k == null ? null : k.GetValue("ProgID") as string;
        }

        // ---------------------------------------------------------------- documents and classes

        /// <summary>The application with the document folder opened and ArcMap's extensions loaded.</summary>
        public static AppRef OpenDocument(string documentFolder)
        {
            AppRef app = new AppRef(documentFolder);
            foreach (string progId in ExtensionProgIds)
            {
                object extension = CreateObject(progId);
                if (extension == null)
                {
                    Console.Error.WriteLine("ArcMap: no class provides the extension " + progId + "; not loaded.");
                    continue;
                }
                // AddExtension records it under its ProgID and calls IExtension.Startup(ref app).
                app.AddExtension(progId, extension);
            }
            return app;
        }

        /// <summary>A new instance of the class with that ProgID: from the assembly registered for it,
        /// else from the loaded assemblies, else from the program folder's assemblies; null when none has it.</summary>
        public static object CreateObject(string progId)
        {
            Type type = FindClass(progId);
            return type == null ? null : Activator.CreateInstance(type);
        }

        private static Type FindClass(string progId)
        {
            if (string.IsNullOrEmpty(progId))
                return null;
            Type type = null;
            using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ClassesKey + progId))
            {
                string path = k == null ? null : k.GetValue("Assembly") as string;
                if (path != null && File.Exists(path))
                    type = ClassIn(Assembly.LoadFrom(path), progId);
            }
            HashSet<string> searched = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (type != null)
                    return type;
                if (a.IsDynamic)
                    continue;
                searched.Add(a.Location);
                type = ClassIn(a, progId);
            }
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            List<string> files = new List<string>(Directory.GetFiles(dir, "*.dll"));
            files.AddRange(Directory.GetFiles(dir, "*.exe"));
            foreach (string file in files)
            {
                if (type != null)
                    return type;
                if (searched.Contains(Path.GetFullPath(file)))
                    continue;
                try { type = ClassIn(Assembly.LoadFrom(file), progId); }
                catch (BadImageFormatException) { }
                catch (FileLoadException) { }
            }
            return type;
        }

        private static Type ClassIn(Assembly assembly, string progId)
        {
            Type[] types;
            try { types = assembly.GetTypes(); }
            catch (ReflectionTypeLoadException e) { types = e.Types; }
            foreach (Type t in types)
                if (t != null && t.IsClass && !t.IsAbstract && !t.IsImport &&
                    string.Equals(ProgIdOf(t), progId, StringComparison.OrdinalIgnoreCase))
                    return t;
            return null;
        }

        // ---------------------------------------------------------------- command bars

        /// <summary>One ToolStrip per toolbar (IToolBarDef) registered in MxCommandBars, in the order of
        /// registration. Menus registered there are offered by ArcMap only for customizing: not shown.</summary>
        public static List<ToolStrip> BuildCommandBars(IApplication app)
        {
            List<ToolStrip> bars = new List<ToolStrip>();
            CommandCache commands = new CommandCache(app);
            foreach (string clsid in ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.RegisteredClasses())
            {
                string progId = ProgIdFromClassId(clsid);
                IToolBarDef def = progId == null ? null : commands.Get(progId) as IToolBarDef;
                if (def == null)
                    continue;
                ToolStrip bar = new ToolStrip { Name = def.Name, Text = def.Caption, GripStyle = ToolStripGripStyle.Visible };
                bar.Items.Add(new ToolStripLabel(def.Caption) { Font = new System.Drawing.Font(bar.Font, System.Drawing.FontStyle.Bold) });
                bar.Items.Add(new ToolStripSeparator());
                AddItems(bar.Items, def.ItemCount, def.GetItemInfo, commands, false);
                bars.Add(bar);
            }
            return bars;
        }

        private static void AddItems(ToolStripItemCollection items, int count, Action<int, IItemDef> getItemInfo, CommandCache commands, bool inMenu)
        {
            for (int pos = 0; pos < count; pos++)
            {
                ItemDefClass def = new ItemDefClass();
                getItemInfo(pos, def);
                if (string.IsNullOrEmpty(def.ID))
                    continue;
                if (def.Group && pos > 0)
                    items.Add(new ToolStripSeparator());
                items.Add(BuildItem(def.ID, commands, inMenu));
            }
        }

        /// <summary>A menu becomes a drop-down of its items; a command a button (menu item) that shows its
        /// Caption and Enabled state and calls OnClick; anything else is shown disabled under its ProgID.</summary>
        private static ToolStripItem BuildItem(string progId, CommandCache commands, bool inMenu)
        {
            object item = commands.Get(progId);
            IMenuDef menu = item as IMenuDef;
            if (menu != null)
            {
                ToolStripDropDownItem drop = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem(menu.Caption) : new ToolStripDropDownButton(menu.Caption);
                drop.Name = menu.Name;
                AddItems(drop.DropDownItems, menu.ItemCount, menu.GetItemInfo, commands, true);
                drop.DropDownOpening += (s, e) => RefreshItems(drop.DropDownItems);
                return drop;
            }
            ToolStripItem button = inMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
            button.Name = progId;
            BaseCommand command = item as BaseCommand;
            if (command == null)
            {
                button.Text = progId;
                button.Enabled = false;
                button.ToolTipText = commands.Error(progId) ?? "Not available: no class provides " + progId + ".";
                return button;
            }
            button.Tag = command;
            RefreshItem(button);
            button.Click += (s, e) =>
            {
                try { command.OnClick(); }
                catch (Exception ex) { MessageBox.Show(ex.ToString(), "ArcMap: " + progId, MessageBoxButtons.OK, MessageBoxIcon.Error); }
            };
            return button;
        }

        private static void RefreshItems(ToolStripItemCollection items)
        {
            foreach (ToolStripItem i in items)
                RefreshItem(i);
        }

        private static void RefreshItem(ToolStripItem item)
        {
            BaseCommand command = item.Tag as BaseCommand;
            if (command == null)
                return;
            try
            {
                item.Text = command.Caption;
                item.Enabled = command.Enabled;
                item.ToolTipText = command.Tooltip;
            }
            catch (Exception ex)
            {
                item.Enabled = false;
                item.ToolTipText = ex.Message;
            }
        }

        /// <summary>The command bar items of one application: each ProgID created once, and a command
        /// handed the application in OnCreate once.</summary>
        private class CommandCache
        {
            private readonly IApplication app;
            private readonly Dictionary<string, object> items = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            private readonly Dictionary<string, string> errors = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

            public CommandCache(IApplication app) { this.app = app; }

            public object Get(string progId)
            {
                object item;
                if (items.TryGetValue(progId, out item))
                    return item;
                try
                {
                    item = CreateObject(progId);
                    BaseCommand command = item as BaseCommand;
                    if (command != null)
                        command.OnCreate(app);
                }
                catch (Exception ex)
                {
                    Exception inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                    errors[progId] = progId + ": " + inner.Message;
                    Console.Error.WriteLine("ArcMap: " + progId + ": " + inner);
                    item = null;
                }
                items[progId] = item;
                return item;
            }

            public string Error(string progId)
            {
                string e;
                return errors.TryGetValue(progId, out e) ? e : null;
            }
        }
    }
}
