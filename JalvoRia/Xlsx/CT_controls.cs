/*
 * Parses spreadsheet controls markup into an object tree, either from a loaded node (XlsxNode) or
 * from a forward-only XmlReader, and each class offers both paths. CT_controls learns its own
 * attributes and hands an AlternateContent child to CT_AlternateContent; its other children are
 * kept through the generic append helpers. On the node path, CT_AlternateContent turns every child
 * element into a CT_AlternateContentBase. That object fills its from/to fields, collects
 * xdr:oneCellAnchor and xdr:twoCellAnchor elements alike as CT_twoCellAnchor items, and recurses
 * into any other element. Each object is linked to its parent with SetParent before parsing
 * starts, and each reader method stops at an empty element or at the first end tag it reads.
 */
namespace JalvoRia.Xlsx
{
	using System;
	using System.Xml;
	

    /// <summary>
    /// Holds one parsed child of an alternate-content block, together with any anchors, positions
    /// and nested elements found beneath it.
    /// </summary>
    internal class CT_AlternateContentBase : XlsxBase
    {
        /// <summary>
        /// Both fields stay null unless a from or to child is found, and the prefixed xdr: name and
        /// the bare name fill the same field.
        /// </summary>
        internal CT_Alt_from from, to;

        public CT_AlternateContentBase()
        { }

        /// <summary>
        /// The parent link is set before parsing runs. This class does not override GetElementData,
        /// so the XlsxBase version runs here.
        /// </summary>
        public CT_AlternateContentBase(XlsxNode node, XlsxBase p)
        {
            SetParent(p,null);
            GetElementData(node);
        }

        public CT_AlternateContentBase(XmlReader reader, XlsxBase p)
        {
            SetParent(p,null);
            GetElementData(reader);
        }

        /// <summary>
        /// Wraps an element in a new CT_AlternateContentBase, stores it in this object's
        /// childNodeList and returns true in every case. A negative insertPosition appends;
        /// otherwise insertNext moves it one place later, and a position at or past the end also
        /// appends. Example: with three children, position 1 and insertNext true inserts at index
        /// 2, while position 2 and insertNext true gives 3, which equals the count, so the child is
        /// appended.
        /// </summary>
        internal bool GetDefaultElementData(XlsxNode node, CT_AlternateContentBase customClass, int insertPosition, bool insertNext)
        {
            // The constructor already runs the inherited GetElementData on the node before
            // customClass is assigned below.
            CT_AlternateContentBase child = new CT_AlternateContentBase(node, this);
            child.customClass = customClass;

            if (insertPosition >= 0)
            {
                if (insertNext)
                    insertPosition++;
            }
            if ((insertPosition < 0) || (insertPosition >= this.childNodeList.Count))
                this.childNodeList.Add(child);
            else
                this.childNodeList.Insert(insertPosition, child);

            // Without a custom class, the new child parses its own attributes and child elements
            // through the method below.
            if (customClass == null)
                child.GetDefaultChildElementData(node);

            // With a custom class, the text value is stored on that object rather than on the
            // child just listed, although the listed child keeps the customClass reference.
            if (customClass != null)
                child = customClass;

            if (node != null && node.sValue != null)
                child.nodeValue = node.sValue;

            return (true);
        }

        /// <summary>
        /// Reader counterpart of the node overload, with the same insertion rules. The text copied
        /// at the end is reader.Value at whatever position the reader holds after the child has
        /// been parsed.
        /// </summary>
        internal bool GetDefaultElementData(XmlReader reader, CT_AlternateContentBase customClass, int insertPosition, bool insertNext)
        {
            CT_AlternateContentBase child = new CT_AlternateContentBase(reader, this);
            child.customClass = customClass;

            if (insertPosition >= 0)
            {
                if (insertNext)
                    insertPosition++;
            }
            if ((insertPosition < 0) || (insertPosition >= this.childNodeList.Count))
                this.childNodeList.Add(child);
            else
                this.childNodeList.Insert(insertPosition, child);

            if (customClass == null)
                child.GetDefaultChildElementData(reader);

            if (customClass != null)
                child = customClass;

            if (reader != null && reader.Value != null)
                child.nodeValue = reader.Value;

            return (true);
        }

