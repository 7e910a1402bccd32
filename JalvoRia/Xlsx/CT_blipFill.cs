/*
 * Holds the parsed contents of a DrawingML picture-fill element and builds new children for it.
 * Either constructor links the parent and then parses, from an XmlNode wrapper or from an
 * XmlReader positioned on the element. Both parsers copy dpi and rotWithShape into fields and hand
 * any other attribute to LearnAttribute. They put the blip, stretch, srcRect and tile children
 * into typed fields and send other element children to the default node list. CreateBlip and
 * CreateStretch attach a fresh child to that default list, fill in its values and mark this object
 * changed with SetModify.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - Main
/// 画像・図形背景
/// <para>構文：CT_BlipFillProperties</para>
/// <para>親　：[CT_BackgroundFillStyleList], [CT_BlipEffect], [CT_PresetLineProperties], [CT_PresetOutlineFillList], [CT_ShapeProperties], [CT_OutlineFillList]</para>
/// <para>子　：[CT_Blip]</para>
/// </summary>
internal class CT_blipFill : XlsxBase
    {
        /// <summary>レンダリング解像度(E.g. 96)</summary>
        internal XlsxBaseAttr dpi;

        /// <summary>画像や図形の移動に付随して背景付きの図形が移動するか移動しないかを指定する。</summary>
        internal XlsxBaseAttr rotWithShape;

        /// <summary>フィットさせたい Shape スタイルデータ</summary>
        internal CT_blip blip;

        /// <summary>引き伸ばし塗りつぶし</summary>
        internal CT_stretch stretch;

        /// <summary>ビットマップイメージの切断量を指定する。</summary>
        internal CT_COMMON_has_rect_only srcRect;

        /// <summary>背景副操作の方式を指定する</summary>
        internal CT_tile tile;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_blipFill()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_blipFill(XlsxNode node, XlsxBase p)
        {
            // The parent is linked before parsing, so it is already in place while GetElementData
            // runs. The boolean result is discarded, so a failed item lookup leaves a partly
            // filled object and the caller gets no signal.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_blipFill(System.Xml.XmlReader reader, XlsxBase p)
        {
            // Same order as the node constructor. The reader must sit on this element's start tag,
            // because GetElementData reads the attributes and children from the current position.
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
            // Fields are cleared only on the first call. base.Dispose is reached on every call,
            // whether or not this instance was already disposed.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // マネージド オブジェクトのここで削除...
                    this.blip = null;
                    this.srcRect = null;
                    this.stretch = null;
                    this.tile = null;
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
            // Attributes are processed before children. A false from GetItem at either stage
            // returns false at once, and any fields set before that point stay set. The later cast
            // of node.node to XmlElement throws InvalidCastException if the wrapped node is not an
            // element.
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
                // Only dpi and rotWithShape have fields. Any other attribute name, including a
                // namespace declaration, is passed by raw name and value to LearnAttribute.
                switch (attr.sName)
                {
                case "dpi":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.dpi, attr);
                    break;
                case "rotWithShape":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rotWithShape, attr);
                    break;
                default:
                    this.LearnAttribute(attr.sName, attr.sValue);
                    break;
                }
            }

            // 子要素マップ
            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            // The attribute count variable is reused for the number of child nodes.
            nodeCount = list.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (list.GetItem(i) == false)
                {
                    return false;
                }

                XlsxNode childnode = list.currentItem;
                // Text, whitespace and comment nodes are skipped. Element children are dispatched
                // by their prefixed name, so a blip written under a prefix other than "a" falls to
                // the default branch.
                if (childnode.nodeType == XmlNodeType.Element)
                {
                    switch (childnode.sName)
                    {
                    case "a:blip":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.blip, childnode);
                        break;
                    case "a:stretch":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.stretch, childnode);
                        break;
                    case "a:srcRect":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srcRect, childnode);
                        break;
                    case "a:tile":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.tile, childnode);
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
            // The reader version keeps the same order as the node version: first attributes, then
            // the empty-element check, then the children.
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
                    case "dpi":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.dpi, reader);
                        break;
                    case "rotWithShape":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rotWithShape, reader);
                        break;
                    default:
                        this.LearnAttribute(reader.Name, reader.Value);
                        break;
                    }
                }
                // MoveToElement takes the reader from the last attribute back to the element
                // itself. IsEmptyElement and the Read loop below depend on that position.
                reader.MoveToElement();
            }

            // isEmpty問い合わせ
            if (reader.IsEmptyElement == true)
            {
                // A self-closing element such as <a:blipFill/> has no content and no end tag.
                // Reading on would move into the parent's following nodes, so the method returns
                // here.
                return true;
            }

            // 子要素解析
            while (reader.Read())
            {
                // The first EndElement ends the loop. Each child handler must therefore leave the
                // reader on its child's last node, or that child's end tag would stop this parse
                // early.
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                // Text and whitespace nodes between children are skipped.
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                    case "a:blip":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.blip, reader);
                        break;
                    case "a:stretch":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.stretch, reader);
                        break;
                    case "a:srcRect":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srcRect, reader);
                        break;
                    case "a:tile":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.tile, reader);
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
        /// (GET) 画像の埋め込み情報を取得する。
        /// </summary>
        /// <param name="tagName">tag name</param>
        /// <param name="drawValue">draw value</param>
        /// <returns>img_Fill</returns>
        internal CT_blip CreateBlip(string tagName, XlsxDrawValue drawValue)
        {
            // The new blip is added to the default node list and returned, but it is not stored in
            // the blip field. Callers that need the field must assign the return value.
            CT_blip blip = new CT_blip();
            blip.m_xmlns_r = new XlsxBaseAttr();
            blip.r_embed = new XlsxBaseAttr();
            blip.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, blip, -1);

            // xmlns:r is declared on the blip itself with the relationships namespace, so the r:
            // prefix of the embed attribute is bound in the written XML.
            blip.m_xmlns_r.value = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
            blip.LearnAttribute("xmlns:r", null, blip.m_xmlns_r);
            // r:embed starts as "rId0". As with xmlns:r, its attribute object is handed to
            // LearnAttribute only after its value is set.
            blip.r_embed.value = "rId0";

            blip.LearnAttribute("r:embed", null, blip.r_embed);

            // SetModify is called once, after both attributes are in place.
            this.SetModify();

            return blip;
        }

        /// <summary>
        /// (GET) 引き伸ばし塗りつぶしを取得する。
        /// </summary>
        /// <param name="tagName">tag name</param>
        /// <param name="drawValue">draw value</param>
        /// <returns>img_Fill</returns>
        internal CT_stretch CreateStretch(string tagName, XlsxDrawValue drawValue)
        {
            // Like CreateBlip, the result is only registered in the default node list and
            // returned; the stretch field is left unchanged.
            CT_stretch stretch = new CT_stretch();
            stretch.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, stretch, -1);

            // The stretch is attached to this parent before its fillRect child is built. drawValue
            // is passed on to CreateFillRect, and the result goes into the new stretch's fillRect
            // field.
            stretch.fillRect = stretch.CreateFillRect("a:fillRect", drawValue);

            this.SetModify();

            return stretch;
        }
    }
}
