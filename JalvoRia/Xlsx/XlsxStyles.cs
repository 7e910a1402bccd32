/*
 * Wraps the parsed stylesheet, a CT_styleSheet built from a node at construction or by
 * GetElementData, and writes it back through SetElementData; Dispose releases it.
 */
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    class XlsxStyles : XlsxDisposable
    {
        internal XmlsEntry xmlsEntry;

        internal CT_styleSheet styleSheet = null;

        internal CT_Relationship myOwnRelationship = null;

        /// <summary>
        /// init
        /// </summary>
        public XlsxStyles()
        {
        }

        public XlsxStyles(XlsxNode xlsxNode)
        {
            GetElementData(xlsxNode);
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
                    // The stylesheet is absent if it was never read, since nothing here creates it.
                    if (styleSheet != null)
                        styleSheet.Dispose();

                    styleSheet = null;
                }
            }

            // Set even when disposing is false, so repeated calls are no-ops.
            disposed = true;
        }

        internal bool GetElementData(XlsxNode xlsxNode)
        {
            styleSheet = new CT_styleSheet(xlsxNode, null);

            return true;
        }

        internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Unlike the calc chain, custom and shared string writers, a missing stylesheet counts
            // as success here, so callers see true though nothing was written.
            if (styleSheet == null)
                return true;

            // baseElement is not passed on; null goes in its place.
            return styleSheet.SetElementData(domParam, null);
        }

    }
}
