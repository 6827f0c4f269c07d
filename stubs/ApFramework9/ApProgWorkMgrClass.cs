// Stand-in for the ApFramework9 COM server's ApProgWorkMgr, the ArcMap extension
// "ApFramework9.ApProgWorkMgr" that keeps the program's XML configuration; see README.md.
//
// The configuration (ApNConfig.xml) in the form this stand-in reads (node and attribute names are the
// resource strings of GetResString):
//   <ApApplications ConfigNodeName="app">           root; ConfigNodeName = the application LoadXml returns
//     <app>                                         one element per application, named by it
//       <ProgParams>                                program parameters of the application (text elements)
//         <LogFile/> <HelpFile/> <VectorLocation/> <RasterLocation/> <TimeSeriesLocation/>
//         <FunctionConfigs>                         the function configurations the functions use
//           <FunctionConfig TagName="function" id="n">
//             <PARAMETER>value</PARAMETER> ...      function parameters
//             <ApLayers> <ApLayer TagName Name Alias Desc LayerType ShapeType AdditionalParams id>
//                          <ApFields> <ApField TagName Name Alias MustExist AdditionalParams/> </ApFields>
//                        </ApLayer> </ApLayers>
//         <ApFunctionConfigs ActiveNode="group">    alternative configurations, by function group
//           <ApFunctionConfig TagName="group">
//             <ApFunctionDatasets ActiveNode="configuration">
//               <ApFunctionDataset TagName="configuration" id="n">  FunctionConfig elements to copy
//       <MapViews>
//         <MapView TagName="map element">           program parameters of one map element (data frame):
//           <ApLayers/> <FunctionConfigs/> <VectorLocation/> ...   as under ProgParams
// A function is looked up at its map element's level first when one is named, else at application level.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using MSXML2;

namespace ApFramework9
{
    [ProgId("ApFramework9.ApProgWorkMgr")]
    public class ApProgWorkMgrClass : ApProgWorkMgr, IExtension
    {
        const string Root = "ApApplications", ProgParams = "ProgParams", MapViews = "MapViews", MapView = "MapView",
                     TagName = "TagName", FunctionConfigs = "FunctionConfigs", FunctionConfig = "FunctionConfig";

        static readonly Dictionary<ApKeyConstants, string> resources = new Dictionary<ApKeyConstants, string>
        {
            { ApKeyConstants.K_T_TAG_NODE_CONST, Root },
            { ApKeyConstants.K_APUTILS_PF_CONFIGS_APPNAMES, Root },
            { ApKeyConstants.tvKey_Application_Program, Root },
            { ApKeyConstants.K_XMLNODE_ProgramNode, ProgParams },
            { ApKeyConstants.K_XMLNODE_ApplicationFunctionConfigs, "ApFunctionConfigs" },
            { ApKeyConstants.K_XMLNODE_ApplicationFunctionConfig, "ApFunctionConfig" },
            { ApKeyConstants.K_XMLNODE_Datasets, "ApFunctionDatasets" },
            { ApKeyConstants.K_XMLATTR_FunctionName, TagName },
            { ApKeyConstants.K_STR_TAG_NAME_CONST, TagName },
            { ApKeyConstants.K_XMLATTR_ActiveNode, "ActiveNode" },
            { ApKeyConstants.K_STR_ID_CONST, "id" },
            { ApKeyConstants.K_T_FUNCTIONCONFIGS_CONST, FunctionConfigs },
            { ApKeyConstants.strFunctionKeyWord, FunctionConfigs },
            { ApKeyConstants.K_T_FUNCTIONCONFIG_CONST, FunctionConfig },
            { ApKeyConstants.K_T_APLAYERS_CONST, "ApLayers" },
            { ApKeyConstants.strLayers, "ApLayers" },
            { ApKeyConstants.K_LOCATIONFOLDER, "LocationFolder" },
            { ApKeyConstants.strLayerName, "LayerName" },
            { ApKeyConstants.lb_MapFileName, "LayerName" },
            { ApKeyConstants.strHelpFileNameParam, "HelpFile" },
            { ApKeyConstants.tb_HelpFileName, "HelpFile" },
            { ApKeyConstants.strHelpTopicParam, "HelpTopic" },
            { ApKeyConstants.lb_HelpTopic, "HelpTopic" },
            { ApKeyConstants.strCheckByLayer, "CheckByLayer" },
            { ApKeyConstants.lb_ReturnValueOptions, "CheckByLayer" },
            { ApKeyConstants.strCheckByMap, "MapName" },
            { ApKeyConstants.lb_MapName, "MapName" },
            { ApKeyConstants.strConfigNodeName, "ConfigNodeName" },
            { ApKeyConstants.tb_ConfigNodeName, "ConfigNodeName" },
        };

