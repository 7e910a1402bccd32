/*
 * Wraps one parsed custom properties part, a CT_Properties built from a node at construction or by
 * GetElementData and written back by SetElementData. GetCount and GetProperty give indexed reads
 * of its main child list.
 */
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    class XlsxCustom : XlsxDisposable
    {
        internal CT_Properties Properties = null;

        internal XmlsEntry xmlsEntry = null;

        /// <summary>
        /// init
        /// </summary>
        public XlsxCustom()
        {
        }

        public XlsxCustom(XlsxNode node)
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
                    if (Properties != null)
                        Properties.Dispose();

                    Properties = null;
                }
            }

            disposed = true;
        }

        internal int GetCount()
        {
            // Zero before any read, so a loop up to the count runs no times.
            if (Properties == null)
                return 0;

            return Properties.GetMainChildCount();
        }

        internal CT_property GetProperty(int index)
        {
            // Indices outside 0 to count minus one give null: with three properties, -1 and 3 both
            // return null.
            if (index < 0 || index >= Properties.GetMainChildCount())
                return null;

            // Each main child is cast to CT_property.
            return (CT_property)Properties.mainNodeList[index];
        }

        internal bool GetElementData(XlsxNode node)
        {
            Properties = new CT_Properties(node, null);

            return true;
        }

        internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Without parsed properties nothing is written and false is returned.
            if (Properties == null)
                return false;

            return Properties.SetElementData(domParam, null);
        }
    }
}
