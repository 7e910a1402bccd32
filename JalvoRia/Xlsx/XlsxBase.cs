/*
 * Holds one element of a spreadsheet XML part as a tree node that can be read from a DOM node
 * (XlsxNode) or a forward-only XmlReader and written back into a DOM (DOMPARAM/XlsxElement) or a
 * streaming XmlWriter. Reading puts attributes in attributeList and element children in
 * childNodeList as generic wrappers, while typed subclasses use the macro helpers to parse known
 * tags into typed objects, linked to their wrapper through customClass, or to add repeated items
 * to mainNodeList. Writing walks attributes, then childNodeList in document order, then
 * mainNodeList, then text, so the output keeps the parsed order. SetModify marks a node and its
 * ancestors as changed, and XlsxDeleteTable gathers nodes that are disposed together.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace JalvoRia.Xlsx
{
    using JalvoRia.ExcelCreator;
    /// <summary>
    /// Sorting, sorted insertion and binary search come from SortArray; the overrides below point
    /// them at mainNodeList unless another list is passed.
    /// </summary>
    internal class XlsxBase : SortArray<XlsxBase>
    {

        /// <summary>
        /// Bit in baseExtendFlags: when set and GetMainChildCount() returns 0, both writers skip
        /// the node entirely, so no empty element is written for it.
        /// </summary>
        protected const int BASEFLAG_NoExportByCountZero = 1;

        /// <summary>
        /// Attributes in write order. LearnAttribute keeps each name once, comparing with
        /// string.Compare, so learning a name again updates or replaces the listed entry instead of
        /// adding one.
        /// </summary>
        internal List<XlsxBaseAttr> attributeList = new List<XlsxBaseAttr>();

        /// <summary>
        /// Children in document order. Each entry is a generic wrapper; when its customClass is
        /// set, the typed object stands in for it in SearchDefaultNodeList and in both writers.
        /// </summary>
        internal List<XlsxBase> childNodeList = new List<XlsxBase>();

        /// <summary>
        /// Repeated children filled by AddChild, SortedAddChild and the ARRAY macros. Written after
        /// childNodeList, removed and disposed by RemoveChild, and the source of GetMainChildCount.
        /// </summary>
        internal List<XlsxBase> mainNodeList = new List<XlsxBase>();

        /// <summary>
        /// Set by SetModify, which also marks ancestors; Copy carries it over.
        /// </summary>
        internal bool modify = false;
        /// <summary>
        /// Bit set, tested against BASEFLAG_NoExportByCountZero.
        /// </summary>
        internal byte baseExtendFlags = 0;

        /// <summary>
        /// Element name as written. The streaming writer splits it at the first colon into prefix
        /// and local name, so "mc:AlternateContent" is written with prefix "mc".
        /// </summary>
        internal string nodeName = null;
        /// <summary>
        /// Text content. When not empty, both writers write it after all children; in the streaming
        /// writer it also stands in place of the extra v element and shared strings written for c
        /// and sst nodes.
        /// </summary>
        internal string nodeValue = null;

        /// <summary>
        /// Typed object that takes this wrapper's place on search and write; set by
        /// AppendDefaultNodeList when it is given a cc.
        /// </summary>
        internal XlsxBase customClass = null;

        /// <summary>
        /// Owning node, set by SetParent; SetModify climbs through it.
        /// </summary>
        internal XlsxBase parent = null;

        public XlsxBase()
            : base()
        {
        }

        /// <summary>
        /// Only the parent and name are taken here; attributes and children are read by
        /// AppendDefaultChildNodeList or GetElementData.
        /// </summary>
        public XlsxBase(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p);
            SetOriginalNodeName(node);
        }
        /// <summary>
        /// The reader must be on the element's start tag so that Name gives the element name.
        /// </summary>
        public XlsxBase(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p);
            SetOriginalNodeName(reader);
        }

        /// <summary>
        /// The three lists are cleared and set to null without calling Dispose on their entries
        /// here; RemoveChild and XlsxDeleteTable dispose nodes themselves. Any later use of these
        /// lists meets null.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    attributeList.Clear();
                    attributeList = null;

                    mainNodeList.Clear();
                    mainNodeList = null;

                    childNodeList.Clear();
                    childNodeList = null;
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// A null name keeps the nodeName already set, so SetParent(p, null) only changes the
        /// parent.
        /// </summary>
        internal void SetParent(XlsxBase p, string name = null)
        {
            parent = p;
            if (name != null)
            {
                nodeName = name;
            }
        }

        /// <summary>
        /// Climbing stops at the first ancestor already marked, on the rule that its own ancestors
        /// were marked when it was. With a cell whose row is already modified, only the cell is set
        /// and the row's parents are not visited again.
        /// </summary>
        internal void SetModify()
        {
            modify = true;
            if (parent != null)
            {
                if (!parent.modify)
                {
                    parent.SetModify();
                }
            }
        }
        /// <summary>
        /// Non-element children such as text or comments are skipped. A failed GetItem returns
        /// false at once and keeps whatever was learned before it. Subclasses override this to
        /// route known tags to typed members.
        /// </summary>
        internal virtual bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrNodeMap = new XlsxAttributeNodeMap(node.node);
            int childCount = attrNodeMap.length;
            for (int i = 0; i < childCount; i++)
            {
                if (!attrNodeMap.GetItem(i)) { return false; }
                LearnAttribute(attrNodeMap.currentItem.sName, attrNodeMap.currentItem.sValue);
            }

            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            childCount = nodeList.length;
            for (int i = 0; i < childCount; i++)
            {
                if (!nodeList.GetItem(i, false)) { return false; }
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    var childNode = nodeList.currentItem;
                    AppendDefaultNodeList(childNode, null);
                }
            }
            return true;
        }
        /// <summary>
        /// The reader must be on the element's start tag. Each child is read through
        /// AppendDefaultNodeListXml, which consumes that child up to and including its own end tag,
        /// so the first EndElement seen here belongs to this element. Text nodes are skipped here,
        /// unlike in AppendDefaultChildNodeList.
        /// </summary>
        internal virtual bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            var attributeCount = reader.AttributeCount;
            for (int i = 0; i < attributeCount; i++)
            {
                reader.MoveToAttribute(i);
                LearnAttribute(reader.Name, reader.Value);
            }
            reader.MoveToElement();
            // An empty element has no end tag, so reading on would run into the siblings.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeListXml(reader, null);
                }
            }

            return true;
        }

        /// <summary>
        /// Default DOM writer; subclasses override to write typed members.
        /// </summary>
        internal virtual bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            return SetDefaultElementData(domParam, baseElement);
        }
        /// <summary>
        /// Default streaming writer; subclasses override to write typed members.
        /// </summary>
        internal virtual bool SetElementData(XlsxXml xml, string namespaceURI)
        {
            return SetDefaultElementData(xml, namespaceURI);
        }

        /// <summary>
        /// Always returns true. With reLearn, a listed name takes customAttr's value, so customAttr
        /// must be non-null whenever a match exists; an unlisted name falls through to the normal
        /// path. A null value never clears a stored one.
        /// </summary>
        internal bool LearnAttribute(string name, string value, XlsxBaseAttr customAttr = null, bool reLearn = false, int insertPosition = -1)
        {
            int i;
            int count;
            if (reLearn)
            {
                for (i = 0, count = attributeList.Count; i < count; ++i)
                {
                    if (string.Compare(name, attributeList[i].name) == 0)
                    {
                        attributeList[i].value = customAttr.value;
                        return true;
                    }
                }
            }

            // A name that is already listed (a copied row or cell learning its own r, a cell's r
            // moved by a shift) is not added twice: the given object takes the listed one's place,
            // so later changes to it are written.
            for (i = 0, count = attributeList.Count; i < count; ++i)
            {
                if (string.Compare(name, attributeList[i].name) == 0)
                {
                    if (customAttr != null)
                    {
                        customAttr.name = name;
                        attributeList[i] = customAttr;
                    }
                    if (value != null) attributeList[i].value = value;
                    return true;
                }
            }

            // A new name gets customAttr itself when given, so the caller's object and the stored
            // entry are the same.
            var attr = customAttr != null ? customAttr : new XlsxBaseAttr();

            attr.name = name;
            if (value != null) attr.value = value;

            // insertPosition must not exceed Count, or List.Insert throws. With [r, s], inserting
            // "t" at 1 gives [r, t, s].
            if (insertPosition < 0)
                attributeList.Add(attr);
            else
                attributeList.Insert(insertPosition, attr);

            return true;
        }

        /// <summary>
        /// Removes the first match only, which is enough since LearnAttribute keeps names unique.
        /// Returns false when the name is not listed.
        /// </summary>
        internal bool RemoveAttribute(string name)
        {
            int i, count;
            for (i = 0, count = attributeList.Count; i < count; ++i)
            {
                if (string.Compare(name, attributeList[i].name) == 0)
                {
                    attributeList.RemoveAt(i);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Matches the typed object's name when customClass is set, else the wrapper's, and returns
        /// the first match's index or -1; a null name returns -1.
        /// </summary>
        internal int SearchDefaultNodeList(string name)
        {
            if (name == null) return -1;
            for (int i = 0, count = childNodeList.Count; i < count; ++i)
            {
                var attr = childNodeList[i].customClass != null ? childNodeList[i].customClass.nodeName : childNodeList[i].nodeName;
                if (attr != null && string.Compare(attr, name) == 0)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Adds a wrapper for node to childNodeList and returns true. insertNext moves the position
        /// one step later; a position at or past Count appends. Example: Count 3, insertPosition 2
        /// with insertNext gives 3, which appends. With cc null the wrapper reads node's attributes
        /// and children itself, so node must be non-null then. With cc given the wrapper stays
        /// empty and only cc gets node's value.
        /// </summary>
        internal bool AppendDefaultNodeList(XlsxNode node, XlsxBase cc = null, int insertPosition = -1, bool insertNext = false)
        {
            var newNode = new XlsxBase(node, this);

            newNode.customClass = cc;

            if (insertPosition >= 0)
            {
                if (insertNext) insertPosition++;
            }

            if (insertPosition >= 0 && insertPosition < childNodeList.Count)
            {
                childNodeList.Insert(insertPosition, newNode);
            }
            else
            {
                childNodeList.Add(newNode);
            }

            if (cc == null)
            {
                // Only an untyped wrapper parses the subtree; a typed cc has already parsed it in
                // its own GetElementData.
                newNode.AppendDefaultChildNodeList(node);
            }
            // From here on the value goes to the typed object that will actually be written.
            if (cc != null) newNode = cc;
            if (node != null)
            {
                if (node.sValue != null) newNode.nodeValue = node.sValue;
            }
            return true;
        }
        /// <summary>
        /// Same placement rules as AppendDefaultNodeList. With cc null the wrapper reads the rest
        /// of the element through its end tag. With cc given, cc has already consumed the element,
        /// so the reader is not moved here.
        /// </summary>
        internal bool AppendDefaultNodeListXml(XmlReader reader, XlsxBase cc = null, int insertPosition = -1, bool insertNext = false)
        {
            var newNode = new XlsxBase(reader, this);

            newNode.customClass = cc;

            if (insertPosition >= 0)
            {
                if (insertNext) insertPosition++;
            }

            if (insertPosition >= 0 && insertPosition < childNodeList.Count)
            {

                childNodeList.Insert(insertPosition, newNode);
            }
            else
            {
                childNodeList.Add(newNode);
            }

            if (cc == null)
            {
                newNode.AppendDefaultChildNodeList(reader);
            }
            if (cc != null) newNode = cc;
            if (reader != null)
            {
                // Only a non-empty reader.Value is copied, so it never clears a value set while
                // the children were read.
                if (!string.IsNullOrEmpty(reader.Value)) newNode.nodeValue = reader.Value;
            }
            return true;
        }
        /// <summary>
        /// Writes into baseElement, or into the document root when baseElement is null. Attributes
        /// are written only when baseElement is given, and empty values are skipped. Returns false
        /// on the first DOM exception or failing main child.
        /// </summary>
        internal bool SetDefaultElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            var nod = baseElement != null ? baseElement.element : domParam.root;
            if (nod == null) return false;

            int i, count;

            count = attributeList.Count;
            for (i = 0; i < count; ++i)
            {
                var key = attributeList[i];
                var value = key.value;
                if (baseElement != null && key.name.Length > 0 && !string.IsNullOrEmpty(value))
                {
                    var temp = key.name;
                    // A name containing "r:" goes in the relationships namespace under the text
                    // after "r:", so "r:id" is set as "id" in that namespace.
                    int colonIndex = key.name.IndexOf("r:");
                    if (colonIndex >= 0)
                    {
                        var s1 = key.name.Substring(0, colonIndex);
                        var s2 = key.name.Substring(colonIndex + 2, key.name.Length - (colonIndex + 2));
                        temp = s2;
                        try
                        {
                            nod.SetAttribute(temp, "http://schemas.openxmlformats.org/officeDocument/2006/relationships", value);
                        }
                        catch
                        {
                            return false;
                        }
                    }
                    else
                    {
                        try
                        {
                            nod.SetAttribute(temp, value);
                        }
                        catch
                        {
                            return false;
                        }
                    }
                }
            }

            // One XlsxElement is reused: Create is called on it again for every child before that
            // child's data is set and appended.
            var child = new XlsxElement();

            count = childNodeList.Count;
            for (i = 0; i < count; ++i)
            {
                var childItem = childNodeList[i];

                if (childItem.customClass != null) childItem = childItem.customClass;
                // The typed object is the one checked and written, not its wrapper.
                if (((childItem.baseExtendFlags & BASEFLAG_NoExportByCountZero) != 0) && childItem.GetMainChildCount() == 0)
                {
                    continue;
                }

                if (!child.Create(domParam, childItem.nodeName)) return false;
                // A child whose SetElementData returns false is left out and the loop goes on,
                // unlike main children below, where such a result ends the write with false.
                if (childItem.SetElementData(domParam, child))
                {
                    try
                    {
                        nod.AppendChild(child.element);
                    }
                    catch
                    {
                        return false;
                    }
                }
            }

            count = mainNodeList.Count;
            for (i = 0; i < count; ++i)
            {
                XlsxBase childItem = mainNodeList[i];
                try
                {
                    child.Create(domParam, childItem.nodeName);
                    if (!childItem.SetElementData(domParam, child)) return false;
                    nod.AppendChild(child.element);
                }
                catch
                {
                    return false;
                }
            }

            // count still holds mainNodeList.Count from the loop above. Text is appended to
            // baseElement, so a node with text written at the root with a null baseElement throws,
            // which ends the write with false.
            if (!string.IsNullOrEmpty(nodeValue))
            {
                try
                {
                    baseElement.AppendText(domParam.document, nodeValue);
                }
                catch
                {
                    return false;
                }
            }
            else if (count == 0)
            {
                // The exact type check leaves subclasses of CT_c out. With vMode 1 a cell with no
                // main children and no text gets a v child holding vValue.
                if (string.Compare(nodeName, "c") == 0 && GetType() == typeof(CT_c))
                {
                    CT_c ct_c = (CT_c)this;
                    if (ct_c.vMode == 1)
                    {
                        if (!child.Create(domParam, "v"))
                        {
                            return false;
                        }
                        if (!child.AppendText(domParam.document, ct_c.vValue.ToString()))
                        {
                            return false;
                        }
                        try
                        {
                            nod.AppendChild(child.element);
                        }
                        catch
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Creates a temporary file, under entry.temporaryPath when entry is given, and stores it
        /// in xml.temporaryFile after disposing any earlier one. The file is created and closed
        /// first so that XmlWriter can open it by name. WriteStartDocument(true) writes a
        /// standalone="yes" declaration. Leaving the using disposes the writer and flushes the
        /// file. Any exception returns false.
        /// </summary>
        internal bool SetDefaultElementData(XmlsEntry entry, XlsxXml xml, string namespaceURI)
        {
            //ここだけXMLをリモートフォルダに設定したかったので判断追加する
            string remoteTemporaryPath = null;
            if (entry != null)
            {
                remoteTemporaryPath = entry.temporaryPath;
            }
            var temporaryFile = new JalvoRia.ExcelCreator.TemporaryFile(remoteTemporaryPath);

            if (xml.temporaryFile != null)
            {
                xml.temporaryFile.Dispose();
            }
            xml.temporaryFile = temporaryFile;

            temporaryFile.Create(false);
            temporaryFile.Close();

            bool retVal = false;

            try
            {
                xml.writer = XmlWriter.Create(temporaryFile.GetFileName());
                using (xml.writer)
                {
                    xml.writer.WriteStartDocument(true);
                    retVal = SetDefaultElementData(xml, namespaceURI);
                }
            }
            catch
            {
                return false;
            }
            return retVal;
        }


        /// <summary>
        /// nodeName must be non-null. A colon at index 0 is not taken as a prefix. For a prefixed
        /// name a null namespace is passed, so XmlWriter looks the prefix up among the namespaces
        /// already in scope.
        /// </summary>
        internal bool SetDefaultElementData(XlsxXml xml, string namespaceURI)
        {
            int colonIndex;

            //startElement
            colonIndex = nodeName.IndexOf(":");
            if (colonIndex > 0)
            {
                var preFix = nodeName.Substring(0, colonIndex);
                var lastString = nodeName.Substring(colonIndex + 1, nodeName.Length - (colonIndex + 1));

                // "x14ac:dyDescent" would start as prefix "x14ac", local name "dyDescent".
                xml.writer.WriteStartElement(preFix, lastString, null);
            }
            else
            {
                xml.writer.WriteStartElement(nodeName, namespaceURI);
            }

            int i, count;

            //setAttribute
            count = attributeList.Count;
            for (i = 0; i < count; ++i)
            {
                var key = attributeList[i];
                var value = key.value;
                // Attributes with an empty name or a null or empty value are not written.
                if (key.name.Length > 0 && !string.IsNullOrEmpty(value))
                {
                    var temp = key.name;

                    colonIndex = key.name.IndexOf(":");
                    if (colonIndex > 0)
                    {
                        var attrPrefix = key.name.Substring(0, colonIndex);

                        // Each known prefix gets its namespace URI. xmlns and xml pass null
                        // because XmlWriter already binds them. An attribute with any other prefix
                        // is skipped without error.
                        switch (attrPrefix)
                        {
                            case "r":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp,
                                        "http://schemas.openxmlformats.org/officeDocument/2006/relationships", value);
                                    break;
                                }
                            case "mc":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp,
                                        "http://schemas.openxmlformats.org/markup-compatibility/2006", value);
                                    break;
                                }
                            case "x14ac":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp,
                                        "http://schemas.microsoft.com/office/spreadsheetml/2009/9/ac", value);
                                    break;
                                }
                            case "xmlns":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp, null, value);
                                    break;
                                }
                            case "xml":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp, null, value);
                                    break;
                                }
                            case "xm":
                                {
                                    temp = key.name.Substring(colonIndex + 1, key.name.Length - (colonIndex + 1));
                                    xml.writer.WriteAttributeString(attrPrefix, temp, "http://schemas.microsoft.com/office/excel/2006/main", value);
                                    break;
                                }
                            default:
                                {
                                    break;
                                }
                        }
                    }
                    else
                    {
                        xml.writer.WriteAttributeString(temp, value);
                    }
                }
            }

            // A cell with no main children is written as its formula, if any, and a v element from
            // vValue when vMode is 1, and the cell's own end tag is written here as well, so the method returns
            // early. This branch casts this to CT_c, so any node named "c" must be a CT_c.
            if ((mainNodeList.Count == 0) && string.Compare(nodeName, "c") == 0)
            {
                var ct_c = (CT_c)this;
                if (ct_c.f != null)
                {
                    // With vMode 1 the formula child is written into the XmlWriter stream before
                    // the v element. Otherwise it is only brought up to date in a new, empty
                    // DOMPARAM and is written with the other children below.
                    if (ct_c.vMode == 1) ct_c.f.SetElementData(xml, namespaceURI);
                    else ct_c.f.SetElementData(new DOMPARAM(), null);
                }
                if (ct_c.vMode == 1)
                {
                    xml.writer.WriteStartElement("v", namespaceURI);
                    xml.writer.WriteString(ct_c.vValue.ToString());
                    xml.writer.WriteEndElement();
                    xml.writer.WriteEndElement();
                    return true;
                }
            }

            // Same early return for a string item: vMode above 0 writes t with vValue, adding
            // xml:space="preserve" when vMode is 2, then phoneticPr with fontId from vParam, and
            // closes si. Any "si" node with no main children must be a CT_si.
            if ((mainNodeList.Count == 0) && string.Compare(nodeName, "si") == 0)
            {
                var ct_si = (CT_si)this;
                if (ct_si.vMode > 0)
                {
                    xml.writer.WriteStartElement("t", namespaceURI);
                    if (ct_si.vMode == 2)
                    {
                        xml.writer.WriteAttributeString("xml", "space", null, "preserve");
                    }
                    xml.writer.WriteString(ct_si.vValue);
                    xml.writer.WriteEndElement();

                    xml.writer.WriteStartElement("phoneticPr", namespaceURI);
                    xml.writer.WriteAttributeString("fontId", ct_si.vParam.ToString());
                    xml.writer.WriteEndElement();
                    xml.writer.WriteEndElement();
                    return true;
                }
            }

            //setChildNode
            count = childNodeList.Count;
            // Results of the children's writes are ignored here, unlike the DOM writer.
            for (i = 0; i < count; ++i)
            {
                var childItem = childNodeList[i];

                if (childItem.customClass != null) childItem = childItem.customClass;
                if (((childItem.baseExtendFlags & BASEFLAG_NoExportByCountZero) != 0) && childItem.GetMainChildCount() == 0)
                {
                    continue;
                }
                childItem.SetDefaultElementData(xml, namespaceURI);
            }

            count = mainNodeList.Count;
            for (i = 0; i < count; ++i)
            {
                XlsxBase childItem = mainNodeList[i];

                childItem.SetElementData(xml, namespaceURI);
            }

            // Text is written after all children of the element.
            if (!string.IsNullOrEmpty(nodeValue))
            {

                xml.writer.WriteString(nodeValue);
            }
            else
            {
                if (count == 0)
                {
                    if (string.Compare(nodeName, "c") == 0)
                    {
                        var ct_c = (CT_c)this;
                        if (ct_c.vMode == 1)
                        {
                            xml.writer.WriteStartElement("v", namespaceURI);
                            xml.writer.WriteString(ct_c.vValue.ToString());
                            xml.writer.WriteEndElement();
                        }
                    }
                }

                // The cast needs every node named "sst" to be a CT_sst. count is
                // mainNodeList.Count, the number of si entries already written.
                if (string.Compare(nodeName, "sst") == 0)
                {
                    CS_sst cS_sst = ((CT_sst)this).sst;

                    int sstCount = cS_sst.mainNodeList.Count;
                    int mainCount = count;

                    // Only strings whose index is past the entries already written from
                    // mainNodeList are emitted here, so the shared-string table in CS_sst can grow
                    // beyond the parsed si nodes. With 3 parsed entries and 5 table strings, the
                    // strings with index 3 and 4 are written.
                    for (int j = 0; j < sstCount; ++j)
                    {
                        if (cS_sst.mainNodeList[j].orgTblNo < mainCount) continue;
                        string buff = cS_sst.mainNodeList[j].s;

                        // buff must be non-null, since its Length is read here.
                        int buffLength = buff.Length;

                        xml.writer.WriteStartElement("si", namespaceURI);
                        xml.writer.WriteStartElement("t", namespaceURI);

                        if (buffLength > 0)
                        {
                            // A leading or trailing character from 0x01 to 0x20 (controls and
                            // space) gets xml:space="preserve" so that readers keep it. " abc" and
                            // "abc\t" qualify; "a b" does not.
                            if ((buff[0] > (char)0x000 && buff[0] <= (char)0x0020) ||
                                (buff[buffLength - 1] > (char)0x000 && buff[buffLength - 1] <= (char)0x0020))
                            {
                                xml.writer.WriteAttributeString("xml", "space", null, "preserve");
                            }
                        }

                        xml.writer.WriteString(buff);
                        xml.writer.WriteEndElement();
                        xml.writer.WriteStartElement("phoneticPr", namespaceURI);
                        xml.writer.WriteAttributeString("fontId", "2");//AUTOの場合2以外を受け付けない
                        xml.writer.WriteEndElement();
                        xml.writer.WriteEndElement();
                    }
                }
            }

            // Closes the element opened at the start; only the c and si branches above close it
            // themselves.
            xml.writer.WriteEndElement();

            return true;
        }


        /// <summary>
        /// Results of Create and SetElementData are not checked, so any non-null child returns
        /// true; a null child returns false and nothing is added.
        /// </summary>
        internal bool AddChildElement(DOMPARAM domParam, XlsxElement baseElement, XlsxBase child)
        {
            if (child != null)
            {
                var child_element = new XlsxElement();
                child_element.Create(domParam, child.nodeName);
                child.SetElementData(domParam, child_element);
                baseElement.AppendChild(child_element.element);
                return (true);
            }

            return (false);
        }


        /// <summary>
        /// Virtual, so a subclass may report another count. The export flag check and the bounds in
        /// RemoveChild, IsSameKey and GetFirstChild use it, but items are still read from
        /// mainNodeList.
        /// </summary>
        internal virtual int GetMainChildCount()
        {
            return mainNodeList.Count;
        }


        /// <summary>
        /// A null node leaves nodeName as it is.
        /// </summary>
        internal void SetOriginalNodeName(XlsxNode node)
        {
            if (node != null) nodeName = node.sName;
        }
        /// <summary>
        /// A null name leaves nodeName as it is.
        /// </summary>
        internal void SetOriginalNodeName(string name)
        {
            if (name != null) nodeName = name;
        }
        /// <summary>
        /// XmlReader.Name gives an empty string rather than null for nameless nodes, so this
        /// overload sets nodeName whenever it runs.
        /// </summary>
        internal void SetOriginalNodeName(XmlReader reader)
        {
            if (reader.Name != null) nodeName = reader.Name;
        }


        /// <summary>
        /// The child is a generic node named tagName, registered as the customClass of a new
        /// wrapper at the end of childNodeList; the returned child is the one that gets written.
        /// </summary>
        internal XlsxBase CreateChild(string tagName)
        {
            var child = new XlsxBase();
            child.SetParent(this, tagName);
            AppendDefaultNodeList(null, child);
            return child;
        }

        /// <summary>
        /// Without items the child goes into mainNodeList.
        /// </summary>
        internal override int AddChild(XlsxBase child, int insertPosition = -1, IList<XlsxBase> items = null)
        {
            return base.AddChild(child, insertPosition, items != null ? items : mainNodeList);
        }

        /// <summary>
        /// Without items the child is placed in sorted order in mainNodeList.
        /// </summary>
        internal override int SortedAddChild(XlsxBase child, IList<XlsxBase> items = null)
        {
            return base.SortedAddChild(child, items != null ? items : mainNodeList);
        }

        /// <summary>
        /// Subclasses override this to define the key that SortedAddChild, BinarySearch and
        /// IsSameKey compare on.
        /// </summary>
        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            return base.ChildCompare(item1, item2);
        }

        /// <summary>
        /// Bounds use GetMainChildCount(): with 4 children, index 2 and count 3 gives 5 &gt; 4 and
        /// returns false. A count of 0 returns true and changes nothing. Removed nodes are disposed
        /// before they leave the list.
        /// </summary>
        internal bool RemoveChild(int index, int count)
        {
            if (index < 0 || index + count > GetMainChildCount()) return false;

            if (count > 0)
            {
                for (int i = 0; i < count; ++i)
                {
                    var childItem = mainNodeList[index + i];
                    childItem.Dispose();
                }
                mainNodeList.RemoveRange(index, count);
            }
            return true;
        }

        /// <summary>
        /// True only when index is in range and ChildCompare reports the same key.
        /// </summary>
        internal bool IsSameKey(XlsxBase child, int index)
        {
            if (index < 0 || index >= GetMainChildCount()) return false;
            if (ChildCompare(child, mainNodeList[index]) != 0) return false;
            return true;
        }

        /// <summary>
        /// Without items the search runs over mainNodeList, which has to be sorted by ChildCompare
        /// for a binary search to find anything.
        /// </summary>
        internal int BinarySearch(XlsxBase child, SearchMode searchMode, IList<XlsxBase> items = null)
        {
            return base.BinarySearch(child, searchMode, items != null ? items : mainNodeList);
        }

        /// <summary>
        /// Appends to this node's lists rather than replacing them. parent and customClass are
        /// shared references, not copies. Attributes get new objects with the same name and value.
        /// childNodeList wrappers are copied recursively, so each copied wrapper's parent is the
        /// source's node and its customClass is the source's typed object. mainNodeList and
        /// baseExtendFlags are not copied.
        /// </summary>
        internal void Copy(XlsxBase s)
        {
            modify = s.modify;
            nodeName = s.nodeName;
            nodeValue = s.nodeValue;
            parent = s.parent;
            customClass = s.customClass;

            int i, count;

            count = s.attributeList.Count;
            for (i = 0; i < count; ++i)
            {
                var attr = new XlsxBaseAttr();
                attr.name = s.attributeList[i].name;
                attr.value = s.attributeList[i].value;
                attributeList.Add(attr);
            }

            count = s.childNodeList.Count;
            for (i = 0; i < count; ++i)
            {
                var childItem = new XlsxBase();
                childItem.Copy(s.childNodeList[i]);
                childNodeList.Add(childItem);
            }
        }

        /// <summary>
        /// A null col returns null and changes nothing. The name defaults to "color". KeyToTag runs
        /// after colorDefine is set and before the color is registered as a typed child and the
        /// node marked modified.
        /// </summary>
        internal CT_color CreateColor(ColorDefine col, string name)
        {
            if (col == null) return null;

            var color = new CT_color();
            color.SetParent(this, name != null ? name : "color");
            color.colorDefine = col;
            color.KeyToTag();
            AppendDefaultNodeList(null, color);
            SetModify();
            return color;
        }

        /// <summary>
        /// Returns null when there are no main children.
        /// </summary>
        internal XlsxBase GetFirstChild()
        {
            if (GetMainChildCount() == 0) return null;
            return mainNodeList[0];
        }

        /// <summary>
        /// Returns null when there are no main children.
        /// </summary>
        internal XlsxBase GetLastChild()
        {
            if (GetMainChildCount() == 0) return null;
            return mainNodeList[GetMainChildCount() - 1];
        }

        /// <summary>
        /// Looks only at the first run of consecutive main children named name: the first is kept
        /// and the rest of that run are removed and disposed. Matches after a different child are
        /// left alone. Example: [a, x, x, x, b, x] with "x" keeps index 1, removes indices 2 and 3,
        /// and leaves index 5. Returns null, unmodified, when no main child matches; any match
        /// marks the node modified even if nothing is removed.
        /// </summary>
        internal XlsxBase KeepOnlyOneChild(string name)
        {
            int count = GetMainChildCount();
            if (count < 1) return null;

            int removeIndex = -1;
            int removeCount = 0;
            XlsxBase found = null;
            for (int i = 0; i < count; ++i)
            {
                var childItem = mainNodeList[i];
                if (childItem != null && childItem.nodeName != null && string.Compare(childItem.nodeName, name) == 0)
                {
                    if (found == null)
                    {
                        found = childItem;
                    }
                    else
                    {
                        if (removeIndex == -1) removeIndex = i;
                        removeCount++;
                    }
                }
                else if (found != null)
                {
                    break;
                }
            }

            if (found == null) return null;

            SetModify();
            if (removeCount != 0)
            {
                RemoveChild(removeIndex, removeCount);
            }
            return found;
        }

        /// <summary>
        /// Same reading as GetElementData(XlsxNode) without setting the name; node must be
        /// non-null.
        /// </summary>
        protected bool AppendDefaultChildNodeList(XlsxNode node)
        {
            var attrNodeMap = new XlsxAttributeNodeMap(node.node);
            var childCount = attrNodeMap.length;
            for (var i = 0; i < childCount; i++)
            {
                if (!attrNodeMap.GetItem(i)) return false;
                LearnAttribute(attrNodeMap.currentItem.sName, attrNodeMap.currentItem.sValue);
            }

            var nodeList = new XlsxNodeList((XmlElement)node.node);
            childCount = nodeList.length;
            for (var i = 0; i < childCount; i++)
            {
                if (!nodeList.GetItem(i, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeList(nodeList.currentItem, null);
                }
            }
            return true;
        }
        /// <summary>
        /// Unlike GetElementData(XmlReader), text nodes set nodeValue, the last one read winning.
        /// Whitespace nodes have their own node types, so they are not stored. Returns at this
        /// element's end tag, since every nested element is consumed by its own call.
        /// </summary>
        protected bool AppendDefaultChildNodeList(XmlReader reader)
        {
            //属性を取得
            if (reader.HasAttributes)
            {
                var attrCount = reader.AttributeCount;
                for (var i = 0; i < attrCount; ++i)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value);
                }
                reader.MoveToElement();
            }

            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) return true;

                if (reader.NodeType == XmlNodeType.Text)
                {
                    nodeValue = reader.Value;
                }
                else if (reader.NodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeListXml(reader, null);
                }
            }

            return true;
        }

        #region  BeginMacro

        /// <summary>
        /// The typed object parses first and is then registered as a wrapper's customClass, so the
        /// wrapper does not parse again. Through ref the caller's field points at the same instance
        /// that childNodeList writes.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_NODE<T>(ref T TAGNAME, XlsxNode currentItem) where T : XlsxBase, new()
        {
            TAGNAME = new T();

            TAGNAME.SetParent(this, null);
            TAGNAME.GetElementData(currentItem);
            AppendDefaultNodeList(currentItem, TAGNAME);
        }
        /// <summary>
        /// T's GetElementData consumes the element from the reader, so the wrapper added after it
        /// reads nothing more.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_NODE<T>(ref T TAGNAME, XmlReader reader) where T : XlsxBase, new()
        {
            TAGNAME = new T();

            TAGNAME.SetParent(this, null);
            TAGNAME.GetElementData(reader);
            AppendDefaultNodeListXml(reader, TAGNAME);
        }

        /// <summary>
        /// Also stores the node's value as text; AppendDefaultNodeList then copies it again only
        /// when it is non-null.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<T>(ref T TAGNAME, XlsxNode currentItem) where T : XlsxBase, new()
        {
            TAGNAME = new T();

            TAGNAME.SetParent(this, null);
            TAGNAME.GetElementData(currentItem);
            TAGNAME.nodeValue = currentItem.sValue;
            AppendDefaultNodeList(currentItem, TAGNAME);
        }
        protected void GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<T>(ref T TAGNAME, XmlReader reader) where T : XlsxBase, new()
        {
            TAGNAME = new T();

            TAGNAME.SetParent(this, null);
            TAGNAME.GetElementData(reader);
            TAGNAME.nodeValue = reader.Value;
            AppendDefaultNodeListXml(reader, TAGNAME);
        }

        /// <summary>
        /// Creates the child only when the names match and returns whether they did, so a caller
        /// can try one tag after another. The text after the colon of TAGSTRS is compared; a
        /// prefixed node name is cut at the position of TAGSTRS's colon, so "x:foo" against a node
        /// "x:foo" compares "foo" with "foo".
        /// </summary>
        protected bool GET_ELEMNTDATA_MACRO_CHILD_NODE2<T>(ref T TAGNAME, string TAGSTRS, XlsxNodeList nodeList) where T : XlsxBase, new()
        {
            var instr = TAGSTRS.Contains(":") ? TAGSTRS.Substring(TAGSTRS.IndexOf(":") + 1) : TAGSTRS;
            var nodeStr = nodeList.currentItem.sName.Contains(":") ? nodeList.currentItem.sName.Substring(TAGSTRS.IndexOf(":") + 1) : nodeList.currentItem.sName;
            if (string.Compare(instr, nodeStr) == 0)
            {
                TAGNAME = new T();

                TAGNAME.SetParent(this, null);
                TAGNAME.GetElementData(nodeList.currentItem);
                AppendDefaultNodeList(nodeList.currentItem, TAGNAME);
                return true;
            }
            return false;
        }
        protected bool GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE2<T>(ref T TAGNAME, string TAGSTRS, XlsxNodeList nodeList) where T : XlsxBase, new()
        {
            var instr = TAGSTRS.Contains(":") ? TAGSTRS.Substring(TAGSTRS.IndexOf(":") + 1) : TAGSTRS;
            var nodeStr = nodeList.currentItem.sName.Contains(":") ? nodeList.currentItem.sName.Substring(TAGSTRS.IndexOf(":") + 1) : nodeList.currentItem.sName;
            if (string.Compare(instr, nodeStr) == 0)
            {
                TAGNAME = new T();

                TAGNAME.SetParent(this, null);
                TAGNAME.GetElementData(nodeList.currentItem);
                TAGNAME.nodeValue = nodeList.currentItem.sValue;
                AppendDefaultNodeList(nodeList.currentItem, TAGNAME);
                return true;
            }
            return false;
        }

        /// <summary>
        /// The typed child goes straight to the end of mainNodeList, with no wrapper and no
        /// sorting.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_ARRAY<T>(XlsxNode currentItem) where T : XlsxBase, new()
        {
            var ARR = new T();

            ARR.SetParent(this, null);
            ARR.GetElementData(currentItem);
            mainNodeList.Add(ARR);
        }
        /// <summary>
        /// T's GetElementData consumes the element from the reader before it is added.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_ARRAY<T>(XmlReader reader) where T : XlsxBase, new()
        {
            var ARR = new T();

            ARR.SetParent(this, null);
            ARR.GetElementData(reader);
            mainNodeList.Add(ARR);
        }

        /// <summary>
        /// Also stores the current node's value as text.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_CHILD_ARRAY_WITH_VALUE<T>(XlsxNodeList nodeList) where T : XlsxBase, new()
        {
            var ARR = new T();

            ARR.SetParent(this, null);
            ARR.GetElementData(nodeList.currentItem);
            ARR.nodeValue = nodeList.currentItem.sValue;
            mainNodeList.Add(ARR);
        }

        /// <summary>
        /// Same name match as the CHILD_NODE2 helper; on a match a new T is parsed and added to the
        /// end of mainNodeList.
        /// </summary>
        protected bool GET_ELEMNTDATA_MACRO_CHILD_ARRAY2<T>(ref T TAGNAME, string TAGSTRS, XlsxNodeList nodeList) where T : XlsxBase, new()
        {
            var instr = TAGSTRS.Contains(":") ? TAGSTRS.Substring(TAGSTRS.IndexOf(":") + 1) : TAGSTRS;
            var nodeStr = nodeList.currentItem.sName.Contains(":") ? nodeList.currentItem.sName.Substring(TAGSTRS.IndexOf(":") + 1) : nodeList.currentItem.sName;
            if (string.Compare(instr, nodeStr) == 0)
            {
                var ARR = new T();
                ARR.SetParent(this, null);
                ARR.GetElementData(nodeList.currentItem);
                mainNodeList.Add(ARR);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Same as the ARRAY2 helper, also storing the node's value as text.
        /// </summary>
        protected bool GET_ELEMNTDATA_MACRO_CHILD_ARRAY_WITH_VALUE2<T>(ref T TAGNAME, string TAGSTRS, XlsxNodeList nodeList) where T : XlsxBase, new()
        {
            var instr = TAGSTRS.Contains(":") ? TAGSTRS.Substring(TAGSTRS.IndexOf(":") + 1) : TAGSTRS;
            var nodeStr = nodeList.currentItem.sName.Contains(":") ? nodeList.currentItem.sName.Substring(TAGSTRS.IndexOf(":") + 1) : nodeList.currentItem.sName;
            if (string.Compare(instr, nodeStr) == 0)
            {
                var ARR = new T();
                ARR.SetParent(this, null);
                ARR.GetElementData(nodeList.currentItem);
                ARR.nodeValue = nodeList.currentItem.sValue;
                mainNodeList.Add(ARR);
                return true;
            }
            return false;
        }

        /// <summary>
        /// ATTRNAME becomes the object held in attributeList, so a later change to ATTRNAME.value
        /// is what gets written.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref XlsxBaseAttr ATTRNAME, XlsxAttribute currentItem)
        {
            ATTRNAME = new XlsxBaseAttr();

            ATTRNAME.value = currentItem.sValue;
            LearnAttribute(currentItem.sName, currentItem.sValue, ATTRNAME);
        }
        /// <summary>
        /// The reader must be on the attribute.
        /// </summary>
        protected void GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref XlsxBaseAttr ATTRNAME, XmlReader reader)
        {
            ATTRNAME = new XlsxBaseAttr();

            ATTRNAME.value = reader.Value;
            LearnAttribute(reader.Name, reader.Value, ATTRNAME);
        }
        /// <summary>
        /// ATTRNAME must already exist, since it is not created here; on a name match, using the
        /// same cut as the CHILD_NODE2 helper, it takes the value and becomes the stored entry.
        /// Returns whether the name matched.
        /// </summary>
        protected bool GET_ELEMNTDATA_MACRO_ATTRIBUTES2(ref XlsxBaseAttr ATTRNAME, string TAGSTRS, XlsxAttributeNodeMap nodeMap)
        {
            var instr = TAGSTRS.IndexOf(":") >= 0 ? TAGSTRS.Substring(TAGSTRS.IndexOf(":") + 1) : TAGSTRS;
            var nodeStr = (nodeMap.currentItem.sName.IndexOf(":") >= 0) ? nodeMap.currentItem.sName.Substring(TAGSTRS.IndexOf(":") + 1) : nodeMap.currentItem.sName;
            if (string.Compare(instr, nodeStr) == 0)
            {
                ATTRNAME.value = nodeMap.currentItem.sValue;
                LearnAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue, ATTRNAME);
                return true;
            }
            return false;
        }

        #endregion EndMacro

        #region セットした内容の「削除」するためのメソッド, or AppendDefaultNodeList のoverrideは追加する勇気がなかった・・・
        // enCtrlArrowOperationPos 付近を参考にした削除
        // SearchDefaultNodeList の位置から削除するようなイメージ
        //
        protected void DELETE_DEFAULT_NODE_TAG<T>(T TAGNAME, string TAGSTRS) where T : XlsxBase, new()
        {
            // Nothing happens when TAGNAME is null or no wrapper's name matches. Otherwise the
            // first matching wrapper leaves childNodeList and TAGNAME, not the removed wrapper, is
            // disposed.
            if (TAGNAME != null)
            {
                int index = SearchDefaultNodeList(TAGSTRS);
                if (index >= 0)
                {
                    childNodeList.RemoveAt(index);//AppendDefaultNodeList で削除
                    TAGNAME.Dispose();
                    TAGNAME = null;
                }
            }
        }

        #endregion
    }

    // 体裁改善削除
    internal class XlsxDeleteTable : XlsxDisposable
    {
        /// <summary>
        /// Nodes disposed together when this table is disposed; Add does not check for duplicates.
        /// </summary>
        internal List<XlsxBase> deleteList = new List<XlsxBase>();

        public XlsxDeleteTable()
        {
        }

        /// <summary>
        /// Disposes every collected node, then clears the list and sets it to null.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    for (int i = 0, count = deleteList.Count; i < count; ++i)
                    {
                        deleteList[i].Dispose();
                    }
                    deleteList.Clear();
                    deleteList = null;
                }
            }

        }
        internal void Add(XlsxBase child)
        {
            deleteList.Add(child);
        }
    }
}
