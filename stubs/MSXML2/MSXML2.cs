// Stand-in for the MSXML2 type library (Microsoft XML DOM): the interfaces and members that IxtaZa and the
// ApFramework9 server stand-in call, over System.Xml, see README.md. Every node is a live node of one
// XmlDocument; DomNode.Wrap gives the same wrapper object for the same XmlNode, so VB's `Is` compares nodes.
using System.Runtime.CompilerServices;
using System.Xml;

namespace MSXML2
{
    public enum tagDOMNodeType
    {
        NODE_ELEMENT = 1
    }

    public interface IXMLDOMNode
    {
        string nodeName { get; }
        string text { get; set; }
        IXMLDOMNode parentNode { get; }
        IXMLDOMNodeList childNodes { get; }
        IXMLDOMNode appendChild(IXMLDOMNode newChild);
        IXMLDOMNode removeChild(IXMLDOMNode childNode);
        IXMLDOMNode cloneNode(bool deep);
    }

    public interface IXMLDOMElement : IXMLDOMNode
    {
        void setAttribute(string name, object value);
    }

    public interface IXMLDOMAttribute : IXMLDOMNode { }

    public interface IXMLDOMDocument2 : IXMLDOMNode { }

    public interface IXMLDOMNodeList
    {
        int length { get; }
        IXMLDOMNode item(int index);
        IXMLDOMNode nextNode();
    }

    /// <summary>A DOM node: the wrapper of one System.Xml node.</summary>
    public class DomNode : IXMLDOMElement, IXMLDOMAttribute, IXMLDOMDocument2
    {
        static readonly ConditionalWeakTable<XmlNode, DomNode> wrappers = new ConditionalWeakTable<XmlNode, DomNode>();
        public XmlNode Node { get; }
        DomNode(XmlNode node) { Node = node; }

        /// <summary>The one wrapper of an XmlNode (null for null).</summary>
        public static DomNode Wrap(XmlNode node) => node == null ? null : wrappers.GetValue(node, n => new DomNode(n));

        /// <summary>The XmlNode behind a wrapper (null for null).</summary>
        public static XmlNode Unwrap(IXMLDOMNode node) => (node as DomNode)?.Node;

        public string nodeName => Node.Name;
        public string text { get => Node.InnerText; set => Node.InnerText = value; }
        public IXMLDOMNode parentNode => Wrap(Node.ParentNode);
        public IXMLDOMNodeList childNodes => new DomNodeList(Node.ChildNodes);

        public IXMLDOMNode appendChild(IXMLDOMNode newChild)
        {
            var child = Unwrap(newChild);
            if (child.OwnerDocument != (Node as XmlDocument ?? Node.OwnerDocument))
                child = (Node as XmlDocument ?? Node.OwnerDocument).ImportNode(child, true);
            return Wrap(Node.AppendChild(child));
        }

        public IXMLDOMNode removeChild(IXMLDOMNode childNode) => Wrap(Node.RemoveChild(Unwrap(childNode)));
        public IXMLDOMNode cloneNode(bool deep) => Wrap(Node.CloneNode(deep));

        public void setAttribute(string name, object value) =>
            ((XmlElement)Node).SetAttribute(name, value == null ? "" : value.ToString());
    }

    /// <summary>A live list of nodes (XmlNodeList follows the document) with MSXML's nextNode cursor.</summary>
    public class DomNodeList : IXMLDOMNodeList
    {
        readonly XmlNodeList list;
        int next;
        public DomNodeList(XmlNodeList list) { this.list = list; }
        public int length => list.Count;
        public IXMLDOMNode item(int index) => index >= 0 && index < list.Count ? DomNode.Wrap(list[index]) : null;
        public IXMLDOMNode nextNode() => item(next++);
    }
}
