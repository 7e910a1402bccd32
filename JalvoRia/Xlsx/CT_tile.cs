/*
 * Reads the tiling settings of a picture fill from the element's attributes: alignment, flip, the
 * two scale factors and the two offsets. Each constructor sets the parent and then parses from an
 * XmlNode wrapper or an XmlReader. Both parsers keep the six named attributes in fields and send
 * any other attribute to LearnAttribute. Neither parser visits child nodes.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
/// <summary>
/// DrawingML - Main
/// Tiling Fill Properties
/// <para>Structure : CT_TileInfoProperties</para>
/// <para>Parent    : [CT_BlipFillProperties]</para>
/// </summary>
internal class CT_tile : XlsxBase
    {
        /// <summary>画像の背景副操作を受ける方向を決定する矩形配置を指定する。</summary>
        internal XlsxBaseAttr algn;

        /// <summary>画像ファイルの背景を水平方向、垂直方向に反射させる方向を指定する。</summary>
        internal XlsxBaseAttr flip;

        /// <summary>横方向拡大・縮小割合を指定する。</summary>
        internal XlsxBaseAttr sx;

        /// <summary>縦方向拡大・縮小割合を指定する。</summary>
        internal XlsxBaseAttr sy;

        /// <summary>水平変位量を指定する。</summary>
        internal XlsxBaseAttr tx;

        /// <summary>垂直変位量を指定する。</summary>
        internal XlsxBaseAttr ty;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public CT_tile()
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="node">ノード</param>
        /// <param name="p">親タグ</param>
        public CT_tile(XlsxNode node, XlsxBase p)
        {
            // The parent is set before parsing; the bool result is ignored, so a failed attribute
            // lookup leaves a partly filled object.
            this.SetParent(p);
            this.GetElementData(node);
        }

        /// <summary>
        /// コンストラクタ
        /// XmlReader 版
        /// </summary>
        /// <param name="reader">Xmlリーダー</param>
        /// <param name="p">親タグ</param>
        public CT_tile(System.Xml.XmlReader reader, XlsxBase p)
        {
            // The reader must be on the tile start tag; only its attributes are read.
            this.SetParent(p);
            this.GetElementData(reader);
        }

        /// <summary>
        /// top Element からデータを収集する。
        /// </summary>
        /// <param name="node">top element</param>
        /// <returns>true:normal.</returns>
        internal override bool GetElementData(XlsxNode node)
        {
            // A false from GetItem returns false at once; attributes read before it stay in their
            // fields.
            this.SetOriginalNodeName(node);
            // マップ
            XlsxAttributeNodeMap attr_map = new XlsxAttributeNodeMap(node.node);
            int nodeCount = attr_map.length;
            for (int i = 0; i < nodeCount; i++)
            {
                if (attr_map.GetItem(i) == false)
                {
                    return false;
                }

                XlsxAttribute attr = attr_map.currentItem;
                // The six names map to fields; any other attribute, such as a namespace
                // declaration, goes to LearnAttribute.
                switch (attr.sName)
                {
                case "algn":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.algn, attr);
                    break;
                case "flip":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.flip, attr);
                    break;
                case "sx":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.sx, attr);
                    break;
                case "sy":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.sy, attr);
                    break;
                case "tx":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tx, attr);
                    break;
                case "ty":
                    this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.ty, attr);
                    break;
                default:
                    this.LearnAttribute(attr.sName, attr.sValue);
                    break;
                }
            }

            // Only attributes are examined. Child nodes of the element are not read into any field
            // or list.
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
            // Unlike the other readers, this one has no empty-element check and no child loop.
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
                    case "algn":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.algn, reader);
                        break;
                    case "flip":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.flip, reader);
                        break;
                    case "sx":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.sx, reader);
                        break;
                    case "sy":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.sy, reader);
                        break;
                    case "tx":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tx, reader);
                        break;
                    case "ty":
                        this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.ty, reader);
                        break;
                    default:
                        this.LearnAttribute(reader.Name, reader.Value);
                        break;
                    }
                }

                // MoveToElement returns the reader from the last attribute to the tile element
                // itself.
                reader.MoveToElement();
            }

            // The method returns with the reader still on the tile start tag; none of its content
            // has been read.
            return true;
        }
    }
}