        readonly ApXmlMgrClass xml = new ApXmlMgrClass();
        readonly ApUtilsGenStandIn utils = new ApUtilsGenStandIn();
        IApplication app;

        // IExtension: ArcMap starts the extension with the application.
        public string Name => "ApProgWorkMgr";
        public void Startup(ref object initializationData) { app = initializationData as IApplication; }
        public void Shutdown() { app = null; }

        public IApplication pApp => app;
        public IMxDocument pMxDoc => app?.Document as IMxDocument;
        public IMap pMap => pMxDoc?.FocusMap;
        public ApUtilsGen pUtils => utils;
        public ApXmlMgr pXMLMgr => xml;
        public int iProgDebug { get; set; }

        public string GetResString(ApKeyConstants Key)
        {
            string s;
            return resources.TryGetValue(Key, out s) ? s : throw new ArgumentOutOfRangeException(nameof(Key), Key, "No resource string.");
        }

        /// <summary>A path written with backslashes, usable on this system.</summary>
        internal static string LocalPath(string path) =>
            Path.DirectorySeparatorChar == '/' ? (path ?? "").Replace('\\', '/') : path ?? "";

        public string LoadXml(string sFileName)
        {
            var doc = new XmlDocument();
            try { doc.Load(LocalPath(sFileName)); }
            catch (Exception ex) when (ex is IOException || ex is XmlException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                Write2LogFile("LoadXml: " + sFileName + ": " + ex.Message, true);
                return "";
            }
            XmlElement root = doc.DocumentElement;
            if (root == null || root.Name != Root) return "";
            xml.Document = doc;
            string name = root.GetAttribute("ConfigNodeName");
            if (name == "" && root.FirstChild is XmlElement first) name = first.Name;
            return App(name) == null ? "" : name;
        }

        XmlElement App(string name) => Child(xml.Document.DocumentElement, name, false);

        static XmlElement Child(XmlNode parent, string name, bool create, string tag = null)
        {
            if (parent == null) return null;
            foreach (XmlNode n in parent.ChildNodes)
                if (n is XmlElement e && e.Name == name && (tag == null || e.GetAttribute(TagName) == tag)) return e;
            if (!create) return null;
            XmlElement c = parent.OwnerDocument.CreateElement(name);
            if (tag != null) c.SetAttribute(TagName, tag);
            return (XmlElement)parent.AppendChild(c);
        }

        /// <summary>The program parameters of an application (ProgParams) or of one of its map elements (MapView).</summary>
        XmlElement Params(string app, string mapElement, bool create) =>
            string.IsNullOrEmpty(mapElement) ? Child(App(app), ProgParams, create)
                : Child(Child(App(app), MapViews, create), MapView, create, mapElement);

        public IXMLDOMNode GetProgramParamNode(string sConfigNodeName, string sKey, string sMapElementName) =>
            DomNode.Wrap(Child(Params(sConfigNodeName, sMapElementName, true), sKey, true));

        public string GetProgramParam(string sConfigNodeName, string sParamName) =>
            Child(Params(sConfigNodeName, "", false), sParamName, false)?.InnerText ?? "";

