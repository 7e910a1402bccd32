/*
 * Represents a line style reference: an idx attribute plus color children of six DrawingML kinds.
 * Parsing runs from an XmlNode wrapper or an XmlReader after the constructor sets the parent. idx
 * and the six color elements are kept in fields, and other items go to LearnAttribute or the
 * default node list. CreateScrgbClr and CreateSchemeClr each build a color child, attach it and
 * its attributes, and call SetModify. The srgbClr, hslClr, prstClr and sysClr fields use the
 * CT_schemeClr type, so those elements are parsed by that class.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - Part1 - Styles
/// 線スタイル参照
/// <para>構文　：CT_StyleMatrixReference</para>
/// <para>親　　：[CT_ShapeStyle], [CT_GvmlShapeStyle], [CT_XdrShapeStyle]</para>
/// <para>子　　：[CT_SchemeColor]</para>
/// </summary>
internal class CT_lnRef : XlsxBase
    {
        /// <summary>線スタイル参照を行う id</summary>
        internal XlsxBaseAttr idx;

        /// <summary>パレットキー参照色定義(例："lt1")</summary>
        internal CT_schemeClr schemeClr;

        /// <summary>Scアルファエントリを使用してRGBエントリを使用してRGBカラーモデルで定義された色 </summary>
        internal CT_scrgbClr scrgbClr;

        /// <summary>sRGBカラーモデルを使用して定義された色[ECMA-376 Part1 20.1.2.3.32]</summary>
        internal CT_schemeClr srgbClr;

        /// <summary>六角　色定義(alpha値は 0～255)</summary>
        internal CT_schemeClr hslClr;

        /// <summary>プリセット色定義</summary>
        internal CT_schemeClr prstClr;

        /// <summary>システム色定義</summary>
        internal CT_schemeClr sysClr;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_lnRef()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_lnRef(XlsxNode node, XlsxBase p)
        {
            // The parent link comes first so it exists while parsing. The bool from GetElementData
            // is dropped, so a lookup failure leaves a partly filled object.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_lnRef(System.Xml.XmlReader reader, XlsxBase p)
        {
            // The reader has to be on the lnRef start tag; parsing advances it through the
            // element's content.
            this.SetParent(p);
            this.GetElementData(reader);
        }

        /// <summary>
        /// 廃棄
        /// .NETの慣習例としてフィールドに別のクラスの解放可能なオブジェクトが含まれている場合、そのクラスの Dispose() メソッドを呼び出す必要があります
        /// </summary>
        /// <param name="disposing">disposing是true:マネージリソース/非マネージリソース両方を解放可能な場合呼び出される, .falseの場合は非マネージリソースのみを解放</param>
        protected override void Dispose(bool disposing)
        {
            // Color references are cleared only once. The base class Dispose is called every time.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // マネージド オブジェクトのここで削除...
                    this.schemeClr = null;
                    this.scrgbClr = null;
                    this.srgbClr = null;
                    this.hslClr = null;
                    this.prstClr = null;
                    this.sysClr = null;
                }

                // アンマネージド オブジェクトのここで削除...
            }

            // 親クラスのDispose()を呼び出します.
            base.Dispose(disposing);
        }

        /// <summary>
        /// top Element からデータを収集する。
        /// </summary>
        /// <param name="node">top element</param>
        /// <returns>true:normal.</returns>
        internal override bool GetElementData(XlsxNode node)
        {
            // Attributes are read first and then children. A false from GetItem at either step
            // returns false straight away, with earlier fields left set.
            this.SetOriginalNodeName(node);
            // マップ
            XlsxAttributeNodeMap attr_map = new XlsxAttributeNodeMap(node.node);
            // アトリビュート解析
            int nodeCount = attr_map.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (attr_map.GetItem(i) == false)
                {
                    return false;
                }

                XlsxAttribute attr = attr_map.currentItem;
                // idx is the only attribute with its own field. Any other attribute goes to
                // LearnAttribute by raw name and value.
                switch (attr.sName)
                {
                case "idx":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.idx, attr);
                    break;
                default:
                    this.LearnAttribute(attr.sName, attr.sValue);
                    break;
                }
            }

            // 子要素マップ
            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            // The same counter variable now holds the number of child nodes.
            nodeCount = list.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (list.GetItem(i) == false)
                {
                    return false;
                }

                XlsxNode childnode = list.currentItem;
                // Non-element children such as text or comments are skipped.
                if (childnode.nodeType == XmlNodeType.Element)
                {
                    // Each of the six color kinds has its own field, matched by its "a:"-prefixed
                    // name. Any other element goes to the default node list.
                    switch (childnode.sName)
                    {
                    case "a:schemeClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.schemeClr, childnode);
                        break;
                    case "a:scrgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scrgbClr, childnode);
                        break;
                    case "a:srgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srgbClr, childnode);
                        break;
                    case "a:hslClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.hslClr, childnode);
                        break;
                    case "a:prstClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.prstClr, childnode);
                        break;
                    case "a:sysClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.sysClr, childnode);
                        break;
                    default:
                        this.AppendDefaultNodeList(childnode, null, -1);
                        break;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// top Element からデータを収集する。
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">XmlReader</param>
        /// <returns>true:normal.</returns>
        internal override bool GetElementData(XmlReader reader)
        {
            // Same dispatch as the node version, driven by the reader's current position.
            this.SetOriginalNodeName(reader);
            // アトリビュート解析
            if (reader.HasAttributes == true)
            {
                int nodeCount = reader.AttributeCount;
                for (int i = 0; i < nodeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    switch (reader.Name)
                    {
                    case "idx":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.idx, reader);
                        break;
                    default:
                        this.LearnAttribute(reader.Name, reader.Value);
                        break;
                    }
                }

                // MoveToElement returns the reader from the last attribute to the element, so
                // IsEmptyElement below tests the element itself.
                reader.MoveToElement();
            }

            // isEmpty問い合わせ
            if (reader.IsEmptyElement == true)
            {
                // A self-closing lnRef has no content and no end tag, so reading further would
                // leave this element.
                return true;
            }

            // 子要素解析
            while (reader.Read())
            {
                // The first EndElement ends the loop, which requires each child handler to leave
                // the reader on its child's last node.
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Only element nodes reach this switch; text and whitespace are passed over by
                    // the enclosing test.
                    switch (reader.Name)
                    {
                    case "a:schemeClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.schemeClr, reader);
                        break;
                    case "a:scrgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scrgbClr, reader);
                        break;
                    case "a:srgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srgbClr, reader);
                        break;
                    case "a:hslClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.hslClr, reader);
                        break;
                    case "a:prstClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.prstClr, reader);
                        break;
                    case "a:sysClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.sysClr, reader);
                        break;
                    default:
                        this.AppendDefaultNodeListXml(reader, null, -1);
                        break;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Scアルファエントリを使用してRGBエントリを使用してRGBカラーモデルで定義された色 を作る
        /// </summary>
        /// <param name="tagName">タグ名(無視される場合もあり)</param>
        /// <returns>追加された要素</returns>
        internal CT_scrgbClr CreateScrgbClr(string tagName)
        {
            // A fresh scRGB color gets three new attribute objects before it is attached with
            // SetParent and added to the default node list. The scrgbClr field itself is not set;
            // the caller receives the object through the return value.
            CT_scrgbClr scrgbClr = new CT_scrgbClr();
            scrgbClr.r = new XlsxBaseAttr();
            scrgbClr.g = new XlsxBaseAttr();
            scrgbClr.b = new XlsxBaseAttr();
            scrgbClr.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, scrgbClr, -1);

            // All three channels start at "0", so the new element describes black until r, g or b
            // is changed.
            scrgbClr.r.value = "0";
            scrgbClr.g.value = "0";
            scrgbClr.b.value = "0";
            // Each attribute object is handed to LearnAttribute with a null value argument, in r,
            // g, b order.
            scrgbClr.LearnAttribute("r", null, scrgbClr.r);
            scrgbClr.LearnAttribute("g", null, scrgbClr.g);
            scrgbClr.LearnAttribute("b", null, scrgbClr.b);

            // SetModify runs once, after the child and all three attributes are registered.
            this.SetModify();

            return scrgbClr;
        }

        /// <summary>
        /// パレットキー参照色定義(例："lt1")を作る。
        /// </summary>
        /// <param name="tagName">タグ名(無視される場合もあり)</param>
        /// <param name="drawValue">値設定
        /// /// <para>null:ダミー値を作る, not null:値を作る</para>
        /// </param>
        /// <returns>パレットキー参照色定義</returns>
        internal CT_schemeClr CreateSchemeClr(string tagName, XlsxDrawValue drawValue)
        {
            // With no draw value, or a key of zero or less, the dummy "0" stays, as in the
            // solidFill version.
            CT_schemeClr schemeClr = new CT_schemeClr();
            // The val attribute object exists before SetParent, and the child is in the default
            // node list before val gets its value.
            schemeClr.val = new XlsxBaseAttr();
            schemeClr.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, schemeClr, -1);

            // 属性
            schemeClr.val.value = "0";
            // The && test stops before drawValue.solidFill is read when drawValue is null.
            // Example: a schemeClr_val of 3 replaces "0" with ST_SchemeColorVal.GetName(3), while
            // 0 or -1 leaves "0".
            if (drawValue != null && drawValue.solidFill.schemeClr_val > 0)
            {
                schemeClr.val.value = ST_SchemeColorVal.GetName(drawValue.solidFill.schemeClr_val);
            }

            // val is registered only after its final value has been chosen.
            schemeClr.LearnAttribute("val", null, schemeClr.val);

            // The change flag is set after the node and its attribute are both in place.
            this.SetModify();

            return schemeClr;
        }
    }
}
