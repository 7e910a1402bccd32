/*
 * Holds the paragraph properties of a text body as attributes only: alignment, tab size,
 * line-break switches, indent, level, margins and right-to-left. Both parsers, one over an XmlNode
 * wrapper and one over an XmlReader, copy these eleven attributes into fields by name and pass any
 * other attribute to LearnAttribute. No child element gets a typed field. Every element child,
 * such as a bullet or spacing setting, is handed whole to the default node list.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - Part1 - Text
/// テキストブロックのパラグラフプロパティ
/// <para>構文：CT_TextParagraphProperties</para>
/// <para>親　：[p]</para>
/// <para>子　：[buNone], [buAutoNum], [buClr], [buSzPct], [buSzPts], [buFont], [buChar], [buBlip], [extLst], [lnSpc], [spcBef], [spcAft], [tabLst]</para>
/// </summary>
internal class CT_pPr : XlsxBase
    {
        /// <summary>パラグラフの水平アラインメント</summary>
        internal XlsxBaseAttr algn;

        /// <summary>デフォルトのタブストップ幅</summary>
        internal XlsxBaseAttr defTabSz;

        /// <summary>東アジアスクリプトのライン区分け設定</summary>
        internal XlsxBaseAttr eaLnBrk;

        /// <summary>段落テキストのベースラインの垂直配置</summary>
        internal XlsxBaseAttr fontAlgn;

        /// <summary>テキスト折り返しの話間隔による句読点のプレゼンテーション設定</summary>
        internal XlsxBaseAttr hangingPunct;

        /// <summary>最初の１行のインデント金額</summary>
        internal XlsxBaseAttr indent;

        /// <summary>ラテンスクリプトのライン区分けの設定</summary>
        internal XlsxBaseAttr latinLnBrk;

        /// <summary>パラグラフのテキストレベル</summary>
        internal XlsxBaseAttr lvl;

        /// <summary>パラグラフの左余白を設定</summary>
        internal XlsxBaseAttr marL;

        /// <summary>パラグラフの右余白を設定</summary>
        internal XlsxBaseAttr marR;

        /// <summary>右から左法段落の設定</summary>
        internal XlsxBaseAttr rtl;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_pPr()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_pPr(XlsxNode node, XlsxBase p)
        {
            // The parent is set before GetElementData runs. The parse result is not checked, so an
            // early false leaves only the attributes read up to that point.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_pPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            // The reader must be on the pPr start tag; the call moves it through the element's
            // content.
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
            // Attributes are handled before children. A false from GetItem at either step stops
            // the parse and returns false, keeping what was already read.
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
                // Eleven attribute names map to fields. Any other name, including a namespace
                // declaration, goes to LearnAttribute with its raw value.
                switch (attr.sName)
                {
                case "algn":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.algn, attr);
                    break;
                case "defTabSz":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.defTabSz, attr);
                    break;
                case "eaLnBrk":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.eaLnBrk, attr);
                    break;
                case "fontAlgn":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fontAlgn, attr);
                    break;
                case "hangingPunct":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.hangingPunct, attr);
                    break;
                case "indent":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.indent, attr);
                    break;
                case "latinLnBrk":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.latinLnBrk, attr);
                    break;
                case "lvl":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.lvl, attr);
                    break;
                case "marL":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.marL, attr);
                    break;
                case "marR":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.marR, attr);
                    break;
                case "rtl":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rtl, attr);
                    break;
                default:
                    this.LearnAttribute(attr.sName, attr.sValue);
                    break;
                }
            }

            // 子要素マップ
            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            // The count variable is reused for the child nodes of the element; the cast to
            // XmlElement just above throws if the wrapped node is not an element.
            nodeCount = list.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (list.GetItem(i) == false)
                {
                    return false;
                }

                XlsxNode childnode = list.currentItem;
                // Only element nodes are kept; text and comments between children are skipped.
                if (childnode.nodeType == XmlNodeType.Element)
                {
                    // Every element child, whatever its name, goes to the default node list,
                    // because this class has no field for any child.
                    this.AppendDefaultNodeList(childnode, null, -1);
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
            // The reader variant follows the same steps: attributes, then the empty check, then
            // the children.
            this.SetOriginalNodeName(reader);
            // アトリビュート解析
            if (reader.HasAttributes == true)
            {
                int nodeCount = reader.AttributeCount;
                for (int i = 0; i < nodeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    // Same eleven names as the node parser; each other attribute is passed to
                    // LearnAttribute.
                    switch (reader.Name)
                    {
                    case "algn":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.algn, reader);
                        break;
                    case "defTabSz":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.defTabSz, reader);
                        break;
                    case "eaLnBrk":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.eaLnBrk, reader);
                        break;
                    case "fontAlgn":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fontAlgn, reader);
                        break;
                    case "hangingPunct":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.hangingPunct, reader);
                        break;
                    case "indent":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.indent, reader);
                        break;
                    case "latinLnBrk":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.latinLnBrk, reader);
                        break;
                    case "lvl":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.lvl, reader);
                        break;
                    case "marL":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.marL, reader);
                        break;
                    case "marR":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.marR, reader);
                        break;
                    case "rtl":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rtl, reader);
                        break;
                    default:
                        this.LearnAttribute(reader.Name, reader.Value);
                        break;
                    }
                }

                // MoveToElement brings the reader back from the last attribute to the element, so
                // the empty test and the Read loop start from the element.
                reader.MoveToElement();
            }

            // isEmpty問い合わせ
            if (reader.IsEmptyElement == true)
            {
                // A self-closing pPr, for example one that only carries attributes, has no end
                // tag, so the method returns before reading any further.
                return true;
            }

            // 子要素解析
            while (reader.Read())
            {
                // Reading stops at the first end tag, so each child passed to
                // AppendDefaultNodeListXml must be consumed through its own end tag.
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                // Each element child is handed to AppendDefaultNodeListXml; non-element nodes are
                // ignored.
                if (reader.NodeType == XmlNodeType.Element)
                {
                    this.AppendDefaultNodeListXml(reader, null, -1);
                }
            }

            return true;
        }
    }
}