        /// <summary>
        /// Learns every attribute, then walks the direct child nodes. Recognised elements go to
        /// typed fields or arrays, and everything else goes to a nested CT_AlternateContentBase.
        /// Returns false as soon as an attribute or child cannot be fetched, and anything read
        /// before that stays in place; otherwise returns true.
        /// </summary>
        internal bool GetDefaultChildElementData(XlsxNode node)
        {
            XlsxAttributeNodeMap attrColl = new XlsxAttributeNodeMap(node.node);
            Int32 lenColl = attrColl.length;
            bool bResult;

            for (int collIdx = 0; collIdx < lenColl; collIdx++)
            {
                if (!attrColl.GetItem(collIdx))
                    return (false);

                // The result of LearnAttribute only goes into bResult, so an attribute it does not
                // accept does not stop the loop.
                bResult = LearnAttribute(attrColl.currentItem.sName, attrColl.currentItem.sValue,
                    null, false, -1);
            }

            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            lenColl = list.length;

            for (int nodeCount = 0; nodeCount < lenColl; nodeCount = nodeCount + 1)
            {
                if (!list.GetItem(nodeCount, false))
                    return (false);

                // Text, comment and other non-element children are skipped.
                if (list.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode curNode = list.currentItem;

                    switch (curNode.sName)
                    {
                        case "xdr:twoCellAnchor":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(curNode);
                                break;
                            }
                        // A one-cell anchor is parsed with the two-cell anchor type and lands in
                        // the same array.
                        case "xdr:oneCellAnchor":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(curNode);
                                break;
                            }
                        case "xdr:from":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref from, curNode);
                                break;
                            }
                        case "from":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref from, curNode);
                                break;
                            }
                        case "xdr:to":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref to, curNode);
                                break;
                            }
                        case "to":
                            {
                                base.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref to, curNode);
                                break;
                            }
                        // Unknown elements recurse: each becomes a nested CT_AlternateContentBase
                        // appended to the end of this object's child list and parsed through this
                        // same method.
                        default:
                            GetDefaultElementData(curNode, null, -1, false);
                            break;
                    }
                }
            }
            return (true);
        }

        /// <summary>
        /// Reader version of the child walk. It returns true on an empty element or on the first
        /// EndElement it reads, so a child handler that leaves its child's end tag unread would
        /// make this loop stop early.
        /// </summary>
        internal bool GetDefaultChildElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                Int32 lenAttr = reader.AttributeCount;
                bool resultAttr;

                for (int attrIdx = 0; attrIdx < lenAttr; ++attrIdx)
                {
                    reader.MoveToAttribute(attrIdx);

                    resultAttr = LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }

                // MoveToElement puts the reader back on the element, because IsEmptyElement is
                // false while the reader sits on an attribute.
                reader.MoveToElement();
            }

            // A self-closing element has no content and no end tag, so reading on would consume
            // the parent's following nodes.
            if (reader.IsEmptyElement)
                return (true);

            while (reader.Read())
            {
                // Text, whitespace and other node types fall through the switch and are skipped.
                switch (reader.NodeType)
                {
                    case XmlNodeType.EndElement:
                        return (true);

                    case XmlNodeType.Element:
                        {
                            switch (reader.Name)
                            {
                                case "xdr:twoCellAnchor":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(reader);
                                        break;
                                    }
                                case "xdr:oneCellAnchor":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(reader);
                                        break;
                                    }
                                case "xdr:from":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref from, reader);
                                        break;
                                    }
                                case "from":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref from, reader);
                                        break;
                                    }
                                case "xdr:to":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref to, reader);
                                        break;
                                    }
                                case "to":
                                    {
                                        GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_Alt_from>(ref to, reader);
                                        break;
                                    }
                                // Unlike the node path, unknown elements are kept through
                                // AppendDefaultNodeListXml instead of becoming nested
                                // CT_AlternateContentBase objects.
                                default:
                                    {
                                        AppendDefaultNodeListXml(reader, null, -1, false);
                                        break;
                                    }
                            }
                            break;
                        }
                }
            }
            // Reached only if the reader runs out of input before this element's end tag.
            return (true);
        }
    }

    /// <summary>
    /// Wraps an alternate-content element. Its attributes are learned on this object, and its child
    /// elements are handled differently by the two parsing paths below.
    /// </summary>
    internal class CT_AlternateContent : CT_AlternateContentBase
    {
        internal CT_AlternateContentBase alternateContentBase;

        public CT_AlternateContent()
        { }

        public CT_AlternateContent(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        public CT_AlternateContent(XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        /// <summary>
        /// Node path: every element child, whatever its name, goes through the inherited
        /// GetDefaultElementData and is appended in document order. A failed fetch of an attribute
        /// or child returns false.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrColl = new XlsxAttributeNodeMap(node.node);
            Int32 lenColl = attrColl.length;
            bool bResult;

            for (int collIdx = 0; collIdx < lenColl; collIdx++)
            {
                if (!attrColl.GetItem(collIdx))
                    return (false);

                bResult = LearnAttribute(attrColl.currentItem.sName, attrColl.currentItem.sValue,
                    null, false, -1);
            }

            XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
            lenColl = list.length;

            for (int nodeCount = 0; nodeCount < lenColl; nodeCount = nodeCount + 1)
            {
                if (!list.GetItem(nodeCount, false))
                    return (false);

                if (list.currentItem.nodeType == XmlNodeType.Element)
                {
                    GetDefaultElementData(list.currentItem, null, -1, false);
                }
            }
            return (true);
        }

        /// <summary>
        /// Reader path: child elements are kept through AppendDefaultNodeListXml instead of being
        /// parsed into CT_AlternateContentBase objects, and the method returns at the first end tag
        /// it reads.
        /// </summary>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                Int32 lenAttr = reader.AttributeCount;
                bool resultAttr;

                for (int attrIdx = 0; attrIdx < lenAttr; ++attrIdx)
                {
                    reader.MoveToAttribute(attrIdx);

                    resultAttr = LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }

                reader.MoveToElement();
            }

            if (reader.IsEmptyElement)
                return (true);

            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.EndElement:
                        return (true);

                    case XmlNodeType.Element:
                        AppendDefaultNodeListXml(reader, null, -1, false);
                        break;

                }
            }
            return (true);
        }
    }

	/// <summary>
	/// Parses a controls element. Its only recognised child is the alternate-content block stored
	/// in alternateContent; all other children are kept generically.
	/// </summary>
	internal class CT_controls : XlsxBase
	{
		/// <summary>
		/// Null until an AlternateContent child is found.
		/// </summary>
		internal CT_AlternateContent alternateContent = null;

		public CT_controls()
		{}

		public CT_controls(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
		    GetElementData(node);
		}

		public CT_controls(XmlReader reader, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(reader);
		}

		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			XlsxAttributeNodeMap attrColl = new XlsxAttributeNodeMap(node.node);
			Int32 lenColl = attrColl.length;
			bool bResult;
			
			for(int collIdx=0; collIdx < lenColl; collIdx++)
			{
				if (!attrColl.GetItem(collIdx))
					return(false);

				bResult = LearnAttribute(attrColl.currentItem.sName, attrColl.currentItem.sValue,
					null, false, -1);
			}
			
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			lenColl = list.length;
		
			for(int	nodeCount = 0; nodeCount < lenColl; nodeCount = nodeCount + 1)
			{
				if (! list.GetItem(nodeCount,false))
					return(false);

				
			    if (list.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode curNode = list.currentItem;

                    switch (curNode.sName)
                    {
                        // Only the prefixed name is matched directly here; every other name,
                        // including the bare one, reaches the default branch.
                        case "mc:AlternateContent":
                            {
                                this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref alternateContent, curNode);
                                break;
                            }
                        default:
                            {
                                // The second macro is given the bare name and the node list. Only
                                // when it returns false is the element kept through
                                // AppendDefaultNodeList.
                                if (!this.GET_ELEMNTDATA_MACRO_CHILD_NODE2<CT_AlternateContent>(ref alternateContent, "AlternateContent", list))
                                    AppendDefaultNodeList(curNode, null, -1, false);

                                break;
                            }
                    }
				}
			}
			return(true);
		}

		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);
			
			if (reader.HasAttributes)
			{
				Int32 lenAttr = reader.AttributeCount;
				bool resultAttr;

				for(int attrIdx=0; attrIdx<lenAttr; ++attrIdx)
				{
					reader.MoveToAttribute(attrIdx);

					resultAttr = LearnAttribute(reader.Name,  reader.Value,
						null, false, -1);
				}
				
				reader.MoveToElement();
			}
			
			if (reader.IsEmptyElement)
				return(true);
		
			while (reader.Read())
			{
				switch (reader.NodeType)
				{
					// The first end tag read closes this element and ends parsing.
					case XmlNodeType.EndElement:
						return(true);

					case XmlNodeType.Element:
					{
                        switch (reader.Name)
                        {
                            case "mc:AlternateContent":
                                {
                                    GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref alternateContent, reader);
                                    break;
                                }
                            // The reader path matches the bare name explicitly, where the node
                            // path leaves it to the second macro.
                            case "AlternateContent":
                                {
                                    GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref alternateContent, reader);
                                    break;
                                }
                            // Any other element is kept through AppendDefaultNodeListXml.
                            default:
                                {
                                    AppendDefaultNodeListXml(reader, null, -1, false);
                                    break;
                                }
                        }

						break;
					}
					
				}
			}
			return(true);
		}
	}
}
