/*
 * Reads a worksheet's dimension element, keeping its ref attribute and turning it into numeric
 * bounds through XlsxShared.A1toXYW. Both constructors set the parent first and then parse, one
 * from a DOM node and one from a streaming XmlReader. Unknown attributes and child elements are
 * kept through LearnAttribute and the default node lists. On the DOM path SetRef runs after all
 * attributes are read, so rsx, rsy, rex and rey then hold the parsed ref or -1.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_dimension : XlsxBase
    {
        /// <summary>
        /// Raw ref attribute text as read; it stays null when the element has no ref attribute.
        /// </summary>
        internal XlsxBaseAttr reference;        //=replColor, ST_Ref
        /// <summary>
        /// These four coordinates are filled by A1toXYW from the ref value, and -1 means not
        /// parsed. After a failed parse rsx alone is set back to -1, so a caller can test rsx.
        /// </summary>
        internal int rsx = -1;
        internal int rsy = -1;
        internal int rex = -1;
        internal int rey = -1;

        public CT_dimension()
        {
        }

        public CT_dimension(XlsxNode node , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(node);
        }

        public CT_dimension(XmlReader reader , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            #region dom_get
            SetOriginalNodeName(node);

            //属性を処理
            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);

            int length = attrMap.length;
            for (int i = 0; i < length; i++)
            {
                // A failed attribute fetch stops parsing and returns false, leaving the attributes
                // read so far in place.
                if (!attrMap.GetItem(i))
                {
                    return false;
                }

                XlsxAttribute currentAttr = attrMap.currentItem;

                switch (currentAttr.sName)
                {
                    case "ref":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, currentAttr);
                        break;

                    default:
                        LearnAttribute(currentAttr.sName, currentAttr.sValue, null, false, -1);
                        break;
                }
            }

            //子孫以下の解析
            XlsxNodeList childNodeList = new XlsxNodeList(node.node);

            length = childNodeList.length;
            for (int i = 0; i < length; i++)
            {
                if (!childNodeList.GetItem(i, false))
                {
                    return false;
                }

                // Only element children are kept, and text and comment nodes between them are
                // skipped.
                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeList(childNodeList.currentItem, null, -1, false);
                }
            }

            SetRef();

            return true;
            #endregion
        }

        internal override bool GetElementData(XmlReader reader)
        {
            #region xml_get
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int attrLength = reader.AttributeCount;

                for (int i = 0; i < attrLength; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case "ref":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Moves the reader back from the last attribute to the element node, so
                // IsEmptyElement and Read below work on the element itself.
                reader.MoveToElement();
            }

            if (reader.IsEmptyElement)
            {
                return true;
            }

            // Reads until the first end tag. That tag is the dimension's own only if each child
            // handler consumes its own subtree.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeListXml(reader, null, -1, false);
                }
            }

            #endregion
            return true;
        }

        internal void SetRef()
        {
            // These receive two further outputs of A1toXYW that this method does not keep.
            int cxs = 0;
            int cys = 0;
            //
            this.rsx = -1;
            this.rsy = -1;
            this.rex = -1;
            this.rey = -1;

            if( !XlsxShared.A1toXYW( this.reference.value, ref this.rsx, ref this.rsy, ref this.rex, ref this.rey, ref cxs,ref cys ) )
            {
                this.rsx = -1;
            }
        }
    }
}
