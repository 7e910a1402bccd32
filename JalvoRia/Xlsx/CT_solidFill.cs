/*
 * Holds a solid color fill whose color comes from one of six DrawingML color elements. The
 * constructors set the parent and then parse from an XmlNode wrapper or an XmlReader. No attribute
 * has a field, so every attribute goes to LearnAttribute. Color children are kept in fields by
 * name, and the srgbClr, hslClr, prstClr and sysClr fields reuse the CT_schemeClr type.
 * CreateSchemeClr and CreateSrgbClr build one color child each, register it with its val
 * attribute, and mark this object changed.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - Main
/// 文字列色コンテナ
/// <para>構文：CT_solidFill</para>
/// <para>親　：[CT_ColorMapping], [CT_BackgroundFillStyleList], [CT_PresetOutlineFillList], [CT_OutlineFillList]</para>
/// <para>子　：[ST_PositiveFixedPercentage], [CT_SRgbColor], [CT_HslColor], [CT_PresetColor], [CT_SchemeColor], [CT_ScRgbColor], [CT_SystemColor]</para>
/// </summary>
internal class CT_solidFill : XlsxBase
    {
        /// <summary>六角　色定義(alpha値は 0～255)</summary>
        internal CT_schemeClr hslClr;

        /// <summary>プリセット色定義</summary>
        internal CT_schemeClr prstClr;

        /// <summary>パレットキー参照色定義(例："lt1")</summary>
        internal CT_schemeClr schemeClr;

        /// <summary>Scアルファエントリを使用してRGBエントリを使用してRGBカラーモデルで定義された色 </summary>
        internal CT_scrgbClr scrgbClr;

        /// <summary>sRGBカラーモデルを使用して定義された色[ECMA-376 Part1 20.1.2.3.32]</summary>
        internal CT_schemeClr srgbClr;

        /// <summary>システム色定義</summary>
        internal CT_schemeClr sysClr;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_solidFill()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_solidFill(XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the bool result is discarded, so a failed lookup gives a
            // partly filled object.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_solidFill(System.Xml.XmlReader reader, XlsxBase p)
        {
            // The reader must be positioned on the solidFill start tag.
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
            // Color references are cleared only on the first call; base.Dispose is reached on
            // every call.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // マネージド オブジェクトのここで削除...
                    this.hslClr = null;
                    this.prstClr = null;
                    this.schemeClr = null;
                    this.scrgbClr = null;
                    this.srgbClr = null;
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
            // A false from GetItem for an attribute or a child returns false at once, keeping what
            // was already read.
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

                // This element has no attribute field, so each attribute is passed on by name and
                // value.
                this.LearnAttribute(attr_map.currentItem.sName, attr_map.currentItem.sValue);
            }

            // 子要素マップ
            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            // The count variable now holds the number of child nodes; the XmlElement cast above
            // throws for a non-element node.
            nodeCount = list.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (list.GetItem(i) == false)
                {
                    return false;
                }

                XlsxNode childnode = list.currentItem;
                // Text, whitespace and comment children are skipped.
                if (childnode.nodeType == XmlNodeType.Element)
                {
                    // The six color kinds are matched by their "a:"-prefixed names; anything else
                    // goes to the default node list.
                    switch (childnode.sName)
                    {
                    case "a:srgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srgbClr, childnode);
                        break;
                    case "a:hslClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.hslClr, childnode);
                        break;
                    case "a:prstClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.prstClr, childnode);
                        break;
                    case "a:schemeClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.schemeClr, childnode);
                        break;
                    case "a:scrgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scrgbClr, childnode);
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
            // The reader variant reads attributes, checks for an empty element, then walks the
            // children.
            this.SetOriginalNodeName(reader);
            // アトリビュート解析
            if (reader.HasAttributes == true)
            {
                int nodeCount = reader.AttributeCount;
                for (int i = 0; i < nodeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    // As in the node parser, every attribute goes to LearnAttribute.
                    this.LearnAttribute(reader.Name, reader.Value);
                }
                // Moving back from the last attribute to the element lets IsEmptyElement and Read
                // work from the element itself.
                reader.MoveToElement();
            }

            // isEmpty問い合わせ
            if (reader.IsEmptyElement == true)
            {
                // A self-closing solidFill has no content and no end tag, so the method returns
                // before reading past it.
                return true;
            }

            // 子要素解析
            while (reader.Read())
            {
                // The first EndElement ends the loop, so each color handler must leave the reader
                // on its child's last node.
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Same name dispatch as the node parser; only element nodes reach this switch.
                    switch (reader.Name)
                    {
                    case "a:srgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.srgbClr, reader);
                        break;
                    case "a:hslClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.hslClr, reader);
                        break;
                    case "a:prstClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.prstClr, reader);
                        break;
                    case "a:schemeClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.schemeClr, reader);
                        break;
                    case "a:scrgbClr":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scrgbClr, reader);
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
        /// パレットキー参照色定義(例："lt1")を作る。
        /// </summary>
        /// <param name="tagName">タグ名(無視される場合もあり)</param>
        /// <param name="drawValue">値設定
        /// /// <para>null:ダミー値を作る, not null:値を作る</para>
        /// </param>
        /// <returns>パレットキー参照色定義</returns>
        internal CT_schemeClr CreateSchemeClr(string tagName, XlsxDrawValue drawValue)
        {
            // The new color is attached with SetParent and added to the default node list; the
            // schemeClr field is not set by this method.
            CT_schemeClr schemeClr = new CT_schemeClr();
            schemeClr.val = new XlsxBaseAttr();
            schemeClr.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, schemeClr, -1);

            // 属性
            schemeClr.val.value = "lt1";
            // Unlike the lnRef version, val starts at "lt1" here. A null drawValue keeps "lt1".
            if (drawValue != null)
            {
                // Only a positive key replaces the default. Example: 5 gives
                // ST_SchemeColorVal.GetName(5), while 0 keeps "lt1".
                if (drawValue.solidFill.schemeClr_val > 0)
                {
                    schemeClr.val.value = ST_SchemeColorVal.GetName(drawValue.solidFill.schemeClr_val);
                }
            }

            // val is registered with LearnAttribute only after its final value is set.
            schemeClr.LearnAttribute("val", null, schemeClr.val);

            this.SetModify();

            return schemeClr;
        }

        /// <summary>
        /// 関数 : sRGBカラーモデルを使用して定義された色[ECMA-376 Part1 20.1.2.3.32]
        /// </summary>
        /// <param name="tagName">tag name</param>
        /// <param name="s">設定値</param>
        /// <returns>sRGBカラーモデルを使用して定義された色[ECMA-376 Part1 20.1.2.3.32]</returns>
        internal CT_schemeClr CreateSrgbClr(string tagName, string s)
        {
            // The srgbClr child is built with the CT_schemeClr type, the same type the srgbClr
            // field uses. The field itself is not assigned here.
            CT_schemeClr srgbClr = new CT_schemeClr();
            srgbClr.val = new XlsxBaseAttr();
            srgbClr.SetParent(this, tagName);

            // ノード追加
            this.AppendDefaultNodeList(null, srgbClr, -1);

            // 属性
            srgbClr.val.value = s;

            // s is stored as given, with no format check, and then val is registered.
            srgbClr.LearnAttribute("val", null, srgbClr.val);

            // SetModify runs after the child and its val attribute are both in place.
            this.SetModify();

            return srgbClr;
        }
    }
}
