// Stand-in for the ApFramework9 COM server's ApXmlMgr: path queries and edits over the configuration
// document that ApProgWorkMgr.LoadXml reads, through the MSXML2 stand-in's live nodes; see README.md.
// Paths are XPath location paths of child steps, e.g. "ApApplications/HydroConfig/ProgParams/
// ApFunctionConfigs/ApFunctionConfig[@TagName='DFHARBB-Application']/ApFunctionDatasets".
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.XPath;
using MSXML2;

namespace ApFramework9
{
    public class ApXmlMgrClass : ApXmlMgr
    {
        /// <summary>The configuration document (empty until a file is loaded).</summary>
        internal XmlDocument Document { get; set; } = new XmlDocument();

        static XmlNode Select(XmlNode from, string path)
        {
            try { return from?.SelectSingleNode(path); }
            catch (XPathException) { return null; }
        }

        public IXMLDOMNode GetNodeByName(string sPath, IXMLDOMNode pStartNode = null) =>
            DomNode.Wrap(Select(Document, (sPath ?? "").TrimStart('/')));

        public string GetAttributeValue(IXMLDOMNode pNode, string sAttrName, string sDefault = "") =>
            DomNode.Unwrap(pNode) is XmlElement e && e.HasAttribute(sAttrName) ? e.GetAttribute(sAttrName) : sDefault ?? "";

        public IXMLDOMNode GetChildNodeByName(IXMLDOMNode pNode, string sName, bool bChildOnly = true) =>
            DomNode.Wrap(Select(DomNode.Unwrap(pNode), sName));

        public IXMLDOMNodeList GetChildNodesByName(IXMLDOMNode pNode, string sName)
        {
            try { return new DomNodeList(DomNode.Unwrap(pNode).SelectNodes(sName)); }
            catch (XPathException) { return null; }
        }

        /// <summary>The node's path from the root, with the TagName of each step that has one.</summary>
        public string GetFullPath(IXMLDOMNode pNode)
        {
            var steps = new List<string>();
            for (XmlNode n = DomNode.Unwrap(pNode); n is XmlElement e; n = n.ParentNode)
                steps.Insert(0, e.HasAttribute("TagName") ? e.Name + "[@TagName='" + e.GetAttribute("TagName") + "']" : e.Name);
            return string.Join("/", steps);
        }

        public IXMLDOMNode CreateNode(string sName, string sText, tagDOMNodeType NodeType, IXMLDOMNode pParent) =>
            DomNode.Wrap(Document.CreateElement(sName));

        public IXMLDOMNode InsertNodeUnder(IXMLDOMNode pParent, IXMLDOMNode pChild, bool bReplace = true)
        {
            XmlNode parent = DomNode.Unwrap(pParent) ?? throw new ArgumentNullException(nameof(pParent));
            XmlNode child = DomNode.Unwrap(pChild);
            foreach (XmlNode old in new List<XmlNode>(parent.ChildNodes.Cast<XmlNode>()))
                if (old.Name == child.Name && old != child) parent.RemoveChild(old);
            return pParent.appendChild(pChild);
        }
    }
}
