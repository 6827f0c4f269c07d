// Stand-in for ArcObjects ESRI.ArcGIS.Framework (ArcMap's application objects), see README.md.
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Framework
{
    public interface IApplication
    {
        IDocument Document { get; }
        int hWnd { get; }
        /// <summary>The loaded extension whose ProgID is identifier.Value, or null.</summary>
        object FindExtensionByCLSID(UID identifier);
    }

    public interface IDocument
    {
        ICommandBars CommandBars { get; }
    }

    public interface ICommandBars
    {
        ICommandItem Find(UID identifier, bool noRecurse, bool noCreate);
    }

    public interface ICommandItem
    {
        void Execute();
    }

    public interface IListDialog
    {
        void AddString(string text);
        int Choice { get; }
        bool DoModal(string title, int initialSelection, int ownerHwnd);
    }

    public interface IMouseCursor
    {
        void SetCursor(object cursor);
    }

    /// <summary>The ArcMap application with one document: a folder whose shapefiles are the layers of
    /// the focus map and whose standalone .dbf files are its tables.</summary>
    public class AppRef : IApplication
    {
        private readonly MxDocument document;
        private readonly List<KeyValuePair<string, object>> extensions = new List<KeyValuePair<string, object>>();
        private string statusMessage = "";

        /// <summary>Stand-in: raised when StatusMessage is set.</summary>
        public event EventHandler StatusChanged;

        /// <summary>
        /// ArcMap's AppRef is created without arguments and refers to the application that is
        /// already running. This one builds its own document from the folder's files, so separate
        /// instances share no map, extensions or status text.
        /// </summary>
        public AppRef(string documentFolder)
        {
            if (string.IsNullOrEmpty(documentFolder))
                throw new ArgumentException("No document folder given.", "documentFolder");
            if (Path.DirectorySeparatorChar == '/')
                documentFolder = documentFolder.Replace('\\', '/');
            string folder = Path.GetFullPath(documentFolder);
            if (folder.Length > 1)
                folder = folder.TrimEnd('/', '\\');
            if (!Directory.Exists(folder))
                throw new DirectoryNotFoundException("The document folder does not exist: " + folder);
            DocumentFolder = folder;

            Map map = new Map();
            map.Name = "Layers";
            IFeatureWorkspace workspace =
                (IFeatureWorkspace)new ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0);
            List<string> shapefiles = FilesWithExtension(folder, ".shp");
            // AddLayer puts each layer on top: add in reverse so the first file ends up first.
            for (int i = shapefiles.Count - 1; i >= 0; i--)
            {
                FeatureLayerClass layer = new FeatureLayerClass();
                layer.FeatureClass = workspace.OpenFeatureClass(shapefiles[i]);
                layer.Name = shapefiles[i];
                map.AddLayer(layer);
            }
            foreach (string table in FilesWithExtension(folder, ".dbf"))
            {
                if (!shapefiles.Exists(s => string.Equals(s, table, StringComparison.OrdinalIgnoreCase)))
                    map.AddTable(workspace.OpenTable(table));
            }
            map.ZoomToFullExtent();
            document = new MxDocument(map);
        }

        /// <summary>Stand-in: the document's folder, full path without a trailing separator.</summary>
        public string DocumentFolder { get; private set; }

        public IDocument Document { get { return document; } }

        /// <summary>The main window's handle; the host sets it.</summary>
        public int hWnd { get; set; }

        /// <summary>Stand-in: the text of the status bar.</summary>
        public string StatusMessage
        {
            get { return statusMessage; }
            set
            {
                statusMessage = value ?? "";
                EventHandler handler = StatusChanged;
                if (handler != null)
                    handler(this, EventArgs.Empty);
            }
        }

        /// <summary>Stand-in: loads an extension under its ProgID; an IExtension is started with the application.</summary>
        public void AddExtension(string progId, object extension)
        {
            if (string.IsNullOrEmpty(progId))
                throw new ArgumentException("No ProgID given.", "progId");
            if (extension == null)
                throw new ArgumentNullException("extension");
            if (FindExtension(progId) != null)
                throw new InvalidOperationException("An extension is already loaded as " + progId + ".");
            extensions.Add(new KeyValuePair<string, object>(progId, extension));
            IExtension ext = extension as IExtension;
            if (ext != null)
            {
                object app = this;
                ext.Startup(ref app);
            }
        }

        public object FindExtensionByCLSID(UID identifier)
        {
            if (identifier == null || identifier.Value == null)
                return null;
            // Matching is on the text of Value, ignoring case, against the names given to
            // AddExtension. A UID holding a GUID finds an extension only if it was added under
            // that same GUID string, whereas ArcMap finds an extension by either its ProgID or its
            // CLSID.
            return FindExtension(Convert.ToString(identifier.Value));
        }

        private object FindExtension(string progId)
        {
            foreach (KeyValuePair<string, object> entry in extensions)
                if (string.Equals(entry.Key, progId, StringComparison.OrdinalIgnoreCase))
                    return entry.Value;
            return null;
        }

        /// <summary>Names (without extension) of the folder's files with that extension, in name order.</summary>
        private static List<string> FilesWithExtension(string folder, string extension)
        {
            List<string> names = new List<string>();
            foreach (string file in Directory.GetFiles(folder))
                if (string.Equals(Path.GetExtension(file), extension, StringComparison.OrdinalIgnoreCase))
                    names.Add(Path.GetFileNameWithoutExtension(file));
            names.Sort(StringComparer.OrdinalIgnoreCase);
            return names;
        }
    }

    /// <summary>A modal list to pick one string from.</summary>
    public class ListDialog : IListDialog
    {
        private readonly List<string> items = new List<string>();

        public int Choice { get; private set; }

        public void AddString(string text)
        {
            items.Add(text ?? "");
        }

        /// <summary>True when the user chose an item and pressed OK; Choice is then its index.</summary>
        public bool DoModal(string title, int initialSelection, int ownerHwnd)
        {
            using (Form form = new Form())
            using (ListBox list = new ListBox())
            using (Button ok = new Button())
            using (Button cancel = new Button())
            {
                form.Name = "ListDialog";
                form.Text = title ?? "";
                form.FormBorderStyle = FormBorderStyle.FixedDialog;
                form.MinimizeBox = false;
                form.MaximizeBox = false;
                form.ShowInTaskbar = false;
                form.ClientSize = new System.Drawing.Size(300, 260);
                form.StartPosition = ownerHwnd != 0 ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen;

                list.Name = "List";
                list.SetBounds(8, 8, 284, 208);
                list.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
                list.Items.AddRange(items.ToArray());
                if (initialSelection >= 0 && initialSelection < items.Count)
                    list.SelectedIndex = initialSelection;

                ok.Name = "OK";
                ok.Text = "OK";
                ok.DialogResult = System.Windows.Forms.DialogResult.OK;
                ok.SetBounds(136, 226, 75, 26);
                ok.Enabled = list.SelectedIndex >= 0;
                cancel.Name = "Cancel";
                cancel.Text = "Cancel";
                cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
                cancel.SetBounds(217, 226, 75, 26);

                list.SelectedIndexChanged += (s, e) => ok.Enabled = list.SelectedIndex >= 0;
                list.DoubleClick += (s, e) =>
                {
                    if (list.SelectedIndex >= 0)
                        form.DialogResult = System.Windows.Forms.DialogResult.OK;
                };
                form.Controls.AddRange(new Control[] { list, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;

                Control owner = ownerHwnd != 0 ? Control.FromHandle(new IntPtr(ownerHwnd)) : null;
                System.Windows.Forms.DialogResult result =
                    owner != null ? form.ShowDialog(owner.FindForm() ?? (IWin32Window)owner) : form.ShowDialog();
                if (result != System.Windows.Forms.DialogResult.OK || list.SelectedIndex < 0)
                    return false;
                Choice = list.SelectedIndex;
                return true;
            }
        }
    }

    /// <summary>Sets the mouse pointer: 2 is the wait (hourglass) cursor, anything else the default.</summary>
    public class MouseCursorClass : IMouseCursor
    {
        public void SetCursor(object cursor)
        {
            int id = cursor is IConvertible ? Convert.ToInt32(cursor) : 0;
            Cursor.Current = id == 2 ? Cursors.WaitCursor : Cursors.Default;
        }
    }
}
