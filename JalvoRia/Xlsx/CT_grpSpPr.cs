/*
 * Holds the group-shape properties element of a drawing: the bwMode attribute and the solid,
 * no-fill and picture-fill children. Each constructor sets the parent and then parses, either from
 * an XmlNode wrapper or from an XmlReader. Both parsers dispatch by name in the same way: matched
 * items go into fields, and the rest go to LearnAttribute or the default node list. Dispose drops
 * the child references before calling the base class.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - SpreadSheet Drawing
/// グループ化された図形の位置とサイズのプロパティ
/// 構文 : CT_GroupShapeProperties
/// </summary>
internal class CT_grpSpPr : XlsxBase
    {
        /// <summary>描画の作成に使用される白黒モードを指定する。</summary>
        internal XlsxBaseAttr bwMode;

        /// <summary>塗りつぶしなし</summary>
        internal XlsxBase noFill;

        /// <summary>グラデーション塗りつぶし</summary>
        internal CT_gradFill gradFill;

        /// <summary>色デザイン</summary>
        internal CT_solidFill solidFill;

        /// <summary>図形を回転して反転する場合、２次元変形を表す。</summary>
        internal CT_xfrm xfrm;

        /// <summary>画像と図形背景</summary>
        internal CT_blipFill blipFill;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_grpSpPr()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_grpSpPr(XlsxNode node, XlsxBase p)
        {
            // The parent is set before parsing. The boolean result of GetElementData is ignored,
            // so a parse that stops early leaves the fields it had already filled and the caller
            // gets no signal.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_grpSpPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            // The reader must be positioned on the grpSpPr start tag when this runs.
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
            // References are dropped only on the first call. base.Dispose still runs on every
            // call.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // マネージド オブジェクトのここで削除...
                    this.noFill = null;
                    this.gradFill = null;
                    this.solidFill = null;
                    this.xfrm = null;
                    this.blipFill = null;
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
            // A false from GetItem for any attribute or child returns false immediately. Items
            // handled before it stay in their fields.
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
                // bwMode is the only attribute with a field. Every other attribute goes to
                // LearnAttribute with its raw name and value.
                switch (attr.sName)
                {
                case "bwMode":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bwMode, attr);
                    break;
                default:
                    this.LearnAttribute(attr.sName, attr.sValue);
                    break;
                }
            }

            // 子要素マップ
            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            // The attribute count variable is reused for the number of child nodes of the element.
            nodeCount = list.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (list.GetItem(i) == false)
                {
                    return false;
                }

                XlsxNode childnode = list.currentItem;
                // Only element nodes are dispatched; text, whitespace and comments are passed
                // over.
                if (childnode.nodeType == XmlNodeType.Element)
                {
                    // Fill children are matched with the a prefix. Children under other
                    // prefixes, and xfrm and gradFill, go to the default list.
                    switch (childnode.sName)
                    {
                    case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.solidFill, childnode);
                        break;
                    case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.noFill, childnode);
                        break;
                    case "a:blipFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.blipFill, childnode);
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
            // The reader version reads attributes first, then handles the empty-element case, then
            // walks the children.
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
                    case "bwMode":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bwMode, reader);
                        break;
                    default:
                        this.LearnAttribute(reader.Name, reader.Value);
                        break;
                    }
                }

                // MoveToElement takes the reader back from the last attribute to the element,
                // which the IsEmptyElement test and the Read loop need.
                reader.MoveToElement();
            }

            // isEmpty問い合わせ
            if (reader.IsEmptyElement == true)
            {
                // A self-closing grpSpPr has no children and no end tag. Returning here keeps the
                // reader from moving into the parent's next nodes.
                return true;
            }

            // 子要素解析
            while (reader.Read())
            {
                // The loop stops at the first end tag it sees, so each child handler has to
                // consume its whole child, end tag included.
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // The same three fill children are kept as in the node parser; everything else
                    // is passed to AppendDefaultNodeListXml.
                    switch (reader.Name)
                    {
                    case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.solidFill, reader);
                        break;
                    case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.noFill, reader);
                        break;
                    case "a:blipFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.blipFill, reader);
                        break;
                    default:
                        this.AppendDefaultNodeListXml(reader, null, -1);
                        break;
                    }
                }
            }

            return true;
        }
    }
}
