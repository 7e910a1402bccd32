/*
 * Reads one filter value element and XML-escapes its val attribute in place straight after the
 * attributes are read, replacing &, ' and " with &amp;, &apos; and &quot;. The escaping takes two
 * passes. The first counts how many extra characters the entities need, and the second copies into
 * an array of exactly that size. A value containing none of the three characters keeps its
 * original string. Both overloads run this escaping before reading any child element, and in the
 * reader overload it also runs for a self-closing element. No child element is bound; each goes to
 * the default node list.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// filter
    /// </summary>
    internal class CT_filter : XlsxBase
    {
        /// <summary>
        /// Holds the val attribute, already escaped once GetElementData returns. It is null when
        /// the attribute is absent, and the escaping then sees a length of 0 and does nothing.
        /// </summary>
        internal XlsxBaseAttr val;

        public CT_filter()
            : base()
        { }
        public CT_filter(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_filter(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap attributeMap = new XlsxAttributeNodeMap(node.node);
            int attrLen = attributeMap.length;
            int i = 0;
            for (i = 0; i < attrLen; ++i)
            {
                // A failed attribute lookup returns false before the escaping runs, so val may be
                // set but left unescaped.
                if (!attributeMap.GetItem(i)) return false;
                XlsxAttribute currentItem = attributeMap.currentItem;
                switch (currentItem.sName)
                {
                    case "val":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref val, currentItem);
                        break;
                    default:
                        LearnAttribute(currentItem.sName, currentItem.sValue);
                        break;
                }
            }
            //XmlEncodeString
            int lenCachJ = XlsxBaseAttr.IsValid(val) ? val.value.Length : 0;
            // Extra length per character: &amp; replaces one char with five (+4), while &apos; and
            // &quot; replace one with six (+5). For the value x'y, lenLess is 5 and the output
            // holds 3 + 5 = 8 chars, x&apos;y.
            int lenLess = 0;
            for (int j = 0; j < lenCachJ; j++)
            {
                char ch = val.value[j];
                switch (ch)
                {
                    case '&':
                        lenLess += 4;
                        break;
                    case '\'':
                        lenLess += 5;
                        break;
                    case '\"':
                        lenLess += 5;
                        break;
                    default:
                        break;
                }
            }
            // When nothing needs escaping, val.value is not reassigned and no array is allocated.
            if (lenLess > 0)
            {
                int off = 0;
                char[] chars = new char[lenCachJ + lenLess];
                // off runs ahead of j by the extra length used so far. The entity is written over
                // the slot where the original character was just copied. For "a&b" the result is
                // "a&amp;b", with off ending at 7.
                for (int j = 0; j < lenCachJ; j++, off++)
                {
                    chars[off] = val.value[j];
                    switch (chars[off])
                    {
                        case '&':
                            {
                                string strV = "&amp;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 4;
                            }
                            break;
                        case '\'':
                            {
                                string strV = "&apos;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 5;
                            }
                            break;
                        case '\"':
                            {
                                string strV = "&quot;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 5;
                            }
                            break;
                        // Only the three characters counted above are replaced; every other
                        // character is copied unchanged.
                        default:
                            break;
                    }
                }
                // Here off equals lenCachJ + lenLess, so the whole array is used. Because the
                // stored value itself is rewritten, an input already holding &amp; comes out as
                // &amp;amp;.
                val.value = new string(chars, 0, off);
            }
            // Children are read only after escaping. None is bound to a field, and every element
            // child goes to the default node list.
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                if (!nodeList.GetItem(n, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    AppendDefaultNodeList(tmpNode);
                }
            }
            return true;
        }
        /// <returns>success or failure</returns>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int attrLen = reader.AttributeCount;
                for (int i = 0; i < attrLen; ++i)
                {
                    //原本是 reader.MoveToNextAttribute()。因為怕連續read造成若干讀取上的不同版本差異所以改用索引式讀取。
                    reader.MoveToAttribute(i);
                    switch (reader.Name)
                    {
                        case "val":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref val, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value);
                            break;
                    }
                }//endfor
                reader.MoveToElement();
            }
            //XmlEncodeString
            int lenCachJ = XlsxBaseAttr.IsValid(val) ? val.value.Length : 0;
            // Same counting pass as the node overload. For a three-char value made of 1 between
            // two quote characters, lenLess is 10 and the array holds 13 chars.
            int lenLess = 0;
            for (int j = 0; j < lenCachJ; j++)
            {
                char ch = val.value[j];
                switch (ch)
                {
                    case '&':
                        lenLess += 4;
                        break;
                    case '\'':
                        lenLess += 5;
                        break;
                    case '\"':
                        lenLess += 5;
                        break;
                    default:
                        break;
                }
            }
            if (lenLess > 0)
            {
                int off = 0;
                char[] chars = new char[lenCachJ + lenLess];
                // off moves one slot per copied character plus the entity's extra length. For the
                // value above it ends at 13, giving &quot;1&quot;.
                for (int j = 0; j < lenCachJ; j++, off++)
                {
                    chars[off] = val.value[j];
                    switch (chars[off])
                    {
                        case '&':
                            {
                                string strV = "&amp;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 4;
                            }
                            break;
                        case '\'':
                            {
                                string strV = "&apos;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 5;
                            }
                            break;
                        case '\"':
                            {
                                string strV = "&quot;";
                                strV.CopyTo(0, chars, off, strV.Length);
                                off += 5;
                            }
                            break;
                        default:
                            break;
                    }
                }
                // This assignment comes before the IsEmptyElement check, so a self-closing filter
                // element is escaped as well.
                val.value = new string(chars, 0, off);
            }
            // A self-closing filter has no children to read, and returning keeps the loop from
            // consuming the parent's next nodes.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Every element child is kept through the default node list; nothing is
                    // dispatched by name.
                    AppendDefaultNodeListXml(reader);
                }//endif
            }//endwhile
            return true;
        }
    }
};//endnamespace
