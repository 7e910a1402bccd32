using System.Xml;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// A part read or written as a stream: the reader it is read from, the writer it is written
    /// with and the temporary file that holds the written text.
    /// </summary>
    internal class XlsxXml
    {
        internal XmlReader reader = null;
        internal XmlWriter writer = null;
        internal TemporaryFile temporaryFile = null;

        public XlsxXml()
        {
        }

        /// <summary>
        /// Moves the reader onto the root element, so that Name, NamespaceURI and the attributes
        /// are the root's. Returns false when the part has no root element.
        /// </summary>
        internal bool Attach()
        {
            if (reader == null) return false;
            if (reader.NodeType == XmlNodeType.Element) return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element) return true;
            }
            return false;
        }
    }
}
