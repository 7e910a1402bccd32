/*
 * Holds the text attached to a drawing shape: body properties, a list style, and any number of a:p
 * paragraphs. The paragraphs have no field and are collected as an array of children. Parsing
 * reads either a DOM node or an XmlReader, and unknown parts are kept through LearnAttribute and
 * the default node list. The Create methods build the body properties, list style and a paragraph
 * from an XlsxDrawValue. ChangeString replaces the shape's text by trimming the body to one
 * paragraph holding one run.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /* 
     * http://schemas.openxmlformats.org/drawingml/2006/main . a_CT_TextBody
     * 
     * テキストボディーで図形に付加されるテキストを表現する。
     */
    class CT_txBody : XlsxBase
    {
        /// <summary>
        /// Null until an a:bodyPr child is parsed or a caller stores the result of CreateBodyPr.
        /// </summary>
        internal CT_bodyPr bodyPr;
        internal CT_lstStyle lstStyle;

        /*
         * constructor
         */
        public CT_txBody()
        {

        }
        /*
         * constructor
         */
        public CT_txBody(XlsxNode node, XlsxBase p)
        {
            // Links the parent with a null tag name, then reads the DOM element.
            SetParent(p, null);
            this.GetElementData(node);
        }
        /*
         * constructor
         */
        public CT_txBody(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            this.GetElementData(reader);
        }
        /*
         * _Dispose()
         */
        protected override void Dispose(bool disposing)
        {
            // Only the first disposing call clears the fields; the base Dispose is called every
            // time.
            if (!disposed)
            {
                if (disposing)
                {
                    bodyPr = null;
                    lstStyle = null;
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
                // Parsing stops with false on the first attribute that cannot be read; earlier
                // attributes stay learned.
                if (!im.GetItem(si)) return false;

                XlsxAttribute attr = im.currentItem;

                LearnAttribute(attr.sName, attr.sValue);
            }

            XlsxNodeList nl = new XlsxNodeList((System.Xml.XmlElement)node.node);
            length = nl.length;
            for (si = 0; si < length; si++)
            {
                if (!nl.GetItem(si)) return false;
                if (nl.currentItem.nodeType != System.Xml.XmlNodeType.Element) continue;

                XlsxNode nd = nl.currentItem;

                switch (nd.sName)
                {
                    case "a:bodyPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_bodyPr>(ref this.bodyPr, nd); break;
                    // Paragraphs may repeat, so each is added to a child array instead of a single
                    // field.
                    case "a:p": this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_p>(nd); break;
                    case "a:lstStyle": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_lstStyle>(ref this.lstStyle, nd); break;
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
            // The reader is back on the element at this point. A self-closed element has nothing
            // to read, and reading on would run into the parent's content.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // Ends at the first end tag, which relies on each child handler having consumed
                // its own child's end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "a:bodyPr": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_bodyPr>(ref this.bodyPr, reader); break;
                        case "a:p": this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_p>(reader); break;
                        case "a:lstStyle": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_lstStyle>(ref this.lstStyle, reader); break;
                        default: AppendDefaultNodeListXml(reader); break;
                    }
                }
            }
            return true;
        }

        /* 
         * p作成
         */
        internal CT_p CreateP( string tagName , XlsxDrawValue drawValue )
        {
            CT_p node = new CT_p();
            node.SetParent( this , tagName );
            // The paragraph is attached with AddChild rather than the default list the other
            // Create methods use. pPr is added only when align is non-empty, while the run and
            // end-paragraph properties are always added.
            this.AddChild( node, -1 , null);
            // <a:pPr><a:defRPr/></a:pPr>
            if ( !string.IsNullOrEmpty( drawValue.txBody.writeStringData.align ) ) node.pPr = node.CreatePPr( drawValue.txBody.writeStringData.align );
            // <a:r><a:rPr lang="ja-JP" altLang="en-US"/><a:t>図形ソフト</a:t></a:r>
            node.CreateR( "a:r" , drawValue );
            // <a:endParaRPr lang="ja-JP" altLang="en-US" ></a:endParaRPr>
            node.CreateEndParaRPr( "a:endParaRPr" , drawValue );
            // Marked modified after the paragraph's run and end properties exist.
            this.SetModify();
            return node;
        }

        /* 
         * lstStyle作成
         */
        internal CT_lstStyle CreateLstStyle( string tagName , XlsxDrawValue drawValue )
        {
            CT_lstStyle node = new CT_lstStyle();

            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);
            this.SetModify();
            return node;
        }

        /* 
         * bodyPr作成
         */
        internal CT_bodyPr CreateBodyPr( string tagName , XlsxDrawValue drawValue )
        {
            CT_bodyPr node = new CT_bodyPr();

            // XlsxBaseAttr
            node.wrap = new XlsxBaseAttr();

            // XlsxBaseAttr
            node.rtlCol = new XlsxBaseAttr();

            // XlsxBaseAttr
            node.anchor = new XlsxBaseAttr();
            node.SetParent(this, tagName);            
            AppendDefaultNodeList(null, node);
            // XlsxBaseAttr
            if ( drawValue.txBody.vert > 0 )
            {
                node.vert = new XlsxBaseAttr();
                node.vert.value = ST_TextVerticalType.GetName( drawValue.txBody.vert );
                node.LearnAttribute( "vert" , null , node.vert );
            }
            // wrap and rtlCol are fixed at "square" and "0". vert is added only when
            // drawValue.txBody.vert is above zero.
            node.wrap.value = "square";
            node.rtlCol.value = "0";
            // An anchor at or below zero gives "t"; a positive value is named by
            // ST_TextAnchoringType.GetName.
            node.anchor.value = (drawValue.txBody.anchor <= 0 ? "t" : ST_TextAnchoringType.GetName( drawValue.txBody.anchor ));

            // The three fixed attributes are learned after vert, which is learned only when it was
            // created.
            node.LearnAttribute("wrap", null, node.wrap);
            node.LearnAttribute("rtlCol", null, node.rtlCol);
            node.LearnAttribute("anchor", null, node.anchor);
            this.SetModify();
            return node;
        }

        /// <summary>
        /// Replaces the shape's text. KeepOnlyOneChild reduces the body to one a:p and the
        /// paragraph to one a:r, then the text of that run is set. The result is cast to CT_p and
        /// CT_r, so the children found must be of those types.
        /// </summary>
        internal bool ChangeString(string newString)
        {
            // 図形のテキストボディはp要素の下にr要素が1つ入っているだけ
            // t 要素は r要素の下にあるので1つだけ変更する。
            CT_p p = (CT_p)KeepOnlyOneChild("a:p");

            // Returns false only when there is no paragraph; nothing is changed then.
            if (p == null)
                return false;

            CT_r r = (CT_r)p.KeepOnlyOneChild("a:r");

            // If the run or its text is missing, nothing is written, yet the method still returns
            // true.
            if (r != null && r.t != null)
                r.t.nodeValue = newString;

            return true;
        }
    }

}
