/*
 * Keeps one parsed calculation chain, a CT_calcChain built from a node either at construction or
 * by GetElementData. SetElementData hands it back out for writing, and Dispose releases it.
 */
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    class XlsxCalcChain : XlsxDisposable
    {
        internal CT_calcChain calcChain = null;

        internal XmlsEntry xmlsEntry = null;

        internal CT_Relationship ownRelationship = null;

        /// <summary>
        /// init
        /// </summary>
        public XlsxCalcChain()
        {
        }

        public XlsxCalcChain(XlsxNode node)
        {
            GetElementData(node);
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
                    // The chain is null if it was never read, since the default constructor leaves it
                    // null.
                    if (calcChain != null)
                        calcChain.Dispose();

                    calcChain = null;
                }
            }

            // Set outside the checks, so a second Dispose call does nothing more.
            disposed = true;
        }

        internal bool GetElementData(XlsxNode node)
        {
            // Always reports true; a new chain replaces whatever the field held.
            calcChain = new CT_calcChain(node, null);

            return true;
        }

        internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Nothing was read, so nothing is written and false is returned.
            if (calcChain == null)
                return false;

            return calcChain.SetElementData(domParam, null);
        }
    }
}