        public string GetHelpFileName(string sConfigNodeName) =>
            GetProgramParam(sConfigNodeName, GetResString(ApKeyConstants.strHelpFileNameParam));

        public IXMLDOMNode GetMapViewsNode(string sConfigNodeName) => DomNode.Wrap(Child(App(sConfigNodeName), MapViews, false));

        XmlElement Function(string app, string function, string mapElement)
        {
            XmlElement f = null;
            if (!string.IsNullOrEmpty(mapElement))
                f = Child(Child(Params(app, mapElement, false), FunctionConfigs, false), FunctionConfig, false, function);
            return f ?? Child(Child(Params(app, "", false), FunctionConfigs, false), FunctionConfig, false, function);
        }

        public IXMLDOMNode GetFunctionNode(string sConfigNodeName, string sFunctionName, string sMapElementName) =>
            DomNode.Wrap(Function(sConfigNodeName, sFunctionName, sMapElementName));

        public IXMLDOMNode GetFunctionParamNode(string sConfigNodeName, string sFunctionName, string sParamName, string sMapElementName) =>
            DomNode.Wrap(Child(Function(sConfigNodeName, sFunctionName, sMapElementName), sParamName, false));

        public string GetFunctionParam(string sConfigNodeName, string sFunctionName, string sParamName, string sMapElementName) =>
            Child(Function(sConfigNodeName, sFunctionName, sMapElementName), sParamName, false)?.InnerText ?? "";

        public bool SetFunctionParam(string sConfigNodeName, string sFunctionName, string sParamName, string sValue, string sMapElementName)
        {
            XmlElement p = Child(Function(sConfigNodeName, sFunctionName, sMapElementName), sParamName, false);
            if (p == null) return false;
            p.InnerText = sValue ?? "";
            return true;
        }

        /// <summary>Stores a target location of an application (or of its map element); False when there is no such application.</summary>
        bool SetLocation(string kind, string app, string location, string mapElement)
        {
            XmlElement p = Child(Params(app, mapElement, App(app) != null), kind, true);
            if (p == null) return false;
            p.InnerText = location ?? "";
            return true;
        }

        public bool SetVectorLocation(string sConfigNodeName, string sLocation, string sMapElementName) =>
            SetLocation(ApLocationType.VectorLocation.ToString(), sConfigNodeName, sLocation, sMapElementName);

        public bool SetRasterLocation(string sConfigNodeName, string sLocation, string sMapElementName) =>
            SetLocation(ApLocationType.RasterLocation.ToString(), sConfigNodeName, sLocation, sMapElementName);

        public bool SetTimeSeriesLocation(string sConfigNodeName, string sLocation, string sMapElementName) =>
            SetLocation(ApLocationType.TimeSeriesLocation.ToString(), sConfigNodeName, sLocation, sMapElementName);

        public string GetElementName(IMap pMap)
        {
            IMxDocument doc = pMxDoc;
            string name = pMap?.Name;
            return utils.GetMapElementName(ref doc, ref name, ref pMap);
        }

        public ApLayers GetApLayers(IXMLDOMNode pNode, string sKeyAttr)
        {
            var layers = new ApLayersStandIn();
            foreach (XmlNode n in DomNode.Unwrap(pNode)?.ChildNodes ?? (System.Collections.IEnumerable)new XmlNode[0])
                if (n is XmlElement e)
                {
                    ApLayer l = ApLayerStandIn.FromXml(e);
                    string key = e.GetAttribute(sKeyAttr);
                    layers.Add(ref l, ref key);
                }
            return layers;
        }

        static string Text(dCollection c, string key) => Convert.ToString(c?.GetValue(ref key)) ?? "";

