using System;
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Changes the cell references (c:f) of a chart part directly in its DOM: after rows or
    /// columns of a sheet were inserted or deleted, after a sheet was renamed, and in the copy of
    /// a copied sheet.
    /// </summary>
    internal class DirectChangeChart
    {
        private const string ChartNamespace = "http://schemas.openxmlformats.org/drawingml/2006/chart";

        public DirectChangeChart()
        {
        }

        private delegate bool FormulaChange(FormulaCtrl formulaCtrl);

        /// <summary>
        /// Runs change on the formula of every c:f element and writes back the changed ones.
        /// </summary>
        private bool ChangeFormulas(DOMPARAM domParam, XlsxBookData bookData, FormulaChange change)
        {
            if (domParam == null || domParam.root == null)
            {
                return false;
            }
            bool changed = false;
            XmlNodeList list = domParam.root.GetElementsByTagName("f", ChartNamespace);
            for (int i = 0; i < list.Count; i++)
            {
                XmlElement element = (XmlElement)list[i];
                string formula = element.InnerText;
                FormulaCtrl formulaCtrl = new FormulaCtrl();
                formulaCtrl.AnalysString(formula, null, bookData);
                change(formulaCtrl);
                if (formulaCtrl.isModify)
                {
                    formulaCtrl.FlashString(ref formula);
                    element.InnerText = formula;
                    changed = true;
                }
            }
            return changed;
        }

        /// <summary>
        /// Moves the references into sheet sheetIndex (its sheetId) as FormulaCtrl.ChangeCtrlAddress.
        /// </summary>
        internal bool ChangeCtrlAddress(DOMPARAM domParam, XlsxBookData bookData, int sheetIndex,
            int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount, bool absoluteChange)
        {
            return ChangeFormulas(domParam, bookData, delegate(FormulaCtrl formulaCtrl)
            {
                return formulaCtrl.ChangeCtrlAddress(sheetIndex, baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount, absoluteChange);
            });
        }

        /// <summary>
        /// Called after a sheet was renamed: references naming a sheet that no longer exists (the
        /// old name) are given newSheetName, written as in a formula.
        /// </summary>
        internal bool ChangeSheetName(DOMPARAM domParam, XlsxBookData bookData, string newSheetName)
        {
            return ChangeFormulas(domParam, bookData, delegate(FormulaCtrl formulaCtrl)
            {
                return formulaCtrl.ChangeLostSheetName(newSheetName);
            });
        }

        /// <summary>
        /// Points the references into sheet oldSheetIndex at sheet newSheetIndex (sheetIds).
        /// </summary>
        internal bool ChangeSheet(DOMPARAM domParam, XlsxBookData bookData, int oldSheetIndex, int newSheetIndex)
        {
            return ChangeFormulas(domParam, bookData, delegate(FormulaCtrl formulaCtrl)
            {
                return formulaCtrl.ChangeSheetId(oldSheetIndex, newSheetIndex);
            });
        }
    }
}
