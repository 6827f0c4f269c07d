// Stand-in for the ArcMap host program (ArcMap.exe): `--register <plug-in.dll>` / `--unregister <plug-in.dll>`
// do regasm's part; a plain start `ArcMap.exe [document folder]` opens the folder (default: the sample
// document) in a main window with the registered command bars, a table of contents and a status bar, see README.md.
using System;
using System.IO;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ArcMap
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length >= 1 && (args[0] == "--register" || args[0] == "--unregister"))
            {
                if (args.Length != 2)
                {
                    Console.Error.WriteLine("usage: ArcMap.exe --register|--unregister <plug-in.dll>");
                    return 2;
                }
                try
                {
                    int n = Host.Register(args[1], args[0] == "--unregister");
                    Console.WriteLine(n + " class(es) " + (args[0] == "--register" ? "registered" : "unregistered") + " from " + args[1]);
                    return n > 0 ? 0 : 1;
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine("ArcMap: " + ex.Message);
                    return 1;
                }
            }
            string folder = args.Length > 0 ? args[0]
                : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "ArcMap", "sample");
            Application.EnableVisualStyles();
            Application.ThreadException += (s, e) =>
                MessageBox.Show(e.Exception.ToString(), "ArcMap", MessageBoxButtons.OK, MessageBoxIcon.Error);
            AppRef app;
            try
            {
                app = Host.OpenDocument(folder);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("ArcMap: cannot open " + folder + ": " + ex.Message);
                return 1;
            }
            Application.Run(new MainWindow(app));
            return 0;
        }
    }

    /// <summary>ArcMap's main window: the command bars on top, the table of contents on the left, an
    /// empty map display and the status bar that shows AppRef.StatusMessage.</summary>
    internal class MainWindow : Form
    {
        private readonly AppRef app;
        private readonly TreeView contents = new TreeView { Name = "TableOfContents", Dock = DockStyle.Left, Width = 220 };
        private readonly ToolStripStatusLabel status = new ToolStripStatusLabel { Spring = true, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };
        private readonly StatusStrip statusBar = new StatusStrip { Name = "StatusBar" };

        public MainWindow(AppRef app)
        {
            this.app = app;
            Text = Path.GetFileName(app.DocumentFolder) + " - ArcMap";
            Width = 900;
            Height = 600;
            Controls.Add(new Panel { Name = "MapDisplay", Dock = DockStyle.Fill, BackColor = System.Drawing.Color.White });
            Controls.Add(new Splitter { Dock = DockStyle.Left });
            Controls.Add(contents);
            statusBar.Items.Add(status);
            Controls.Add(statusBar);
            app.hWnd = Handle.ToInt32();
            var bars = Host.BuildCommandBars(app);
            for (int i = bars.Count - 1; i >= 0; i--)
            {
                bars[i].Dock = DockStyle.Top;
                Controls.Add(bars[i]);
            }
            app.StatusChanged += (s, e) => ShowStatus();
            MxDocument doc = app.Document as MxDocument;
            if (doc != null)
                doc.ContentsChanged += (s, e) => FillContents();
            FillContents();
            ShowStatus();
        }

        private void ShowStatus()
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action(ShowStatus));
                return;
            }
            status.Text = app.StatusMessage;
            statusBar.Update();
        }

        /// <summary>The focus map with its layers, then the standalone tables.</summary>
        private void FillContents()
        {
            IMap map = ((IMxDocument)app.Document).FocusMap;
            contents.BeginUpdate();
            contents.Nodes.Clear();
            TreeNode root = contents.Nodes.Add(map.Name);
            // The table of contents here lists only layer and table names as plain text nodes
            // under the map; unlike ArcMap's table of contents, it shows no visibility check boxes
            // or legend symbols, and group layers are not expanded.
            for (int i = 0; i < map.LayerCount; i++)
                root.Nodes.Add(map.Layer(i).Name);
            for (int i = 0; i < map.StandaloneTableCount; i++)
            {
                IDataset table = map.StandaloneTable(i) as IDataset;
                root.Nodes.Add(table != null ? table.Name : "Table " + (i + 1));
            }
            root.Expand();
            contents.EndUpdate();
        }
    }
}
