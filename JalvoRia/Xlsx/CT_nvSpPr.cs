/*
 * Holds the non-visual properties of a drawing shape, with two child parts, cNvPr and cNvSpPr. The
 * child parts can be parsed from a DOM node or from an XmlReader. LearnAttribute and the default
 * node list keep every attribute and every child with another name. Two Create methods build those
 * children with fixed defaults for a new shape. Each marks this node modified and hands the child
 * back for the caller to assign.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_nvSpPr:XlsxBase
    {




        /// <summary>
        /// Null until an xdr:cNvPr child is parsed or a caller assigns the result of CreateCNvPr.
        /// </summary>
        internal CT_cNvPr cNvPr;
        internal CT_cNvSpPr cNvSpPr;

        /*
         * constructor
         */
        public CT_nvSpPr()
        {

        }
        /*
         * constructor
         */
        public CT_nvSpPr(XlsxNode node, XlsxBase p)
        {
            // Links the parent with a null tag name, then fills the fields from the DOM element.
            SetParent(p, null);
            this.GetElementData(node);
        }
        /*
         * constructor
         */
        public CT_nvSpPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            this.GetElementData(reader);
        }
        /*
         * _Dispose()
         */
        protected override void Dispose(bool disposing)
        {
            // Clearing happens only on the first disposing call; the base class is disposed in
            // every case.
            if (!disposed)
            {
                if (disposing)
                {
                    cNvPr = null;
                    cNvSpPr = null;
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
                // If an attribute cannot be read, parsing stops with false and the attributes
                // learned so far remain.
                if (!im.GetItem(si)) return false;

                XlsxAttribute attr = im.currentItem;

                LearnAttribute(attr.sName, attr.sValue);
            }

            XlsxNodeList nl = new XlsxNodeList((System.Xml.XmlElement)node.node);
            length = nl.length;
            for (si = 0; si < length; si++)
            {
                if (!nl.GetItem(si)) return false;
                // Only element children are dispatched; text and other node kinds are passed over.
                if (nl.currentItem.nodeType != System.Xml.XmlNodeType.Element) continue;

                XlsxNode nd = nl.currentItem;

                // Names are compared with their xdr prefix, so the same element under another
                // prefix ends up in the default list.
                switch (nd.sName)
                {
                    case "xdr:cNvPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref this.cNvPr, nd); break;
                    case "xdr:cNvSpPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvSpPr>(ref this.cNvSpPr, nd); break;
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
            // The reader was returned to the element before this test. A self-closed element has
            // no content and no end tag, so the method returns without reading further.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The first end tag ends the loop. This relies on each child handler consuming its
                // child up to and past that child's end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "xdr:cNvPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref this.cNvPr, reader); break;
                        case "xdr:cNvSpPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvSpPr>(ref this.cNvSpPr, reader); break;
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
            // The new node is returned but not stored in the cNvPr field.
            CT_cNvPr node = new CT_cNvPr();
            node.id = new XlsxBaseAttr();
            node.name = new XlsxBaseAttr();
            node.descr = new XlsxBaseAttr();

            node.SetParent(this, tagName);            
            AppendDefaultNodeList(null, node);

            node.id.value = 0.ToString();
            // The id is "0", and the name and description are the same fixed texts for every shape
            // created here. All three attribute objects are registered through LearnAttribute so
            // that they stay with the node.
            node.name.value = "図 0";
            node.descr.value = "NoName.jpg";

            node.LearnAttribute("id", null, node.id);
            node.LearnAttribute("name", null, node.name);
            node.LearnAttribute("descr", null, node.descr);

            this.SetModify();

            return node;
        }

        /* 
         * CT_cNvSpPr作成
         */
        internal CT_cNvSpPr CreateCNvSpPr(string tagName, XlsxDrawValue drawValue)
        {
            CT_cNvSpPr node = new CT_cNvSpPr();
            node.txBox = new XlsxBaseAttr();
            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            // txBox is set to "1", which in DrawingML marks the shape as a text box. The attribute
            // object was made before SetParent and is filled only after the node is attached.
            node.txBox.value = "1";
            node.LearnAttribute("txBox", null, node.txBox);

            this.SetModify();

            return node;
        }


    }
}
