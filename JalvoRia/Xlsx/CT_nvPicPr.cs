/*
 * Holds the non-visual properties of a picture in a spreadsheet drawing, with two child parts,
 * cNvPicPr and cNvPr. The child parts can be read from a DOM node or from an XmlReader. Attributes
 * and unknown children are not dropped: LearnAttribute and the default node list keep them. Each
 * Create method builds a fresh child under this node with default values, marks this node
 * modified, and returns the child for the caller to store in the matching field.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /*
   * Schema:http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing . CT_PictureNonVisual
   */
    class CT_nvPicPr:XlsxBase
    {
        /// <summary>
        /// Set while parsing an xdr:cNvPicPr child, or by a caller that stores the result of
        /// CreateCNvPicPr; it stays null otherwise.
        /// </summary>
        internal CT_cNvPicPr cNvPicPr;
        internal CT_cNvPr cNvPr;

        /*
         * constructor
         */
        public CT_nvPicPr()
        {

        }
        /*
         * constructor
         */
        public CT_nvPicPr(XlsxNode node, XlsxBase p)
        {
            // The parent link is set with a null tag name, then the DOM element is parsed into the
            // fields.
            SetParent(p, null);
            this.GetElementData(node);
        }
        /*
         * constructor
         */
        public CT_nvPicPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            this.GetElementData(reader);
        }
        /*
         * _Dispose()
         */
        protected override void Dispose(bool disposing)
        {
            // Fields are cleared only on the first disposing call, but the base Dispose runs every
            // time.
            if (!disposed)
            {
                if (disposing)
                {
                    cNvPicPr = null;
                    cNvPr = null;
                }
            }
            base.Dispose(disposing);
        }

        /* 
         * _GetElementData()
         * 
         * XMLの要素データを展開し、内部形式にする。
         * 
         */
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            var im = new XlsxAttributeNodeMap(node.node);
            int length = im.length;
            int si;
            for (si = 0; si < length; si++)
            {
                // A failed attribute read ends parsing with false, and any attributes already
                // learned stay recorded.
                if (!im.GetItem(si)) return false;

                XlsxAttribute attr = im.currentItem;

                LearnAttribute(attr.sName, attr.sValue);
            }

            XlsxNodeList nl = new XlsxNodeList((System.Xml.XmlElement)node.node);
            length = nl.length;
            for (si = 0; si < length; si++)
            {
                if (!nl.GetItem(si)) return false;
                // Text, comments and other non-element children are skipped, so only elements
                // reach the switch.
                if (nl.currentItem.nodeType != System.Xml.XmlNodeType.Element) continue;

                XlsxNode nd = nl.currentItem;

                // Matching uses the full prefixed name, so a child with another prefix goes to the
                // default list instead of a field.
                switch (nd.sName)
                {
                    case "xdr:cNvPicPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPicPr>(ref this.cNvPicPr, nd); break;
                    case "xdr:cNvPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref this.cNvPr, nd); break;
                    default: AppendDefaultNodeList(nd); break;
                }
            }
            return true;
        }

        /*
         * _GetElementData()
         * 
         * XMLリーダーを利用してXMLの要素データを展開し、内部形式にする。
         * 
         */
        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            
            if (reader.HasAttributes)
            {
                int nlength = reader.AttributeCount;
                for (int si = 0; si < nlength; si++)
                {
                    reader.MoveToAttribute(si);
                    LearnAttribute(reader.Name, reader.Value);
                }
                //要素に復帰する
                reader.MoveToElement();
            }
            // This check runs after the reader was moved back from its attributes to the element.
            // A self-closed element has no end tag, so reading on would consume the parent's
            // content.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The loop stops at the first end tag. That tag is this element's own only if each
                // child handler leaves the reader past its child's end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "xdr:cNvPicPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPicPr>(ref this.cNvPicPr, reader); break;
                        case "xdr:cNvPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref this.cNvPr, reader); break;
                        default: AppendDefaultNodeListXml(reader); break;
                    }
                }
            }
            return true;
        }

        /* 
         * _CreateCNvPr()
         * 
         * CT_cNvPr作成
         * 
         */
        internal CT_cNvPr CreateCNvPr(string tagName, XlsxDrawValue drawValue)
        {
            // The result is not stored in the cNvPr field; the caller does that.
            CT_cNvPr node = new CT_cNvPr();
            node.id = new XlsxBaseAttr();
            node.name = new XlsxBaseAttr();
            node.descr = new XlsxBaseAttr();

            node.SetParent(this, tagName);            
            AppendDefaultNodeList(null, node);

            // A new entry gets id "0" and an empty name and description. Each attribute object is
            // passed to LearnAttribute so that it is kept with the node.
            node.id.value = 0.ToString();
            node.name.value = "";
            node.descr.value = "";

            node.LearnAttribute("id", null, node.id);
            node.LearnAttribute("name", null, node.name);
            node.LearnAttribute("descr", null, node.descr);
            this.SetModify();
            return node;
        }

        /* 
         * _CreateCNvPicPr作成
         * 
         * CT_cNvPicPr作成
         * 
         */
        internal CT_cNvPicPr CreateCNvPicPr(string tagName, XlsxDrawValue drawValue)
        {
            CT_cNvPicPr node = new CT_cNvPicPr();

            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            // The picture-lock child is stored on the new node directly, while the node itself is
            // only returned.
            node.picLocks = node.CreatePicLocks("a:picLocks", drawValue);

            this.SetModify();
            return node;

        }

    }

}
