/*
 * Wraps the parsed shared string table, a CT_sst, which can be read either from a node or from an
 * XmlReader. Writing likewise has two routes: one through a DOMPARAM, the other through an
 * XmlsEntry and XlsxXml with a namespace URI. Both writers return false when no table was read,
 * and Dispose releases the table.
 */
using System.Xml;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    class XlsxSharedStrings : XlsxDisposable
    {
        internal CT_sst sst = null;

        internal XmlsEntry xmlsEntry = null;

       internal CT_Relationship myOwnRelationship = null;

        /// <summary>
        /// init
        /// </summary>
        public XlsxSharedStrings()
        {
        }

        public XlsxSharedStrings(XlsxNode node)
        {
            GetElementData(node);
        }

        public XlsxSharedStrings(XmlReader reader)
        {
            // Builds the table from the reader instead of from a node.
            GetElementData(reader);
        }
        /// <summary>
        /// Dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposed == false)
            {
                if (disposing)
                {
                    // Skipped if no table was ever read, because the default constructor leaves it
                    // null.
                    if (sst != null)
                        sst.Dispose();

                    sst = null;
                }
            }

            disposed = true;
        }

        internal bool GetElementData(XlsxNode node)
        {
            // Always reports true; the new table replaces whatever the field held.
            sst = new CT_sst(node, null);

            return true;
        }

        internal bool GetElementData(XmlReader reader)
        {
            sst = new CT_sst(reader, null);

            return true;
        }

        internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            if (sst == null)
                return false;

            return sst.SetElementData(domParam, null);
        }

        /// <summary>
        /// The namespace URI is passed on unchanged, together with the entry and the xml target.
        /// </summary>
        internal bool SetElementData(XmlsEntry entry, XlsxXml xml, string namespaceURI)
        {
            if (sst == null)
                return false;

            return sst.SetElementData(entry, xml, namespaceURI);
        }
    }
}