        /// <summary>
        /// Matches each layer to a layer or standalone table of the map named under MapName (else the focus
        /// map), by name; a layer it cannot match is offered to the user among the candidates of its type
        /// (unless CheckByLayer is 0). "0": the matched layers, or Nothing with an ApError under "1".
        /// </summary>
        public dCollection GetApLayersByCollection(ApLayers pApLayers, dCollection pParams)
        {
            string title = Text(pParams, GetResString(ApKeyConstants.strLayerName));
            string mapName = Text(pParams, GetResString(ApKeyConstants.strCheckByMap));
            string config = Text(pParams, GetResString(ApKeyConstants.strConfigNodeName));
            int check;
            bool ask = !int.TryParse(Text(pParams, GetResString(ApKeyConstants.strCheckByLayer)), out check) || check != 0;

            IMap map = pMap;
            IMaps maps = pMxDoc?.Maps;
            for (int i = 0; maps != null && i < maps.Count; i++)
                if (string.Equals(maps.Item(i).Name, mapName, StringComparison.OrdinalIgnoreCase)) map = maps.Item(i);

            var result = new dCollectionStandIn();
            var found = new ApLayersStandIn();
            string error = pApLayers == null ? "No layers given." : map == null ? "No map is open." : null;
            ApUtilsGen u = utils;
            foreach (ApLayer layer in pApLayers ?? new ApLayersStandIn())
            {
                if (error != null) break;
                var l = (ApLayerStandIn)layer;
                string byName = "Name";
                bool table = false, orTable = true;
                bool matched = l.LayerType != ApLayerType.TableLayer && l.FindpLayerInMap(ref map, ref u, ref byName, ref table);
                if (!matched && l.TakesTables) matched = l.FindpLayerInMap(ref map, ref u, ref byName, ref orTable);
                if (!matched)
                {
                    string what = (l.Desc != "" ? l.Desc : l.TagName);
                    ApLayers candidates = l.FindCandidateLayersInMap(ref map);
                    if (candidates.Count == 0)
                        error = "No " + l.LayerType + " in map '" + map.Name + "' for '" + what + "'" + (config != "" ? " (" + config + ")." : ".");
                    else if (!ask)
                        error = "'" + what + "' (" + l.Name + ") is not in map '" + map.Name + "'.";
                    else
                    {
                        var dialog = new ListDialog();
                        var list = new List<ApLayer>();
                        foreach (ApLayer c in candidates) { list.Add(c); dialog.AddString(c.Name); }
                        if (dialog.DoModal(title != "" ? title + ": " + what : what, 0, app?.hWnd ?? 0))
                            l.Take(list[dialog.Choice]);
                        else
                            error = "No layer was chosen for '" + what + "'.";
                    }
                }
                if (error == null) found.Add(l);
            }
            result.Put("0", error == null ? found : null);
            if (error != null)
            {
                result.Put("1", new ApErrorClass(error));
                SetMsg(error);
            }
            return result;
        }

        public void SetMsg(string sMsg)
        {
            if (app is AppRef a) a.StatusMessage = sMsg ?? "";
        }

        /// <summary>Appends a time-stamped line to ApFramework9.log beside this assembly.</summary>
        public void Write2LogFile(string sMsg, bool bTimeStamp = true)
        {
            string log = Path.Combine(Path.GetDirectoryName(typeof(ApProgWorkMgrClass).Assembly.Location) ?? ".", "ApFramework9.log");
            try { File.AppendAllText(log, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") + sMsg + Environment.NewLine); }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
        }

        /// <summary>Shows a message (e.g. XML text) in a dialog (the code asks for vbModal only).</summary>
        public void ShowMsgBox(string sMsg, string sTitle, object pOwner, VBRUN.FormShowConstants Modal = VBRUN.FormShowConstants.vbModal)
        {
            var form = new Form { Text = sTitle ?? "", Width = 520, Height = 400, StartPosition = FormStartPosition.CenterScreen };
            var box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill,
                                    Text = (sMsg ?? "").Replace("\r\n", "\n").Replace("\n", "\r\n") };
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            form.Controls.Add(box);
            form.Controls.Add(ok);
            form.AcceptButton = ok;
            ok.Click += (s, e) => form.Close();
            using (form) form.ShowDialog(pOwner as IWin32Window);
        }
    }
}
