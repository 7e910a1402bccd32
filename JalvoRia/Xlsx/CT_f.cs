/*
 * Holds one formula element. The t, ref and si attributes are read into fields, the element text
 * becomes nodeValue, and SetSharedRef derives numeric fields from si and ref. When a formula has a
 * valid si and a ref that parses, it raises maxSharedIndex on the CT_sheetData three parents up if
 * its si is larger. Formula text is handled by formulaCtrl: LoadCtrlString parses nodeValue
 * against the sheet data of the CT_worksheet four parents up, the address and sheet-name methods
 * forward to formulaCtrl, and SetElementData copies formulaCtrl's text back into nodeValue before
 * writing when formulaCtrl reports a change.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    internal class CT_f : XlsxBase
    {
        internal FormulaCtrl formulaCtrl = new FormulaCtrl();
        internal XlsxBaseAttr t;
        internal XlsxBaseAttr si;
        internal XlsxBaseAttr reference;
        internal XlsxBaseAttr ca;
        internal XlsxBaseAttr ce;
        internal XlsxBaseAttr d;
        internal XlsxBaseAttr dt2D;
        internal XlsxBaseAttr dtr;
        internal XlsxBaseAttr fill;
        internal XlsxBaseAttr r1;
        internal XlsxBaseAttr r2;

        /// <summary>
        /// Numeric si and the range parsed from ref. All are -1 until SetSharedRef runs, and rsx =
        /// -1 also marks a ref that is missing or could not be parsed.
        /// </summary>
        internal int internalsi = -1;
        internal int rsx = -1;
        internal int rsy = -1;
        internal int rex = -1;
        internal int rey = -1;

        public CT_f()
        {
        }

        /// <summary>
        /// The parent must be set before parsing, because GetElementData walks parent.parent.parent
        /// to update maxSharedIndex.
        /// </summary>
        public CT_f(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        public CT_f(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    XlsxAttribute attr = nodeMap.currentItem;
                    switch (attr.sName)
                    {
                        case "t":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, attr);
                            break;
                        case "ref":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, attr);
                            break;
                        case "si":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref si, attr);
                            break;
                        default:
                            LearnAttribute(attr.sName, attr.sValue, null, false, -1);
                            break;
                    }
                }
            }
            // InnerText joins all text below the element. When there are no child nodes, nodeValue
            // is left unchanged.
            if (node.node.HasChildNodes)
            {
                this.nodeValue = node.node.InnerText;
            }
            SetSharedRef();
            // Only a formula with a valid si and a ref that A1toXYW accepts takes part. For
            // example, si="4" with maxSharedIndex 2 raises maxSharedIndex to 4, while si with no
            // ref leaves it alone.
            if (this.internalsi >= 0 &&
                rsx >= 0)
            {   // 共通数式
                // The ancestor three levels up is cast to CT_sheetData, so this code depends on
                // that parent chain; any other type there throws InvalidCastException.
                int mMaxsi = ((CT_sheetData)parent.parent.parent).maxSharedIndex;
                if (mMaxsi < this.internalsi)
                {   // 最大数
                    ((CT_sheetData)parent.parent.parent).maxSharedIndex = this.internalsi;
                }
            }
            return true;
        }

        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int count = reader.AttributeCount;
                for (int num = 0; num < count; num++)
                {
                    reader.MoveToAttribute(num);
                    switch (reader.Name)
                    {
                        case "t":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, reader);
                            break;
                        case "ref":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, reader);
                            break;
                        case "si":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref si, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                reader.MoveToElement();
            }
            // SetSharedRef runs before the text is read; this order is fine because it uses only
            // the si and ref attributes.
            SetSharedRef();
            if (this.internalsi >= 0 &&
                rsx >= 0)
            {   // 共通数式
                int mMaxsi = ((CT_sheetData)parent.parent.parent).maxSharedIndex;
                if (mMaxsi < this.internalsi)
                {   // 最大数
                    ((CT_sheetData)parent.parent.parent).maxSharedIndex = this.internalsi;
                }
            }
            if (reader.IsEmptyElement)
            {
                return true;
            }
            // Text nodes up to the first end tag are stored in nodeValue; if several appear, the
            // last one is kept.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Text)
                {
                    this.nodeValue = reader.Value;
                }
            }
            return true;
        }

        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Copies formulaCtrl's text back into nodeValue first, so the written element carries
            // the edited formula.
            if (formulaCtrl.isModify)
            {
                FlashString();
            }
            if (domParam.document == null)
            {
                return true;
            }
            return SetDefaultElementData(domParam, baseElement);
        }
        internal override bool SetElementData(XlsxXml xml, string namespaceURI)
        {
            if (formulaCtrl.isModify)
            {
                FlashString();
            }
            return SetDefaultElementData(xml, namespaceURI);
        }

        internal void SetSharedRef()
        {
            // Every derived field is reset first, so running this again after si or ref change
            // leaves no stale range behind.
            internalsi = rsx = rsy = rex = rey = -1;
            if (XlsxBaseAttr.IsValid(si))
            {
                int w = 0;
                int h = 0;
                // An si that does not parse gives internalsi 0, because int.TryParse writes 0 on
                // failure.
                int.TryParse(si.value, out internalsi);
                // If ref is missing or A1toXYW rejects it, rsx is forced to -1, which tells
                // callers the formula has no usable range. The w and h results are not kept.
                if (!XlsxBaseAttr.IsValid(reference) ||
                    !XlsxShared.A1toXYW(reference.value, ref rsx, ref rsy, ref rex, ref rey, ref w, ref h))
                {
                    rsx = -1;
                }
            }
        }

        internal void LoadCtrlString()
        {
            // nodeValue must already hold the formula text. The sheet data comes from the
            // CT_worksheet four parents up.
            formulaCtrl.AnalysString(
                nodeValue,
                ((CT_worksheet)parent.parent.parent.parent).xlsxSheetData,
                null);
        }
        internal void FlashString()
        {
            formulaCtrl.FlashString(ref nodeValue);
        }
        internal bool ChangeCtrlAddress(int targetSheetId, int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount,bool absoluteChange)
        {
            // Returns formulaCtrl's result as is. nodeValue changes only later, when
            // SetElementData sees isModify and calls FlashString.
            return formulaCtrl.ChangeCtrlAddress(targetSheetId, baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount, absoluteChange);
        }
        internal bool ChangeSheetName(int targetSheetId)
        {
            return formulaCtrl.ChangeSheetName(targetSheetId);
        }
    }
}
