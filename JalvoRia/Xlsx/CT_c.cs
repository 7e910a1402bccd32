using System;
using System.Text;
using System.Globalization;
using System.Xml;
using System.IO;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Represents all cell data in the worksheet.
    /// <para>
    /// サマライズ セル データを表します。
    /// </para>
    /// </summary>
    internal class CT_c : XlsxBase
    {
        #region Fields

        /// <summary>
        /// Represents the r attribute which specifies a cell address.
        /// <para>
        /// r は、所在セルを指定するrを表します。
        /// </para>
        /// </summary>
        internal XlsxBaseAttr r;

        /// <summary>
        /// Represents the s attribute which specifies a format identifier.
        /// <para>
        /// s は、フォーマット ID を指定するsを表します。
        /// </para>
        /// </summary>
        internal XlsxBaseAttr s;

        /// <summary>
        /// Represents the t attribute which specifies an expression type.
        /// <para>
        /// t はデータ型を指定する t を表します。
        /// </para>
        /// </summary>
        internal XlsxBaseAttr t;

        /// <summary>
        /// CT_v element which contains cell string value.
        /// <para>
        /// セルの数値データを含んでいる要素CT_vです。
        /// </para>
        /// </summary>
        internal CT_v v;

        /// <summary>
        /// CT_f element which contains a formula.
        /// <para>
        /// 数式を含んでいる要素CT_fです。
        /// </para>
        /// </summary>
        internal CT_f f;

        /// <summary>
        /// Represents a row number.
        /// <para>
        /// 行を示す値。
        /// </para>
        /// </summary>
        internal int ry;

        /// <summary>
        /// Represents a column number.
        /// <para>
        /// 列を示す値。
        /// </para>
        /// </summary>
        internal int rx;

        /// <summary>
        /// Represents a format number.
        /// <para>
        /// 書式番号を示す値。
        /// </para>
        /// </summary>
        internal int internals;

        /// <summary>
        /// Represents a value mode of this cell.
        /// 
        /// This member has the CellXMLSettingClass value.
        /// <para>
        /// このセルのデータ タイプを示す値。
        /// 
        /// キャスト先はCellXMLSettingClassです。
        /// </para>
        /// </summary>
        internal byte vMode;

        /// <summary>
        /// Stores only a numeric value if this cell's data is only a numeric value.
        /// <para>
        /// セルのデータが数値で,数値以外情報を持たない場合に数値を保存する変数。
        /// </para>
        /// </summary>
        internal int vValue;

        #endregion

        #region Constructors

        /// <summary>
        /// Create an instance of this class.
        /// <para>
        /// このクラスのインスタンスを作成します。
        /// </para>
        /// </summary>
        public CT_c() { }

        /// <summary>
        /// Create an instance of this class with a XML node and set element data.
        /// <para>
        /// このクラスのインスタンスを XMLのノードから作成し、要素データを設定します。
        /// </para>
        /// </summary>
        /// <param name="node">
        /// XlsxNode that contains element data
        /// <para>
        /// 要素データを含んでいる XlsxNode
        /// </para>
        /// </param>
        /// <param name="p">
        /// Parent object of this instance
        /// <para>
        /// このインスタンスの親オブジェクト
        /// </para>
        /// </param>
        public CT_c(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        /// <summary>
        /// Create an instance of this class with a XmlReader and set element data.
        /// <para>
        /// このクラスのインスタンスを XmlReaderから作成し、要素データを設定します。
        /// </para>
        /// </summary>
        /// <param name="reader">
        /// XmlReader that contains element data
        /// <para>
        /// 要素データを含んでいる XmlReader
        /// </para>
        /// </param>
        /// <param name="p">
        /// Parent object of this instance
        /// <para>
        /// このインスタンスの親オブジェクト
        /// </para>
        /// </param>
        public CT_c(XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        #endregion

        #region Functions

        /// <summary>
        /// Releases the unmanaged resources used by and optionally releases the managed resources.
        /// <para>
        /// アプリケーションが使用しているアンマネージ リソースを解放し、マネージ リソースを解放するかどうかを指定します。
        /// </para>
        /// </summary>
        /// <param name="disposing">
        /// true to release managed resources; false to release only unmanaged resources.
        /// <para>
        /// マネージ リソースを解放するには true を、アンマネージ リソースだけを解放するには falseを指定します。
        /// </para>
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    v = null;
                    f = null;
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Read element data.
        /// <para>
        /// 要素データを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="node">
        /// XlsxNode that contains element data.
        /// <para>
        /// 要素データを含んでいる the XlsxNode.
        /// </para>
        /// </param>
        /// <returns>
        /// If true, success,
        /// if false, failure.
        /// <para>
        /// trueなら、成功
        /// falseなら、失敗
        /// </para>
        /// </returns>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attMap = new XlsxAttributeNodeMap(node.node);
            int nodeLength = attMap.length;

            // Gets attributes
            for (int ii = 0; ii < nodeLength; ii++)
            {
                if (attMap.GetItem(ii) == false)
                {
                    return false;
                }
                XlsxAttribute attribute = attMap.currentItem;
                switch (attribute.sName)
                {
                    case "r":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, attribute);
                        break;

                    case "s":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref s, attribute);
                        break;

                    case "t":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, attribute);
                        break;

                    default:
                        LearnAttribute(attribute.sName, attribute.sValue, null, false);
                        break;
                }
            }

            // Gets childNodes
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            nodeLength = nodeList.length;

            for (int ii = 0; ii < nodeLength; ii++)
            {
                if (nodeList.GetItem(ii) == false)
                {
                    return false;
                }

                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = nodeList.currentItem;
                    switch (childNode.sName)
                    {
                        case "v":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref v, childNode);
                            break;

                        case "f":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref f, childNode);
                            break;

                        default:
                            AppendDefaultNodeList(childNode, null, -1);
                            break;
                    }
                }
            }

            //
            // set row & col
            //
            // gets row & col
            int worth = 0;
            if (XlsxBaseAttr.IsValid(r))
            {
                // worth is filled by A1toXY but not used afterwards.
                XlsxShared.A1toXY(r.value, ref rx, ref ry, ref worth);
            }

            // gets xfno
            internals = XlsxBaseAttr.IsValid(s) ? int.Parse(s.value) : -1;

            return true;
        }

        /// <summary>
        /// Read with a XmlReader.
        /// <para>
        /// XmlReaderで読み込みます。
        /// </para>
        /// </summary>
        /// <param name="reader">
        /// The XmlReader for load xml.
        /// <para>
        /// ロードXMLのXmlReader
        /// </para>
        /// </param>
        /// <returns>
        /// If true, success,
        /// if false, failure.
        /// <para>
        /// trueなら、成功
        /// falseなら、失敗
        /// </para>
        /// </returns>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            // Gets attributes
            if (reader.HasAttributes)
            {
                int nodeLength = reader.AttributeCount;
                for (int ii = 0; ii < nodeLength; ii++)
                {
                    reader.MoveToAttribute(ii);
                    switch (reader.Name)
                    {
                        case "r":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, reader);
                            break;

                        case "s":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref s, reader);
                            break;

                        case "t":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            // type
            int typeIn = 0;
            if (XlsxBaseAttr.IsValid(t))
            {
                // Only the first character is checked, so t="s" and t="str" both give typeIn 1;
                // any other type gives 2, and no t gives 0.
                if (t.value[0] == 's')
                {
                    typeIn = 1;
                }
                else
                {
                    typeIn = 2;
                }
            }
            
            //
            // set row & col
            //
            if (XlsxBaseAttr.IsValid(r))
            {
                // gets row & col
                int worth = 0;
                XlsxShared.A1toXY(r.value, ref rx, ref ry, ref worth);

                ((CT_row)parent).defrx = rx;//has normal col number
            }
            else
            {
                // When the cell has a MM2 mode data, r attribute does not exist.
                // We learns the same row and an increasing column.
                //
                // rがない場合、ＭM2形式のデータの場合。
                //
                ry = ((CT_row)parent).ry;
                // Without an r attribute, the cell takes the row's number and the column one past
                // the previous cell's column, stored back on the row. For example, after a cell at
                // column 3, the next cell without r gets column 4.
                rx = (((CT_row)parent).defrx += 1);//has normal col number
            }

            // Gets xfno
            internals = XlsxBaseAttr.IsValid(s) ? int.Parse(s.value) : -1;

            //
            // Gets childNodes
            //
            if (reader.IsEmptyElement == true)
            {
                return true;
            }

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "v":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref v, reader);
                            break;

                        case "f":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref f, reader);
                            break;

                        default:
                            AppendDefaultNodeListXml(reader, null, -1);
                            break;
                    }
                }
            }

            //
            // Sets the vMode && vValue member for memory reduction
            //
            if (typeIn <= 1 && childNodeList.Count == 1 &&
                v != null && v.nodeValue != null)
            {
                int vLength = v.nodeValue.Length;

                // Checks whether the data is numeric or not.
                if (vLength < 9 && (!v.nodeValue.Contains(".") && !v.nodeValue.Contains("E")))
                {
                    // Sets the data only to this member and does not do File I/O and is speed up.
                    vMode = 1;
                    // If parsing fails, for example on a '-' sign with no digits, vValue becomes 0
                    // while vMode is still 1.
                    int.TryParse(v.nodeValue, out vValue);

                    // Removes childNodeList because it is no data and reduces a memory
                    childNodeList.Clear();
                    v = null;
                }
            }

            return true;
        }

        /// <summary>
        /// Copy element values from the specified cell into itself.
        /// <para>
        /// 指定された cell clone からその要素値を、自身にコピーします。
        /// </para>
        /// </summary>
        /// <param name="cell">
        /// CT_c instance
        /// <para>
        /// XlsxBase インスタンス。
        /// </para>
        /// </param>
        internal void Copy(CT_c cell)
        {
            // Copy base class information.
            base.Copy(cell);

            // Copy child-node.
            for (int ii = 0; ii < childNodeList.Count; ii++)
            {
                XlsxBase baseNode = childNodeList[ii];
                XlsxBase customClass = baseNode.customClass;
                // Children are matched by element name. Each v and f child is rebuilt as a new
                // object owned by this cell, so later edits do not change the source cell's
                // children.
                if (string.Compare(customClass.nodeName, "v") == 0)
                {
                    // Copy a value
                    
                    // create instance.
                    XlsxBase xlsxBaseTemp = CreateValue(false);
                    
                    // Set value with this child-node data.
                    xlsxBaseTemp.nodeValue = customClass.nodeValue;
                    baseNode.customClass = xlsxBaseTemp;
                }
                else if (string.Compare(customClass.nodeName, "f") == 0)
                {
                    // Copy a formula

                    // Create instance.
                    CT_f func = CreateFunc(false);
                    
                    // Set attrubute with this child-node data.
                    CT_f ct_f = (CT_f)customClass;
                    for (int tIndex = 0; tIndex < ct_f.attributeList.Count; tIndex++)
                    {
                        // Updates a shared formula.
                        XlsxBaseAttr attri = ct_f.attributeList[tIndex];

                        // t, ref and si are copied into the new formula's typed fields as well as
                        // its attribute list, because IsSharedFormulaBase and SetSharedRef read
                        // those fields.
                        if (String.Compare(attri.name, "t") == 0)
                        {
                            func.t = new XlsxBaseAttr();
                            func.t.value = attri.value;
                            func.LearnAttribute(attri.name, null, func.t, true);
                        }
                        else if (String.Compare(attri.name, "ref") == 0)
                        {
                            func.reference = new XlsxBaseAttr();
                            func.reference.value = attri.value;
                            func.LearnAttribute(attri.name, null, func.reference, true);
                        }
                        else if (String.Compare(attri.name, "si") == 0)
                        {
                            func.si = new XlsxBaseAttr();
                            func.si.value = attri.value;
                            func.LearnAttribute(attri.name, null, func.si, true);
                        }
                        else
                        {
                            func.LearnAttribute(attri.name, attri.value, null, false);
                        }
                    }

                    // Updates boundary value.
                    if (ct_f.formulaCtrl.isModify == true)
                    {
                        ct_f.formulaCtrl.FlashString(ref ct_f.nodeValue);
                        ct_f.LoadCtrlString();
                    }

                    // Updates boundrary string.
                    func.nodeValue = ct_f.nodeValue;
                    func.LoadCtrlString();

                    // Updates shared info
                    func.SetSharedRef();
                    
                    baseNode.customClass = func;
                }
            }

            rx = cell.rx;
            ry = cell.ry;
            internals = cell.internals;

            // cell.r is read without a validity check, so the source cell must have an r
            // attribute.
            r = new XlsxBaseAttr();
            r.name = cell.r.name;
            r.value = cell.r.value;

            this.vMode = cell.vMode;
            this.vValue = cell.vValue;

            if (XlsxBaseAttr.IsValid(cell.t))
            {
                t = new XlsxBaseAttr();
                t.name = cell.t.name;
                t.value = cell.t.value;
                LearnAttribute("t", null, t, true);
            }

            if (XlsxBaseAttr.IsValid(cell.s))
            {
                s = new XlsxBaseAttr();
                s.name = cell.s.name;
                s.value = cell.s.value;
                LearnAttribute("s", null, s, true);
            }
        }

        /// <summary>
        /// Create a v element.
        /// <para>
        /// v要素を作成します。
        /// </para>
        /// </summary>
        /// <param name="appendDefaultList">
        /// If true, this element is added in the tag order list to be output.
        /// <para>
        /// true なら出力すべきタグ順リストへ追加する
        /// </para>
        /// </param>
        /// <returns>
        /// A CT_v element instance
        /// <para>
        /// CT_v 要素インスタンスを返します。
        /// </para>
        /// </returns>
        internal CT_v CreateValue(bool appendDefaultList)
        {
            // Creating a v node ends compact mode, so readers take the value from v instead of
            // vValue.
            vMode = 0;
            vValue = 0;

            // Creates a v element
            CT_v v_temp = new CT_v();
            v_temp.SetParent(this, "v");
            this.v = v_temp;

            if (appendDefaultList == true)
            {
                AppendDefaultNodeList(null, v_temp, -1);
                SetModify();
            }

            return v_temp;
        }

        /// <summary>
        /// Create a f element.
        /// <para>
        /// f要素を作成します。
        /// </para>
        /// </summary>
        /// <param name="appendDefaultList">
        /// If true, this element is added in the tag order list to be output.
        /// <para>
        /// true なら出力すべきタグ順リストへ追加する
        /// </para>
        /// </param>
        /// <returns>
        /// A CT_f element instance
        /// <para>
        /// CT_f 要素インスタンスを返します。
        /// </para>
        /// </returns>
        internal CT_f CreateFunc(bool appendDefaultList)
        {
            // Creates a f element
            CT_f func_temp = new CT_f();
            (func_temp as CT_f).SetParent(this, "f");
            this.f = func_temp;

            if (appendDefaultList == true)
            {
                AppendDefaultNodeList(null, func_temp, -1);
                SetModify();
            }

            return func_temp;
        }

        /// <summary>
        /// Determines whether this instance is the base cell for the shared-formula.
        /// <para>
        /// このインスタンスが共有数式の基本セルであるかどうか
        /// </para>
        /// </summary>
        /// <returns></returns>
        internal bool IsSharedFormulaBase()
        {
            // Judges whether the formula is written by a shared-formula
            if (this.f == null ||
                XlsxBaseAttr.IsValid(f.t) == false ||
                XlsxBaseAttr.IsValid(f.reference) == false ||
                XlsxBaseAttr.IsValid(f.si) == false ||
                String.Compare(f.t.value, "shared") != 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gets a cell's value.
        /// <para>
        /// セルの値を取得します。
        /// </para>
        /// </summary>
        /// <param name="cellValue">
        /// Used to return the cell'scontent(value, s, etc...).
        /// <para>
        /// セルの内容(値, 文字列等) を返却するargumentを渡して下さい。
        /// </para>
        /// </param>
        /// <returns>
        /// true:  Success.
        /// 
        /// false: It fails.
        /// <para>
        /// true:  取得成功.
        /// 
        /// false: getに失敗しました.
        /// </para>
        /// </returns>
        internal bool GetCellValue(ref XlsxCellValue cellValue)
        {
            if (cellValue == null)
            {
                return false;
            }

            cellValue.xfno = internals;

            // A nonzero vMode means the value is held in vValue instead of v. With t="s", vValue
            // is a shared-string index; with no t, it is the numeric value itself. Any other t
            // falls through to the v-based handling below.
            if (vMode != 0)
            {
                // Gets either value or string, because this cell is either value(or string).
                if (XlsxBaseAttr.IsValid(t))
                {
                    // This cell has a string.
                    if (String.Compare(t.value, "s") == 0)
                    {
                        cellValue.valueType = XlsxCellValueType.String;
                        cellValue.s = ((CT_worksheet)parent.parent.parent).
                                xlsxBookData.GetSharedString(vValue);
                        // A shared-string index that does not resolve is reported as an empty
                        // string instead of null.
                        if (cellValue.s == null)
                        {
                            cellValue.s = "";
                        }
                        cellValue.strVal = "";
                        return true;
                    }
                }
                else
                {
                    // This cell has only a value.
                    cellValue.valueType = XlsxCellValueType.Long;
                    cellValue.lVal = vValue;
                    return true;
                }
            }

            if (this.v == null)
            {
                // There are no cell data.
                cellValue.valueType = XlsxCellValueType.XFNO;
                cellValue.s = "";
                cellValue.strVal = "";
                return true;
            }

            // A v node with null or empty text is reported the same way as a cell with no value at
            // all: style only.
            int length = v.nodeValue != null ? v.nodeValue.Length : 0;
            if (length <= 0)
            {
                cellValue.valueType = XlsxCellValueType.XFNO;
                cellValue.s = "";
                cellValue.strVal = "";
                return true;
            }

            if (XlsxBaseAttr.IsValid(t))
            {
                // type exists. OpenSave2007

                if (String.Compare(t.value, "s") == 0)
                {
                    //
                    // string
                    //
                    cellValue.valueType = XlsxCellValueType.String;
                    int strNo = 0;
                    int.TryParse(v.nodeValue, out strNo);
                    cellValue.s = ((CT_worksheet)parent.parent.parent).
                                xlsxBookData.GetSharedString(strNo);
                    cellValue.strVal = "";
                    return true;
                }
                else if (String.Compare(t.value, "str") == 0)
                {
                    //
                    // formula string
                    //
                    cellValue.valueType = XlsxCellValueType.FormulaS;
                    cellValue.s = (f != null) ? f.nodeValue : "";
                    cellValue.strVal = v.nodeValue;
                    return true;
                }
                else if (String.Compare(t.value, "e") == 0)
                {
                    //
                    // formula string
                    //
                    cellValue.valueType = XlsxCellValueType.FormulaS;
                    cellValue.s = (f != null) ? f.nodeValue : "";
                    cellValue.strVal = v.nodeValue;
                    return true;
                }
                else if (String.Compare(t.value, "b") == 0)
                {
                    //
                    // bool(int)
                    //
                    cellValue.valueType = XlsxCellValueType.Long;
                    cellValue.s = (f != null) ? f.nodeValue : "";
                    int.TryParse(v.nodeValue, out cellValue.lVal);
                    cellValue.strVal = "";
                    return true;
                }
                else if (String.Compare(t.value, "inlineStr") == 0)
                {
                    //
                    // inlineStr
                    //
                    cellValue.valueType = XlsxCellValueType.String;
                    cellValue.s = (v != null) ? v.nodeValue : "";
                    cellValue.strVal = "";
                    return true;
                }
                else if (String.Compare(t.value, "n") == 0)
                {
                }
                else
                {
                    // analyse error
                    return false;
                }
            }

            // A formula whose result has t absent or "n" is always reported as Double, even when
            // the stored result looks like an integer.
            if (this.f != null)
            {
                // formula
                if (this.f.nodeValue != null)
                {
                    //
                    // formula double
                    //
                    cellValue.s = f.nodeValue;
                    cellValue.valueType = XlsxCellValueType.Double;
                    double.TryParse(v.nodeValue, NumberStyles.Float, CultureInfo.InvariantCulture, out cellValue.dblVal);
                    return true;
                }
            }

            // value
            cellValue.s = "";
            cellValue.strVal = v.nodeValue;
            // Values longer than 9 characters, or with '.' or 'E', are read as double; shorter
            // plain digit strings are read as int. A 9-character value is still parsed as int, so
            // large ones can fail TryParse and give 0.
            if (length > 9 ||
                (v.nodeValue.Contains(".") || v.nodeValue.Contains("E")))
            {
                //
                // double
                //
                cellValue.valueType = XlsxCellValueType.Double;
                double.TryParse(v.nodeValue, NumberStyles.Float, CultureInfo.InvariantCulture, out cellValue.dblVal);
            }
            else
            {
                //
                // int
                //
                cellValue.valueType = XlsxCellValueType.Long;
                int.TryParse(v.nodeValue, out cellValue.lVal);
            }
            return true;
        }

        /// <summary>
        /// Deletes cell contents, but keeps cell attributes.
        /// <para>
        /// セルの属性はそのままで、セルの内容を削除します。
        /// </para>
        /// </summary>
        /// <param name="cellValue">
        /// Determines whether the cell has a formula or a value.
        /// <para>
        /// セルに数式を設定するか、値を設定するか判定します。
        /// </para>
        /// </param>
        internal void ClearCell(XlsxCellValue cellValue)
        {
            // If this property cell is XFNO, because there is no property to write.
            if (cellValue.valueType == XlsxCellValueType.XFNO)
            {
                return;
            }

            // Bit value 2 records that the cell had a formula before clearing; 1 is added below if
            // the new value is a formula. Only exactly 1 or 2 triggers a calc-chain update, so 3,
            // an old formula replaced by a new one, leaves the chain as it is.
            uint sumDeleteCalcChainRequred = (f != null) ? 2u : 0u;

            // For too slow, implement not use DeleteCell. 
            // Sets the null pointer.

            // In the case of the struct of a shared-formula is used, the correction is neccessary.
            if (f != null)
            {
                ((CT_worksheet)parent.parent.parent).xlsxSheetData.
                    MoveSharedFormulaBase(this, rx, ry, rx, ry);
            }

            // Custom classes are detached before the list is cleared, so no child node still
            // points at the old v or f objects.
            for (int ii = childNodeList.Count - 1; ii >= 0; ii--)
            {
                childNodeList[ii].customClass = null;
            }

            childNodeList.Clear();

            // Deletes custom formulaCtrl element
            v = null;
            f = null;

            // Initializes vMode
            vMode = 0;
            vValue = 0;

            // Deletes t attribute
            if (XlsxBaseAttr.IsValid(t))
            {
                t.value = "";
                RemoveAttribute("t");
            }

            // If this cell has a formula data or value data sets either formula or value
            if (cellValue.valueType == XlsxCellValueType.FormulaV ||
                cellValue.valueType == XlsxCellValueType.FormulaS)
            {
                sumDeleteCalcChainRequred |= 1u;
            }

            //
            // CalcChain
            // 
            if (sumDeleteCalcChainRequred == 1u ||
                sumDeleteCalcChainRequred == 2u)
            {
                int sheetNo = ((CT_worksheet)parent.parent.parent).ownSheetIndex;
                ((CT_worksheet)parent.parent.parent).xlsxBookData.SearchCalcChain(rx, ry, sheetNo,
                                 (sumDeleteCalcChainRequred == 2u),
                                 this);
            }
        }

        /// <summary>
        /// Deletes already existing formula.
        /// <para>
        /// 既に存在している数式を削除します。
        /// </para>
        /// </summary>
        internal void DeleteV()
        {
            DELETE_DEFAULT_NODE_TAG<CT_v>(v, "v");
        }
        
        /// <summary>
        /// Sets a value to this cell.
        /// <para>
        /// セルに値を設定します。
        /// </para>
        /// </summary>
        /// <param name="cellValue">
        /// a value, string, etc...
        /// <para>
        /// 値や文字列など
        /// </para>
        /// </param>
        /// <returns>
        /// true:  Success.
        /// 
        /// false: It fails.
        /// <para>
        /// true:  設定成功.
        /// 
        /// false: 設定に失敗しました.
        /// </para>
        /// </returns>
        internal bool WriteValue(XlsxCellValue cellValue)
        {
            // In mm1 stream mode the cell is emptied first, so the old value, formula and t do not
            // mix with the new ones. In other modes the existing contents are kept and only
            // overwritten.
            if (((CT_sheetData)parent.parent).streamMode == StreamMode.mm1)
            {
                ClearCell(cellValue);
            }

            // Sets style id (this instance's styleid > parent instance's styleid > file's styleid)
            if (XlsxBaseAttr.IsValid(s) == false)
            {
                int styleId = cellValue.xfno;
                if (styleId < 0)
                {
                    CT_row ct_row = (CT_row)parent;
                    if (XlsxBaseAttr.IsValid(ct_row.s))
                    {
                        int.TryParse(ct_row.s.value, out styleId);
                    }
                }
                if (styleId < 0)
                {
                    CT_worksheet ct_worksheet = (CT_worksheet)
                            parent.parent.parent;
                    if (ct_worksheet != null)
                    {
                        XlsxSheetData xlsxSheetData = ct_worksheet.xlsxSheetData;
                        if (xlsxSheetData != null)
                        {
                            styleId = xlsxSheetData.GetColXfNo(rx);
                        }
                    }
                }
                if (styleId >= 0)
                {
                    internals = styleId;
                    s = new XlsxBaseAttr();
                    s.value = internals.ToString();
                    LearnAttribute("s", null, s, false);
                }
            }
            else
            {
                if (cellValue.xfno >= 0)
                {
                    // change xfno
                    internals = cellValue.xfno;
                    s.value = internals.ToString();
                    LearnAttribute("s", null, s, true);
                }
                else if (cellValue.valueType == XlsxCellValueType.XFNO && cellValue.xfno == -1)
                {
                    //
                    // Deletes style ID
                    //
                    s.value = "";
                    internals = 0;
                    LearnAttribute("s", null, s, true);
                }
            }

            switch (cellValue.valueType)
            {
                // Long values are kept only in vValue without creating a v node; ClearCell
                // normally ran first in mm1 mode, so no stale v is left in that case.
                case XlsxCellValueType.Long:
                    // the write is extremely slow if Double to write
                    vMode = 1;
                    vValue = cellValue.lVal;
                    break;

                case XlsxCellValueType.InitValue:
                // Deletes an even value.
                // deletion
                    vMode = 0;
                    vValue = 0;
                    DeleteV();
                    break;

                case XlsxCellValueType.Int64:
                    v = CreateValue(true);
                    v.nodeValue = cellValue.i64Val.ToString();                
                    break;
                    
                case XlsxCellValueType.Double:
                    v = CreateValue(true);
                    v.nodeValue = cellValue.dblVal.ToString("R", CultureInfo.InvariantCulture);
                    break;
                case XlsxCellValueType.String:
                    // A character is written when +.
                    if (t == null)
                    {
                        t = new XlsxBaseAttr();
                    }
                    t.value = "s";
                    LearnAttribute("t", null, t, false);

                    // Strings are stored as a shared-string index in vValue with t="s", matching
                    // the compact form that GetCellValue reads.
                    vMode = 1;
                    vValue = ((CT_worksheet)parent.parent.parent).
                            xlsxBookData.SearchStringNo(cellValue.s);
                    break;
                case XlsxCellValueType.FormulaV:
                    f = CreateFunc(true);
                    f.nodeValue = cellValue.s;
                    f.LoadCtrlString();

                    // isNonValueTag suppresses the cached result, so only the f element is
                    // written.
                    if (cellValue.isNonValueTag == false)
                    {
                        v = CreateValue(true);
                        v.nodeValue = cellValue.dblVal.ToString("R", CultureInfo.InvariantCulture);
                    }

                    break;
                case XlsxCellValueType.FormulaS:
                    f = CreateFunc(true);
                    f.nodeValue = cellValue.s;
                    f.LoadCtrlString();

                    if (cellValue.isNonValueTag == false)
                    {
                        v = CreateValue(true);
                        v.nodeValue = cellValue.strVal;                        
                    }

                    // t="str" marks the cached result as text, which GetCellValue reports back as
                    // FormulaS.
                    if (t == null)
                    {
                        t = new XlsxBaseAttr();
                    }
                    t.value = "str";
                    LearnAttribute("t", null, t, false);

                    break;

                default:
                    break;
            }

            SetModify();
            return true;
        }

        /// <summary>
        /// Sets a value inside the cell.
        /// <para>
        /// セルに値を設定します。
        /// </para>
        /// </summary>
        /// <param name="value">
        /// A int value set in the cell.
        /// <para>
        /// セルに設定する int値
        /// </para>
        /// </param>
        /// <param name="stringValue">
        /// A string set in the sell (if value has been set, ignored).
        /// <para>
        /// セルに設定する文字列(valueが設定されていれば無視されます)
        /// </para>
        /// </param>
        /// <returns>
        /// true:  Success.
        /// 
        /// false: It fails.
        /// <para>
        /// true:  設定成功.
        /// 
        /// false: 設定に失敗しました.
        /// </para>
        /// </returns>
        internal bool WriteValue(int value, string stringValue)
        {
            XlsxCellValue cellValue = new XlsxCellValue();
            if (stringValue != null)
            {
                cellValue.valueType = XlsxCellValueType.String;
                cellValue.s = stringValue;
            }
            else
            {
                cellValue.valueType = XlsxCellValueType.Long;
                cellValue.lVal = value;
            }
            return WriteValue(cellValue);
        }

        /// <summary>
        /// Load the indexed cell data from memory.
        /// <para>
        /// メモリから索引セルデータを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="cellIndexInfo">
        /// The index information of the cell.
        /// <para>
        /// セルの索引情報
        /// </para>
        /// </param>
        /// <returns>
        /// The cell data.
        /// <para>
        /// セル データ
        /// </para>
        /// </returns>
        internal CT_c Load(CellIndexInfo cellIndexInfo)
        {
            long position;
            // The current position is kept and restored after the read, so that a later Save still
            // appends at the end of searchStream instead of overwriting from the loaded record's
            // position.
            position = ((CT_sheetData)this.parent.parent).searchStream.Position;
            ((CT_sheetData)this.parent.parent).searchStream.Seek(cellIndexInfo.pos, SeekOrigin.Begin);

            byte[] bytes = new byte[cellIndexInfo.len];
            ((CT_sheetData)this.parent.parent).searchStream
                .Read(bytes, cellIndexInfo.len);

            ((CT_sheetData)this.parent.parent).searchStream.Seek(position, SeekOrigin.Begin);

            return GetCell(bytes);
        }

        /// <summary>
        /// Stores the indexed cell data in memory.
        /// <para>
        /// メモリに索引セルデータを保存します。
        /// </para>
        /// </summary>
        /// <param name="cellIndexInfo">
        /// The index information of the cell.
        /// <para>
        /// セルの索引情報
        /// </para>
        /// </param>
        /// <returns>
        /// true:  Success.
        /// 
        /// false: It fails.
        /// <para>
        /// true:  設定成功
        /// 
        /// false: 設定に失敗しました
        /// </para>
        /// </returns>
        internal bool Save(ref CellIndexInfo cellIndexInfo)
        {
            MemoryStream memory = new MemoryStream();

            // The field order written here must match GetCell exactly: ry, rx, r, s, t, vMode,
            // vValue, an f flag with eleven f attributes and the formula text, then a v flag with
            // the value text. Adding or reordering a field requires changing both methods
            // together.
            WriteIntData(memory, ry);
            WriteIntData(memory, rx);
            WriteAttributeData(memory, r);
            WriteAttributeData(memory, s);
            WriteAttributeData(memory, t);
            WriteData(memory, vMode);
            WriteIntData(memory, vValue);
            // A 4-byte flag of 1 or 0 tells GetCell whether the formula block follows, so a cell
            // without a formula costs only these four bytes here.
            WriteIntData(memory, f != null ? 1 : 0);
            if (f != null)
            {
                WriteAttributeData(memory, f != null ? f.ca : null);
                WriteAttributeData(memory, f != null ? f.ce : null);
                WriteAttributeData(memory, f != null ? f.d : null);
                WriteAttributeData(memory, f != null ? f.dt2D : null);
                WriteAttributeData(memory, f != null ? f.dtr : null);
                WriteAttributeData(memory, f != null ? f.fill : null);
                WriteAttributeData(memory, f != null ? f.r1 : null);
                WriteAttributeData(memory, f != null ? f.r2 : null);
                WriteAttributeData(memory, f != null ? f.reference : null);
                WriteAttributeData(memory, f != null ? f.si : null);
                WriteAttributeData(memory, f != null ? f.t : null);
                WriteStringData(memory, f != null ? f.nodeValue : null);
            }
            WriteIntData(memory, v != null ? 1 : 0);
            if (v != null)
            {
                WriteStringData(memory, v != null ? v.nodeValue : null);
            }
            // GetBuffer returns the stream's whole internal array, which can be longer than the
            // bytes written, so len and the bytes written to searchStream may include unused
            // trailing capacity; GetCell reads fields in order and ignores anything after the last
            // one.
            byte[] bytes = memory.GetBuffer();
            
            // The record is appended at the stream's current position, and pos and len are what
            // Load later uses to seek back and read exactly this record.
            cellIndexInfo.pos = ((CT_sheetData)this.parent.parent).searchStream.Position;
            
            cellIndexInfo.len = bytes.Length;

            try
            {
                ((CT_sheetData)this.parent.parent).searchStream
                .Write(bytes, bytes.Length);
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Retrieves cell contents from memory.
        /// <para>
        /// メモリからセルの内容を取得します。
        /// </para>
        /// </summary>
        /// <param name="bytes">
        /// The buffer stored to memory.
        /// <para>
        /// メモリに保存したバッファ
        /// </para>
        /// </param>
        /// <returns>
        /// The cell data.
        /// <para>
        /// セル データ
        /// </para>
        /// </returns>
        internal CT_c GetCell(byte[] bytes)
        {
            MemoryStream memory = new MemoryStream(bytes);

            // Reads in the same order Save wrote; each attribute that came back valid is also
            // added to attributeList so it is emitted again when the cell is written out.
            ry = ReadIntData(memory);
            rx = ReadIntData(memory);
            r = ReadAttributeData(memory);
            if (XlsxBaseAttr.IsValid(r))
            {
                attributeList.Add(r);
            }
            s = ReadAttributeData(memory);
            if (XlsxBaseAttr.IsValid(s))
            {
                // A stored s attribute is expected to hold an integer style index; int.Parse
                // throws on any other text.
                internals = int.Parse(s.value);
                attributeList.Add(s);
            }
            t = ReadAttributeData(memory);
            if (XlsxBaseAttr.IsValid(t))
            {
                attributeList.Add(t);
            }
            vMode = ReadData(memory);
            vValue = ReadIntData(memory);
            // A flag of 1 means the formula block follows; any other value means it was not
            // written and must not be read.
            if (ReadIntData(memory) == 1)
            {
                f = new CT_f();
                f.SetParent(this, "f");
                f.nodeName = "f";
                f.ca = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.ca))
                {
                    f.attributeList.Add(f.ca);
                }
                f.ce = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.ce))
                {
                    f.attributeList.Add(f.ce);
                }
                f.d = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.d))
                {
                    f.attributeList.Add(f.d);
                }
                f.dt2D = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.dt2D))
                {
                    f.attributeList.Add(f.dt2D);
                }
                f.dtr = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.dtr))
                {
                    f.attributeList.Add(f.dtr);
                }
                f.fill = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.fill))
                {
                    f.attributeList.Add(f.fill);
                }
                f.r1 = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.r1))
                {
                    f.attributeList.Add(f.r1);
                }      
                f.r2 = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.r2))
                {
                    f.attributeList.Add(f.r2);
                }
                f.reference = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.reference))
                {
                    f.attributeList.Add(f.reference);
                }
                f.si = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.si))
                {
                    f.attributeList.Add(f.si);
                }
                f.t = ReadAttributeData(memory);
                if (XlsxBaseAttr.IsValid(f.t))
                {
                    f.attributeList.Add(f.t);
                }
                f.nodeValue = ReadStringData(memory);
                childNodeList.Add(f);
            }
            // The value flag is read only after the formula block has been consumed, since Save
            // wrote v after f.
            if (ReadIntData(memory) == 1)
            {
                v = new CT_v();
                v.SetParent(this, "v");
                v.nodeName = "v";
                v.nodeValue = ReadStringData(memory);
                childNodeList.Add(v);
            }
            return this;
        }

        /// <summary>
        /// Reads a byte data from memory.
        /// <para>
        /// メモリから１バイトデータを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to read data.
        /// <para>
        /// データを読み込むメモリ
        /// </para>
        /// </param>
        /// <returns>
        /// Byte data.
        /// <para>
        /// １バイトデータ
        /// </para>
        /// </returns>
        internal byte ReadData(MemoryStream memory)
        {
            // ReadByte returns -1 at end of stream, which this cast turns into 255.
            int data = memory.ReadByte();
            return (byte)data;
        }

        /// <summary>
        /// Reads a int data from memory.
        /// <para>
        /// メモリからIntデータを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to read data.
        /// <para>
        /// データを読み込むメモリ
        /// </para>
        /// </param>
        /// <returns>
        /// The int data.
        /// <para>
        /// int データ
        /// </para>
        /// </returns>
        internal int ReadIntData(MemoryStream memory)
        {
            byte[] data = new byte[4];
            memory.Read(data, 0, 4);
            return BitConverter.ToInt32(data, 0);
        }

        /// <summary>
        /// Reads a string data from memory.
        /// <para>
        /// メモリから文字列データを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to read data.
        /// <para>
        /// データを読み込むメモリ
        /// </para>
        /// </param>
        /// <returns>
        /// The string data.
        /// <para>
        /// 文字列 データ
        /// </para>
        /// </returns>
        internal string ReadStringData(MemoryStream memory)
        {
            byte[] bytes = new byte[4];
            memory.Read(bytes, 0, 4);
            int size = BitConverter.ToInt32(bytes, 0);
            // A length of 0 stands for both a null and an empty string, because WriteStringData
            // writes 0 for either; reading back always gives null.
            if (size == 0)
            {
                return null;
            }
            bytes = new Byte[size];
            memory.Read(bytes, 0, size);
            return Encoding.UTF8.GetString(bytes);
        }

        /// <summary>
        /// Reads a attribute data from memory.
        /// <para>
        /// メモリから属性データを読み込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to read data.
        /// <para>
        /// データを読み込むメモリ
        /// </para>
        /// </param>
        /// <returns>
        /// The attribute data.
        /// <para>
        /// 属性データ
        /// </para>
        /// </returns>
        internal XlsxBaseAttr ReadAttributeData(MemoryStream memory)
        {
            byte[] bytes = new Byte[4];
            memory.Read(bytes, 0, 4);
            int size = BitConverter.ToInt32(bytes, 0);
            XlsxBaseAttr attr = null;
            // A size of 0 means no attribute was stored and null is returned. A present name
            // followed by a zero-length value leaves value at its default.
            if (size != 0)
            {
                attr = new XlsxBaseAttr();
                bytes = new Byte[size];
                memory.Read(bytes, 0, size);
                attr.name = Encoding.UTF8.GetString(bytes);
                bytes = new Byte[4];
                memory.Read(bytes, 0, 4);
                size = BitConverter.ToInt32(bytes, 0);
                if (size == 0)
                {
                    return attr;//"value"の値は""にしておく
                }
                bytes = new Byte[size];
                memory.Read(bytes, 0, size);
                attr.value = Encoding.UTF8.GetString(bytes);
            }
            return attr;
        }

        /// <summary>
        /// Writes a int data to memory.
        /// <para>
        /// メモリにbyteデータを書き込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to write data.
        /// <para>
        /// データを書き込むメモリ
        /// </para>
        /// </param>
        /// <param name="value">
        /// The int data.
        /// <para>
        /// Int データ
        /// </para>
        /// </param>
        internal void WriteData(MemoryStream memory, byte value)
        {
            memory.WriteByte(value);
        }

        /// <summary>
        /// Writes a int data to memory.
        /// <para>
        /// メモリにintデータを書き込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to write data.
        /// <para>
        /// データを書き込むメモリ
        /// </para>
        /// </param>
        /// <param name="value">
        /// The int data.
        /// <para>
        /// Int データ
        /// </para>
        /// </param>
        internal void WriteIntData(MemoryStream memory, int value)
        {
            memory.Write(BitConverter.GetBytes(value), 0, 4);
        }

        /// <summary>
        /// Writes a string data to memory.
        /// <para>
        /// メモリに文字列データを書き込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to write data.
        /// <para>
        /// データを書き込むメモリ
        /// </para>
        /// </param>
        /// <param name="value">
        /// The string data.
        /// <para>
        /// 文字列 データ
        /// </para>
        /// </param>
        internal void WriteStringData(MemoryStream memory, string value)
        {
            // Null and empty are both written as a single 4-byte zero length.
            if (string.IsNullOrEmpty(value))
            {
                memory.Write(BitConverter.GetBytes(0), 0, 4);
                return;
            }

            // UTF-8 is used here and in ReadStringData, so the stored text round-trips whatever
            // characters it holds.
            byte[] bytes = Encoding.UTF8.GetBytes(value);
            memory.Write(BitConverter.GetBytes(bytes.Length), 0, 4);
            memory.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes a attribute data to memory.
        /// <para>
        /// メモリに属性データを書き込みます。
        /// </para>
        /// </summary>
        /// <param name="memory">
        /// The memory to write data.
        /// <para>
        /// データを書き込むメモリ
        /// </para>
        /// </param>
        /// <param name="attr">
        /// The attribute data.
        /// <para>
        /// 属性データ
        /// </para>
        /// </param>
        internal void WriteAttributeData(MemoryStream memory, XlsxBaseAttr attr)
        {
            // An invalid or missing attribute is written as a single 4-byte zero, which
            // ReadAttributeData turns back into null.
            if (!XlsxBaseAttr.IsValid(attr))
            {
                memory.Write(BitConverter.GetBytes(0), 0, 4);
                return;
            }
            byte[] bytes = Encoding.UTF8.GetBytes(attr.name);
            memory.Write(BitConverter.GetBytes(bytes.Length), 0, 4);
            if (bytes.Length != 0)
            {
                memory.Write(bytes, 0, bytes.Length);
            }
            bytes = Encoding.UTF8.GetBytes(attr.value);
            memory.Write(BitConverter.GetBytes(bytes.Length), 0, 4);
            if (bytes.Length != 0)
            {
                memory.Write(bytes, 0, bytes.Length);
            }
        }

        #endregion
    }

    /// <summary>
    /// Holds where a paged cell's record sits in searchStream: pos is its offset, len is its byte
    /// count as set by Save.
    /// </summary>
    internal class CellIndexInfo
    {
        #region Fields

        internal int rx;
        internal int len;
        internal long pos;

        #endregion
    }
}
