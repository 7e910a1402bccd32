/*
 * Wraps the number-format, fill, color, alignment and differential-format parts of a spreadsheet
 * style sheet, one class per XML element type. Each class reads its node in GetElementData. Known
 * attributes and child elements go into typed fields or into the main child list, while unknown
 * ones are kept through LearnAttribute or AppendDefaultNodeList. CT_numFmts and CT_fills also
 * resolve a key to a child position. They lazily fill a searchTable sorted by ChildCompare,
 * binary-search it, and otherwise build and append a new child, which marks the node modified so
 * SetElementData rewrites count.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
	// <complexType name="CT_numFmts">
	internal class CT_numFmts : XlsxBase
	{
		// <element name="numFmt" type="CT_NumFmt" minOccurs="0" maxOccurs="unbounded"/>

		// <attribute name="count" type="xsd:unsignedInt" use="optional"/>
		internal XlsxBaseAttr				count;


		/// <summary>
		/// Highest internalNumFmtId seen while filling searchTable or while appending; -1 means
		/// none has been seen yet. New custom ids are taken one above it.
		/// </summary>
		internal int						maxnumFmtId = -1;

		/// <summary>
		/// Children sorted by ChildCompare, that is by numFmtId, for BinarySearch. mainNodeList
		/// keeps document order, and each child's orgTblNo maps a sorted entry back to that order.
		/// </summary>
		internal List<XlsxBase>				searchTable = new List<XlsxBase>();

		// Constructor
		public CT_numFmts() { }

		/// <summary>
		/// Links to the parent before parsing, then reads the node. The boolean parse result is not
		/// kept here.
		/// </summary>
		public CT_numFmts(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Empties and drops the search table only on an explicit dispose; the base class is called
		/// in every case.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if ( !disposed ) {
				if( disposing ) {
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Reads attributes first, then element children. A failed GetItem returns false at once
		/// and leaves whatever was read before that point in place.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// ATTRIBUTE
			{
				XlsxAttributeNodeMap	map = new XlsxAttributeNodeMap(node.node);
				int						i, len = map.length;
				XlsxAttribute			item;

				for(i = 0; i < len; i++) {
					if( !map.GetItem(i) ) {
						return false;
					}
					item = map.currentItem;
					switch(item.sName) {
					// Only count is held in a field. Every other attribute is learned by name and
					// value, so it is still present when the node is written back.
					case "count":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, item); break;
					default:			LearnAttribute(item.sName, item.sValue); break;
					}
				}
			}
			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					// Only element nodes are dispatched, so text, whitespace and comments between
					// children are passed over.
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						// Each numFmt becomes a CT_numFmt in the main child list, in document
						// order. Any other element is kept as-is through AppendDefaultNodeList.
						case "numFmt":		GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_numFmt>(childNode); break;
						default:			AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}

		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			// count is recomputed only when the node was modified, for example after
			// SearchNumFmtNo appended an entry. Otherwise the value read from the file is written
			// back unchanged.
			if ( modify ) {
				if ( count == null ) {
					count = new XlsxBaseAttr();
				}
				count.value = GetMainChildCount().ToString();
			}
			return SetDefaultElementData(domParam, baseElement);
		}


		// Search corresponding numFmt's Index.
		internal int SearchNumFmtNo(NumFmtKey numFmtKey)
		{
			int							i, len;

			len = GetMainChildCount();
			// The table is filled only when its size differs from the child count, for example on
			// the first call with 5 children and an empty table. Each child's orgTblNo is set to
			// its position, and the largest id seen is recorded.
			if ( len != searchTable.Count ) {
				for( i=0; i<len; i++ ) {
					CT_numFmt			ct = (CT_numFmt)mainNodeList[i];
					ct.orgTblNo = i;
					SortedAddChild(ct, searchTable);
					if ( maxnumFmtId < ct.internalNumFmtId ) {
						maxnumFmtId = ct.internalNumFmtId;
					}
				}
			}
			if ( numFmtKey == null ) {
				return -1;
			}
			// A positive id is looked up by id alone through a probe object carrying just the key.
			// An id of 0 or below goes straight to matching by format text.
			if ( numFmtKey.numFmtId > 0 ) {
				CT_numFmt		target = new CT_numFmt();
				target.numFmtKey = numFmtKey;
				int				index = BinarySearch(target, SearchMode.FindOnly, searchTable);
				if ( index >= 0 ) {
					CT_numFmt		find = (CT_numFmt)searchTable[index];
					return find.orgTblNo;
				} else {
					// An id of 58 or above that is not found falls through to matching by format
					// text and may then be appended.
					if ( numFmtKey.numFmtId < 58 ) {
						// The builtin numFmt must exist.
						return -1;
					}
				}
			}
			// Without format text there is nothing to match or create, so the search fails.
			if ( numFmtKey.formatCode == null ) {
				return -1;
			}
			if ( numFmtKey.formatCode.Length <= 0 ) {
				return -1;
			}
			// Linear scan in document order that returns the first entry whose format text
			// matches. string.Compare here is case-sensitive and uses the current culture.
			for ( i=0; i<len; i++ ) {
				CT_numFmt			ct = (CT_numFmt)mainNodeList[i];
				if ( ct.formatCode.value != null ) {
					if ( string.Compare(ct.formatCode.value, numFmtKey.formatCode) == 0 ) {
						return i;
					}
				}
			}
			// No match exists, so a new numFmt is built with both attributes and parented under
			// this node.
			CT_numFmt				numFmt = new CT_numFmt();

			numFmt.numFmtId = new XlsxBaseAttr();
			numFmt.formatCode = new XlsxBaseAttr();

			numFmt.SetParent(this, "numFmt");

			numFmt.internalNumFmtId = -1;
			// If the text equals a builtin entry at indexes 1 to 58, that builtin id is reused
			// instead of allocating a custom one.
			for (int iii = 1; iii <= 58 /* MAX_buildintNumFmt*/; iii++) {
				if (CT_numFmt.BuiltinNumFmt[iii] != null) {
					if (string.Compare(CT_numFmt.BuiltinNumFmt[iii], numFmtKey.formatCode) == 0) {
						numFmt.internalNumFmtId = iii;
						break;
					}
				}
			}
			// Custom ids start at 176 when none has been seen; otherwise they take one above the
			// maximum. For example, existing ids 176 and 180 give maxnumFmtId 180, so the new
			// entry gets 181.
			if (numFmt.internalNumFmtId < 0) {
				if (maxnumFmtId < 0) {
					// The first custom numFmt id is 176
					maxnumFmtId = 176;
				} else {
					maxnumFmtId++;
				}
				numFmt.internalNumFmtId = maxnumFmtId;
			}
			numFmt.numFmtId.value = numFmt.internalNumFmtId.ToString();
			numFmt.formatCode.value = numFmtKey.formatCode;

			// len is the child count before the append, so it becomes both the new entry's
			// position and the return value.
			numFmt.orgTblNo = len;

			// Registers the attributes so they are emitted when the new element is written.
			numFmt.LearnAttribute("numFmtId", null, numFmt.numFmtId);
			numFmt.LearnAttribute("formatCode", null, numFmt.formatCode);

			// The key is updated so ChildCompare sorts the new entry by its assigned id when it
			// goes into searchTable.
			numFmt.numFmtKey.numFmtId = numFmt.internalNumFmtId;
			numFmt.numFmtKey.formatCode = numFmt.formatCode.value;

			// Marks the node modified so SetElementData refreshes count, which grows by one here.
			SetModify();
			AddChild(numFmt);
			SortedAddChild(numFmt, searchTable);
			return (len);
		}

		/// <summary>
		/// Orders by the subtraction of numFmtIds: negative, zero or positive. For example, 164
		/// against 176 gives -12, so 164 sorts first.
		/// </summary>
		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			CT_numFmt			ct1 = (CT_numFmt)item1;
			CT_numFmt			ct2 = (CT_numFmt)item2;
			return ( ct1.numFmtKey.numFmtId - ct2.numFmtKey.numFmtId );
		}
	}

	// <complexType name="CT_Fill">
	internal class CT_fill : XlsxBase
	{
		internal CT_gradientFill		gradientFill;
		internal CT_imageFill			imageFill;
		internal CT_patternFill			patternFill;

		/// <summary>
		/// Position of this fill in the parent's child list, set by CT_fills.SearchFillNo; -1 until
		/// then.
		/// </summary>
		internal int					orgTblNo = -1;
		/// <summary>
		/// Flat summary of the fill's pattern, image and gradient settings, built from the parsed
		/// tags and compared by Compare.
		/// </summary>
		internal FillKey				fillKey = new FillKey();

		// Constructor
		public CT_fill() { }

		public CT_fill(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing) {
			if ( !disposed ) {
				if( disposing ) {
					gradientFill = null;
					imageFill = null;
					patternFill = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Children are parsed first because the key below is derived from the child fields just
		/// filled.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "gradientFill":	GET_ELEMNTDATA_MACRO_CHILD_NODE(ref gradientFill, childNode); break;
						case "imageFill":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref imageFill, childNode); break;
						case "patternFill":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref patternFill, childNode); break;
						default:				AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}

			//== Tag to Key ==
			if ( patternFill != null ) {
				// Enumerated text becomes an index through ST_PatternType, and colors are taken
				// from the fgColor and bgColor children. Absent parts leave the key fields
				// untouched.
				if(XlsxBaseAttr.IsValid(patternFill.patternType))
					fillKey.attr.patternType = ST_PatternType.GetIndex(patternFill.patternType.value);

				if(patternFill.bgColor != null)
					fillKey.attr.bgcol = patternFill.bgColor.colorDefine;
				if(patternFill.fgColor != null)
					fillKey.attr.fgcol = patternFill.fgColor.colorDefine;
			}
			if ( imageFill != null ) {
				if(XlsxBaseAttr.IsValid(imageFill.texture))
					int.TryParse(imageFill.texture.value, out fillKey.attr.texture);
				if(XlsxBaseAttr.IsValid(imageFill.imageId))
					int.TryParse(imageFill.imageId.value, out fillKey.attr.imageId);
			}
			if ( gradientFill != null ) {
				if(XlsxBaseAttr.IsValid(gradientFill.type))
					fillKey.attr.gradientFillType = ST_GradientType.GetIndex(gradientFill.type.value);
				if(XlsxBaseAttr.IsValid(gradientFill.left))
					double.TryParse(gradientFill.left.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fillKey.attr.left);
				if(XlsxBaseAttr.IsValid(gradientFill.right))
					double.TryParse(gradientFill.right.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fillKey.attr.right);
				if(XlsxBaseAttr.IsValid(gradientFill.top))
					double.TryParse(gradientFill.top.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fillKey.attr.top);
				if(XlsxBaseAttr.IsValid(gradientFill.bottom))
					double.TryParse(gradientFill.bottom.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fillKey.attr.bottom);
				if(XlsxBaseAttr.IsValid(gradientFill.degree))
					double.TryParse(gradientFill.degree.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fillKey.attr.degree);
			}

			return true;
		}

		/// <summary>
		/// Builds a patternFill child from a FillDefine. patternType is written only when above 0,
		/// and each color only when its validFlgs is nonzero. The child is then appended to the
		/// node list so it is written out, and the fill is marked modified.
		/// </summary>
		internal CT_patternFill CreatePatternFill(FillDefine fillDefine)
		{
			CT_patternFill		ct = new CT_patternFill();

			ct.SetParent(this, "patternFill");

			if ( fillDefine.patternType > 0 ) {
				if ( ct.patternType == null ) {
					ct.patternType = new XlsxBaseAttr();
				}
				ct.patternType.value = ST_PatternType.GetName(fillDefine.patternType);
				ct.LearnAttribute("patternType", null, ct.patternType);
			}

			if ( fillDefine.fgcol.validFlgs != 0 ) {
				ct.fgColor = ct.CreateColor(fillDefine.fgcol, "fgColor");
			}
			if ( fillDefine.bgcol.validFlgs != 0 ) {
				ct.bgColor = ct.CreateColor(fillDefine.bgcol, "bgColor");
			}

			AppendDefaultNodeList(null, ct);

			SetModify();
			return ct;
		}

		/// <summary>
		/// Builds an imageFill child. imageId is written only when above 0, and texture only when
		/// nonzero, so a zero texture produces no attribute.
		/// </summary>
		internal CT_imageFill CreateImageFill(FillDefine fillDefine)
		{
			CT_imageFill		ct = new CT_imageFill();

			ct.SetParent(this, "imageFill");

			if ( fillDefine.imageId > 0 ) {
				if ( ct.imageId == null ) {
					ct.imageId = new XlsxBaseAttr();
				}
				ct.imageId.value = ( fillDefine.imageId ).ToString();
				ct.LearnAttribute("imageId", null, ct.imageId);
			}
			if ( fillDefine.texture != 0 ) {
				if ( ct.texture == null ) {
					ct.texture = new XlsxBaseAttr();
				}
				ct.texture.value = ( fillDefine.texture ).ToString();
				ct.LearnAttribute("texture", null, ct.texture);
			}
			AppendDefaultNodeList(null, ct);

			SetModify();
			return ct;
		}

		/// <summary>
		/// Builds a gradientFill child. The type and all four position attributes are written only
		/// when gradientFillType is above 0, and degree only when it is also nonzero.
		/// </summary>
		internal CT_gradientFill CreateGradientFill(FillDefine fillDefine)
		{
			CT_gradientFill		ct = new CT_gradientFill();

			ct.SetParent(this, "gradientFill");

			if ( fillDefine.gradientFillType > 0 ) {
				if ( ct.type == null ) {
					ct.type = new XlsxBaseAttr();
				}
				ct.type.value = ST_GradientType.GetName(fillDefine.gradientFillType);
				ct.LearnAttribute("type", null, ct.type);

				// The {0:f9} format gives nine decimals in the invariant culture. For example, 0.5
				// becomes "0.500000000".
				string				val = string.Format(CultureInfo.InvariantCulture, "{0:f9}", fillDefine.left);

				if ( ct.left == null ) {
					ct.left = new XlsxBaseAttr();
				}
				ct.left.value = val;
				ct.LearnAttribute("left", null, ct.left);

				val = string.Format(CultureInfo.InvariantCulture, "{0:f9}", fillDefine.right);
				if ( ct.right == null ) {
					ct.right = new XlsxBaseAttr();
				}
				ct.right.value = val;
				ct.LearnAttribute("right", null, ct.right);

				val = string.Format(CultureInfo.InvariantCulture, "{0:f9}", fillDefine.top);
				if ( ct.top == null ) {
					ct.top = new XlsxBaseAttr();
				}
				ct.top.value = val;
				ct.LearnAttribute("top", null, ct.top);

				val = string.Format(CultureInfo.InvariantCulture, "{0:f9}", fillDefine.bottom);
				if ( ct.bottom == null ) {
					ct.bottom = new XlsxBaseAttr();
				}
				ct.bottom.value = val;
				ct.LearnAttribute("bottom", null, ct.bottom);

				if ( fillDefine.degree != 0 ) {
					val = string.Format(CultureInfo.InvariantCulture, "{0:f9}", fillDefine.degree);
					if ( ct.degree == null ) {
						ct.degree = new XlsxBaseAttr();
					}
					ct.degree.value = val;
					ct.LearnAttribute("degree", null, ct.degree);
				}
			}
			AppendDefaultNodeList(null, ct);

			SetModify();
			return ct;
		}

		/// <summary>
		/// Tests equality rather than order. It returns 0 when the two colors and the nine other
		/// key fields all match, and 1 at the first difference, whichever item holds the larger
		/// value.
		/// </summary>
		internal static int Compare(CT_fill item1, CT_fill item2)
		{
			if ( ColorDefine.Compare(item1.fillKey.attr.bgcol, item2.fillKey.attr.bgcol) != 0 ) {
				return 1;
			}
			if ( ColorDefine.Compare(item1.fillKey.attr.fgcol, item2.fillKey.attr.fgcol) != 0 ) {
				return 1;
			}
			if ( item1.fillKey.attr.bottom != item2.fillKey.attr.bottom ) {
				return 1;
			}
			if ( item1.fillKey.attr.degree != item2.fillKey.attr.degree ) {
				return 1;
			}
			if ( item1.fillKey.attr.gradientFillType != item2.fillKey.attr.gradientFillType ) {
				return 1;
			}
			if ( item1.fillKey.attr.imageId != item2.fillKey.attr.imageId ) {
				return 1;
			}
			if ( item1.fillKey.attr.left != item2.fillKey.attr.left ) {
				return 1;
			}
			if ( item1.fillKey.attr.patternType != item2.fillKey.attr.patternType ) {
				return 1;
			}
			if ( item1.fillKey.attr.right != item2.fillKey.attr.right ) {
				return 1;
			}
			if ( item1.fillKey.attr.texture != item2.fillKey.attr.texture ) {
				return 1;
			}
			if ( item1.fillKey.attr.top != item2.fillKey.attr.top ) {
				return 1;
			}
			return 0;
		}
	}

	// <complexType name="CT_Fills">
	internal class CT_fills : XlsxBase
	{
		// <element name="fill" type="CT_Fill" minOccurs="0" maxOccurs="unbounded"/>

		// <attribute name="count" type="xsd:unsignedInt" use="optional"/>
		internal XlsxBaseAttr				count;

		/// <summary>
		/// Fills in ChildCompare order for BinarySearch, filled lazily by SearchFillNo; orgTblNo
		/// maps each entry back to its document position.
		/// </summary>
		internal List<XlsxBase>				searchTable = new List<XlsxBase>();

		// Constructor
		public CT_fills() { }

		public CT_fills(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Empties and drops the search table only on an explicit dispose; the base class is called
		/// in every case.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if ( !disposed ) {
				if( disposing ) {
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose( disposing );
		}


		/// <summary>
		/// Same pattern as the other parsers here: count and unknown attributes first, then fill
		/// children into the main list and other elements kept as-is. The first failed GetItem
		/// returns false.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// ATTRIBUTE
			{
				XlsxAttributeNodeMap	map = new XlsxAttributeNodeMap(node.node);
				int						i, len = map.length;
				XlsxAttribute			item;

				for(i = 0; i < len; i++) {
					if( !map.GetItem(i) ) {
						return false;
					}
					item = map.currentItem;
					switch(item.sName) {
					case "count":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, item); break;
					default:			LearnAttribute(item.sName, item.sValue); break;
					}
				}
			}
			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "fill":		GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_fill>(childNode); break;
						default:			AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// count is rebuilt from the child count only after a change, such as an appended fill.
		/// </summary>
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			if ( modify ) {
				if ( count == null ) {
					count = new XlsxBaseAttr();
				}
				count.value = GetMainChildCount().ToString();
			}
			return SetDefaultElementData(domParam, baseElement);
		}


		/// <summary>
		/// Returns the document-order position of the fill whose key matches, or appends a new fill
		/// and returns its position. A null key gives -1 once the table has been filled.
		/// </summary>
		internal int SearchFillNo(FillKey fillKey)
		{
			int							i, len;

			len = GetMainChildCount();
			// Each child gets orgTblNo equal to its position as the table is filled. This happens
			// when the table size differs from the child count, as on the first call.
			if ( len != searchTable.Count ) {
				for( i=0; i<len; i++ ) {
					CT_fill				ct = (CT_fill)mainNodeList[i];
					ct.orgTblNo = i;
					SortedAddChild(ct, searchTable);
				}
			}
			if ( fillKey == null ) {
				return -1;
			}
			// Probe object carrying only the key, used for the table search.
			CT_fill					target = new CT_fill();

			target.fillKey = fillKey;

			int						index = BinarySearch(target, SearchMode.FindOnly, searchTable);
			if ( index >= 0 ) {
				CT_fill				find = (CT_fill)searchTable[index];
				return find.orgTblNo;
			}
			// No match exists, so a real fill is built from the same key and parented as a fill
			// element.
			target = new CT_fill();

			target.fillKey = fillKey;
			target.SetParent(this, "fill");

			// One key can produce several children. A pattern child is made when patternType is
			// above 0, a gradient child when gradientFillType is above 0, and an image child when
			// imageId is above 0. For example, patternType 1 with the other two at 0 yields only a
			// patternFill.
			if( target.fillKey.attr.patternType > 0 ) {
				target.patternFill = target.CreatePatternFill(target.fillKey.attr);
			}

			if( target.fillKey.attr.gradientFillType > 0 ) {
				target.gradientFill = target.CreateGradientFill(target.fillKey.attr);
			}

			if( target.fillKey.attr.imageId > 0 ) {
				target.imageFill = target.CreateImageFill(target.fillKey.attr);
			}
			// The count before the append is the new fill's position and the value returned.
			target.orgTblNo = len;

			SetModify();
			AddChild(target);
			SortedAddChild(target, searchTable);

			return len;
		}

		/// <summary>
		/// Delegates to CT_fill.Compare, which gives 0 only for equal keys.
		/// </summary>
		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			CT_fill			ct1 = (CT_fill)item1;
			CT_fill			ct2 = (CT_fill)item2;
			return CT_fill.Compare(ct1, ct2);
		}
	}

	// <complexType name="CT_IndexedColors">
	internal class CT_indexedColors : XlsxBase
	{
		// <element name="rgbColor" type="ST_UnsignedIntHex" minOccurs="0" maxOccurs="unbounded"/>

		// Constructor
		public CT_indexedColors() { }

		public CT_indexedColors(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Each rgbColor element becomes a CT_rgbColor in the main child list; other elements are
		/// kept unchanged.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "rgbColor":	GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_rgbColor>(childNode); break;
						default:			AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}
	}

	// <complexType name="CT_MRUColors">
	internal class CT_mruColors : XlsxBase
	{
		// <element name="color" type="CT_Color" minOccurs="0" maxOccurs="unbounded"/>

		// Constructor
		public CT_mruColors() { }

		public CT_mruColors(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Each color element becomes a CT_color in the main child list; other elements are kept
		/// unchanged.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "color":		GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_color>(childNode); break;
						default:			AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}
	}

	// <complexType name="CT_Colors">
	internal class CT_colors : XlsxBase
	{
		// <element name="indexedColors" type="CT_IndexedColors" minOccurs="0" maxOccurs="1"/>
		// <element name="mruColors" type="CT_MRUColors" minOccurs="0" maxOccurs="1"/>
		// <element name="themeColors" type="CT_ThemeColors" minOccurs="0" maxOccurs="1"/>

		internal CT_indexedColors		indexedColors;
		internal CT_mruColors			mruColors;
		internal CT_themeColors			themeColors;

		// Constructor
		public CT_colors() { }

		public CT_colors(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Up to three child parts are stored in their own fields; any other element is kept for
		/// write-back.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "indexedColors":	GET_ELEMNTDATA_MACRO_CHILD_NODE(ref indexedColors, childNode); break;
						case "mruColors":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref mruColors, childNode); break;
						case "themeColors":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref themeColors, childNode); break;
						default:				AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}
	}

	// <complexType name="CT_Alignment">
	internal class CT_alignment : XlsxBase
	{
		// <attribute name="horizontal" type="ST_HorizontalAlignment" default="general" use="optional"/>
		// <attribute name="indent" type="xsd:unsignedInt" default="0" use="optional"/>
		// <attribute name="justifyLastLine" type="xsd:boolean" default="0" use="optional"/>
		// <attribute name="mergeCell" type="xsd:boolean" default="0" use="optional"/>
		// <attribute name="readingOrder" type="xsd:unsignedInt" default="0" use="optional"/>
		// <attribute name="relativeIndent" type="xsd:int" default="0" use="optional"/> Excel 2010 or later.
		// <attribute name="shrinkToFit" type="xsd:boolean" default="0" use="optional"/>
		// <attribute name="textRotation" type="xsd:unsignedInt" default="0" use="optional"/>
		// <attribute name="vertical" type="ST_VerticalAlignment" default="bottom" use="optional"/>
		// <attribute name="wrapText" type="xsd:boolean" default="0" use="optional"/>

		internal XlsxBaseAttr			horizontal;
		internal XlsxBaseAttr			indent;
		internal XlsxBaseAttr			justifyLastLine;
		internal XlsxBaseAttr			mergeCell;
		internal XlsxBaseAttr			readingOrder;
		internal XlsxBaseAttr			relativeIndent;
		internal XlsxBaseAttr			shrinkToFit;
		internal XlsxBaseAttr			textRotation;
		internal XlsxBaseAttr			vertical;
		internal XlsxBaseAttr			wrapText;

		/// <summary>
		/// Numeric form of the ten attributes. TagToKey fills it from the tags after parsing, and
		/// KeyToTag writes it back into them.
		/// </summary>
		internal AlignmentKey			alignmentKey = new AlignmentKey();

		// Constructor
		public CT_alignment() { }

		public CT_alignment(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Reads the ten known attributes into fields and learns the rest, then derives
		/// alignmentKey from the fields just read.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// ATTRIBUTE
			{
				XlsxAttributeNodeMap	map = new XlsxAttributeNodeMap(node.node);
				int						i, len = map.length;
				XlsxAttribute			item;

				for(i = 0; i < len; i++) {
					if( !map.GetItem(i) ) {
						return false;
					}
					item = map.currentItem;
					switch(item.sName) {
					case "horizontal":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref horizontal, item); break;
					case "indent":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref indent, item); break;
					case "justifyLastLine":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref justifyLastLine, item); break;
					case "mergeCell":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref mergeCell, item); break;
					case "readingOrder":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref readingOrder, item); break;
					case "relativeIndent":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref relativeIndent, item); break;
					case "shrinkToFit":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref shrinkToFit, item); break;
					case "textRotation":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref textRotation, item); break;
					case "vertical":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref vertical, item); break;
					case "wrapText":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref wrapText, item); break;
					default:				LearnAttribute(item.sName, item.sValue); break;
					}
				}
			}
			//== Tag to Key ==
			TagToKey();
			return true;
		}

		/// <summary>
		/// The flags become 1 whenever the attribute is present, unless its text is "0" or
		/// "false", which gives 0.
		/// </summary>
		internal void TagToKey()
		{
			// Enumerated values become indexes, and numbers go through int.TryParse, which gives 0
			// for bad text. An absent attribute leaves its key field as it was.
			if(XlsxBaseAttr.IsValid(horizontal))
				alignmentKey.horizontal = ST_HorizontalAlignment.GetIndex(horizontal.value);
			if(XlsxBaseAttr.IsValid(vertical))
				alignmentKey.vertical = ST_VerticalAlignment.GetIndex(vertical.value);
			if(XlsxBaseAttr.IsValid(indent))
				int.TryParse(indent.value, out alignmentKey.indent);
			if(XlsxBaseAttr.IsValid(textRotation))
				int.TryParse(textRotation.value, out alignmentKey.textRotation);
			if(XlsxBaseAttr.IsValid(wrapText))
				alignmentKey.wrapText = (wrapText.value == "0" || wrapText.value == "false") ? 0 : 1;
			if(XlsxBaseAttr.IsValid(shrinkToFit))
				alignmentKey.shrinkToFit = (shrinkToFit.value == "0" || shrinkToFit.value == "false") ? 0 : 1;
			if(XlsxBaseAttr.IsValid(mergeCell))
				alignmentKey.mergeCell = (mergeCell.value == "0" || mergeCell.value == "false") ? 0 : 1;
			if(XlsxBaseAttr.IsValid(readingOrder))
				int.TryParse(readingOrder.value, out alignmentKey.readingOrder);
			if(XlsxBaseAttr.IsValid(justifyLastLine))
				alignmentKey.justifyLastLine = (justifyLastLine.value == "0" || justifyLastLine.value == "false") ? 0 : 1;
			if(XlsxBaseAttr.IsValid(relativeIndent))
				int.TryParse(relativeIndent.value, out alignmentKey.relativeIndent);
		}

		/// <summary>
		/// Makes sure all ten attribute objects exist, then writes each from the key. A value of 0
		/// or below gives an empty string, and nonzero flags become "1". For example, indent 2
		/// gives "2", wrapText 5 gives "1", and textRotation 0 gives "".
		/// </summary>
		internal void KeyToTag()
		{
			if(horizontal == null) {
				horizontal = new XlsxBaseAttr();
			}
			if(vertical == null) {
				vertical = new XlsxBaseAttr();
			}
			if(indent == null) {
				indent = new XlsxBaseAttr();
			}
			if(textRotation == null) {
				textRotation = new XlsxBaseAttr();
			}
			if(wrapText == null) {
				wrapText = new XlsxBaseAttr();
			}
			if(shrinkToFit == null) {
				shrinkToFit = new XlsxBaseAttr();
			}
			if(mergeCell == null) {
				mergeCell = new XlsxBaseAttr();
			}
			if(readingOrder == null) {
				readingOrder = new XlsxBaseAttr();
			}
			if(justifyLastLine == null) {
				justifyLastLine = new XlsxBaseAttr();
			}
			if(relativeIndent == null) {
				relativeIndent = new XlsxBaseAttr();
			}
			horizontal.value = alignmentKey.horizontal > 0 ? ST_HorizontalAlignment.GetName(alignmentKey.horizontal) : "";
			vertical.value = alignmentKey.vertical > 0 ? ST_VerticalAlignment.GetName(alignmentKey.vertical) : "";
			indent.value = alignmentKey.indent > 0 ? (alignmentKey.indent).ToString() : "";
			textRotation.value = alignmentKey.textRotation > 0 ? (alignmentKey.textRotation).ToString() : "";
			wrapText.value = alignmentKey.wrapText != 0 ? "1" : "";
			shrinkToFit.value = alignmentKey.shrinkToFit != 0 ? "1" : "";
			mergeCell.value = alignmentKey.mergeCell != 0 ? "1" : "";
			readingOrder.value = alignmentKey.readingOrder > 0 ? (alignmentKey.readingOrder).ToString() : "";
			justifyLastLine.value = alignmentKey.justifyLastLine != 0 ? "1" : "";
			relativeIndent.value = alignmentKey.relativeIndent > 0 ? (alignmentKey.relativeIndent).ToString() : "";

			// Registration happens after every value is set, so each attribute is judged by its
			// final text.
			LearnAttribute("horizontal", null, horizontal, true);	// Create only if there is an attribute
			LearnAttribute("vertical", null, vertical, true);
			LearnAttribute("indent", null, indent, true);
			LearnAttribute("textRotation", null, textRotation, true);
			LearnAttribute("wrapText", null, wrapText, true);
			LearnAttribute("shrinkToFit", null, shrinkToFit, true);
			LearnAttribute("readingOrder", null, readingOrder, true);
			LearnAttribute("mergeCell", null, mergeCell, true);
			LearnAttribute("justifyLastLine", null, justifyLastLine, true);
			LearnAttribute("relativeIndent", null, relativeIndent, true);
		}
	}

	// <complexType name="CT_Dxf">
	internal class CT_dxf : XlsxBase
	{
		// <element name="alignment" type="CT_Alignment" minOccurs="0" maxOccurs="1"/>
		// <element name="border" type="CT_Border" minOccurs="0" maxOccurs="1"/>
		// <element name="fill" type="CT_Fill" minOccurs="0" maxOccurs="1"/>
		// <element name="font" type="CT_Font" minOccurs="0" maxOccurs="1"/>
		// <element name="numFmt" type="CT_NumFmt" minOccurs="0" maxOccurs="1"/>
		// <element name="protection" type="CT_Protection" minOccurs="0" maxOccurs="1"/>

		internal CT_alignment			alignment;
		internal CT_border				border;
		internal CT_fill				fill;
		internal CT_font				font;
		internal CT_numFmt				numFmt;
		internal CT_protection			protection;

		// Constructor
		public CT_dxf() { }

		public CT_dxf(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// Drops the child references only on an explicit dispose; the base class is called in
		/// every case.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if ( !disposed ) {
				if( disposing ) {
					alignment = null;
					border = null;
					fill = null;
					font = null;
					numFmt = null;
					protection = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Each of the six known children is read into its own field; other elements are kept for
		/// write-back.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						case "alignment":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref alignment, childNode); break;
						case "border":			GET_ELEMNTDATA_MACRO_CHILD_NODE(ref border, childNode); break;
						case "fill":			GET_ELEMNTDATA_MACRO_CHILD_NODE(ref fill, childNode); break;
						case "font":			GET_ELEMNTDATA_MACRO_CHILD_NODE(ref font, childNode); break;
						case "numFmt":			GET_ELEMNTDATA_MACRO_CHILD_NODE(ref numFmt, childNode); break;
						case "protection":		GET_ELEMNTDATA_MACRO_CHILD_NODE(ref protection, childNode); break;
						default:				AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}
	}

	// <complexType name="CT_Dxfs">
	internal class CT_dxfs : XlsxBase
	{
		// <element name="dxf" type="CT_Dxf" minOccurs="0" maxOccurs="unbounded"/>

		// <attribute name="count" type="xsd:unsignedInt" use="optional"/>
		internal XlsxBaseAttr				count;

		internal CT_dxf						dxf;

		// Constructor
		public CT_dxfs() { }

		public CT_dxfs(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing) {
			if ( !disposed ) {
				if( disposing ) {
					dxf = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Reads count and learns other attributes, then puts each dxf child in the main child
		/// list. The first failed GetItem returns false.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			// ATTRIBUTE
			{
				XlsxAttributeNodeMap	map = new XlsxAttributeNodeMap(node.node);
				int						i, len = map.length;
				XlsxAttribute			item;

				for(i = 0; i < len; i++) {
					if( !map.GetItem(i) ) {
						return false;
					}
					item = map.currentItem;
					switch(item.sName) {
					case "count":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, item); break;
					default:			LearnAttribute(item.sName, item.sValue); break;
					}
				}
			}
			// CHILD
			{
				XlsxNodeList			childNodeList = new XlsxNodeList((XmlElement)node.node);
				int						i, len = childNodeList.length;
				XlsxNode				childNode;

				for(i = 0; i < len; i++) {
					if( !childNodeList.GetItem(i) ) {
						return false;
					}
					if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
						childNode = childNodeList.currentItem;
						switch(childNode.sName) {
						// Each dxf becomes a CT_dxf in the main child list, in document order.
						case "dxf":		GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_dxf>(childNode); break;
						default:		AppendDefaultNodeList(childNode); break;
						}
					}
				}
			}
			return true;
		}
	}
}
