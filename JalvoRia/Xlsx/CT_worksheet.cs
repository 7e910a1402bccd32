/*
 * Holds the worksheet part of a spreadsheet package as one typed field per recognised top-level
 * child element, and reads it either from an XML node tree or by streaming from an XmlReader. When
 * the entry supplies an open reader, sheetData is always built from that entry, while the other
 * children are parsed through the generic child macros. The setter methods create a missing child
 * element on demand and insert it into the default node list next to a sibling found by name. They
 * then fill its attributes, substituting defaults for values never set, and mark the object
 * modified. Both SetElementData overloads write nothing unless the object is modified, and the
 * getters return false when the element they read is absent.
 */
using System.Globalization;

using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Worksheet element whose fields mirror its child elements; unrecognised children are kept
	/// only in the default node list, so they are carried without a typed field.
	/// </summary>
	internal class CT_worksheet : XlsxBase
	{
		//member
		internal CT_sheetData sheetData = null;

		internal CT_dimension dimension = null;

		internal CT_sheetViews sheetViews = null;

		internal CT_sheetFormatPr sheetFormatPr = null;

		internal CT_cols cols = null;

		internal CT_phoneticPr phoneticPr = null;

		internal CT_printOptions printOptions = null;

		internal CT_pageMargins pageMargins = null;

		internal CT_pageSetup pageSetup = null;

		internal CT_headerFooter headerFooter = null;

		internal CT_drawing drawing = null;

		internal CT_mergeCells mergeCells = null;

		internal CT_colBreaks colBreaks = null;

		/// <summary>
		/// Row breaks reuse the column-break type; the rowBreakMode flag, set after parsing and on
		/// creation, is what distinguishes them.
		/// </summary>
		internal CT_colBreaks rowBreaks = null;

		internal CT_sheetProtection sheetProtection = null;

		internal CT_hyperlinks hyperlinks = null;

		internal CT_extLst extLst = null;

		internal CT_controls controls = null;

		/// <summary>
		/// Filled from either the prefixed "mc:AlternateContent" element or an unprefixed
		/// "AlternateContent" element.
		/// </summary>
		internal CT_AlternateContent alternateContent = null;

		internal CT_SHEET_autoFilter autoFilter = null;

		//helper member
		internal int ownSheetIndex = -1;

		internal XlsxBookData xlsxBookData = null;

		internal XlsxSheetData xlsxSheetData = null;

		//constructor
		public CT_worksheet()
		{
		}

		/// <summary>
		/// DOM-based constructor: attaches the parent first, then parses the node, passing entry so
		/// sheetData can be streamed instead.
		/// </summary>
		public CT_worksheet(XlsxNode node, XlsxBase p, XmlsEntry entry)
		{
			this.SetParent(p, null);

			this.GetElementData(node, entry);
		}

		/// <summary>
		/// Streaming constructor: reads everything from entry.xlsxXml.reader, which must already be
		/// positioned on the worksheet element.
		/// </summary>
		public CT_worksheet(XlsxBase p, XmlsEntry entry)
		{
			this.SetParent(p, null);

			this.GetElementData(entry);
		}

		//destructor
		protected override void  Dispose(bool disposing)
		{
			// A second Dispose call skips the cleanup but still reaches base.Dispose below.
			if (this.disposed == false)
			{
				if (disposing == true)
				{
					if (this.sheetData != null)
					{
						this.sheetData.Dispose();
						this.sheetData = null;
					}
					//
					this.dimension = null;
					this.sheetViews = null;
					this.sheetFormatPr = null;
					this.cols = null;
					this.phoneticPr = null;
					this.printOptions = null;
					this.pageMargins = null;
					this.pageSetup = null;
					this.headerFooter = null;
					this.drawing = null;
					this.mergeCells = null;
					this.colBreaks = null;
					this.rowBreaks = null;
					this.sheetProtection = null;
					this.hyperlinks = null;
					this.extLst = null;
					this.controls = null;
					this.alternateContent = null;
					this.autoFilter = null;
				}
			}
			// Runs on every call, whether or not this instance was already disposed.
			base.Dispose(disposing);
		}

		//get element data
		internal bool GetElementData(XlsxNode node, XmlsEntry entry)
		{
			//
			this.SetOriginalNodeName(node);

			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			int length = attrs.length;
			for (int i = 0; i < length; i++)
			{
				if (attrs.GetItem(i) == false)
				{
					return false;
				}
				base.LearnAttribute(attrs.currentItem.sName, attrs.currentItem.sValue, null, false, -1);
			}

			//
			bool flagReadSheet = (entry != null && entry.xlsxXml.reader != null) ? true : false;


			//
			XlsxNodeList childs = new XlsxNodeList(node.node as XmlElement);

			length = childs.length;
			for (int i = 0; i < length; i++)
			{
				if (childs.GetItem(i, false) == false)
					return false;
				if (childs.currentItem.nodeType != XmlNodeType.Element)
					continue;
				//
				XlsxNode item = childs.currentItem;
				
				// Checked before the switch, so the "sheetData" case inside it only runs when no
				// reader is available.
				if (flagReadSheet == true && string.Compare("sheetData", item.sName) == 0)
				{
					this.sheetData = new CT_sheetData(entry, this);
					// The DOM node is still registered in the default node list, paired with the
					// new object, which keeps its slot among the siblings.
					this.AppendDefaultNodeList(item, this.sheetData);
					continue;
				}
				switch(item.sName)
				{
					case "sheetData":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheetData>(ref this.sheetData, item);
						break;
					case "dimension":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_dimension>(ref this.dimension, item);
						break;
					case "sheetViews":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheetViews>(ref this.sheetViews, item);
						break;
					case "sheetFormatPr":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheetFormatPr>(ref this.sheetFormatPr, item);
						break;
					case "cols":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cols>(ref this.cols, item);
						break;
					case "phoneticPr":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_phoneticPr>(ref this.phoneticPr, item);
						break;
					case "printOptions":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_printOptions>(ref this.printOptions, item);
						break;
					case "pageMargins":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_pageMargins>(ref this.pageMargins, item);
						break;
					case "pageSetup":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_pageSetup>(ref this.pageSetup, item);
						break;
					case "headerFooter":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headerFooter>(ref this.headerFooter, item);
						break;
					case "drawing":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_drawing>(ref this.drawing, item);
						break;
					case "mergeCells":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_mergeCells>(ref this.mergeCells, item);
						break;
					case "colBreaks":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_colBreaks>(ref this.colBreaks, item);
						break;
					case "rowBreaks":
						// Parsed with the column-break type like colBreaks; rowBreakMode is set
						// once the loop ends.
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_colBreaks>(ref this.rowBreaks, item);
						break;
					case "hyperlinks":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_hyperlinks>(ref this.hyperlinks, item);
						break;
					case "extLst":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_extLst>(ref this.extLst, item);
						break;
					case "controls":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_controls>(ref this.controls, item);
						break;
					case "mc:AlternateContent":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref this.alternateContent, item);
						break;
					case "autoFilter":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_SHEET_autoFilter>(ref this.autoFilter, item);
						break;
					// Any other element is first offered to the AlternateContent matcher; if that
					// declines, the element is kept as an untyped entry in the default node list.
					default:
						if (!this.GET_ELEMNTDATA_MACRO_CHILD_NODE2<CT_AlternateContent>(ref this.alternateContent, "AlternateContent", childs))
						{
							this.AppendDefaultNodeList(item, null);
						}
						break;
				}
			}

			//
			if (this.rowBreaks != null)
				this.rowBreaks.rowBreakMode = true;

			return true;
		}
		//get element data from reader
		internal bool GetElementData(XmlsEntry entry)
		{
			XmlReader reader = entry.xlsxXml.reader;

			//
			this.SetOriginalNodeName(reader);

			if (reader.HasAttributes == true)
			{
				int length = reader.AttributeCount;
				for (int i = 0; i < length; i++)
				{
					// Attributes are read by index; MoveToElement afterwards returns the reader to
					// the element so the following Read steps into its children.
					reader.MoveToAttribute(i);
					
					base.LearnAttribute(reader.Name, reader.Value, null, false, -1);
				}
				reader.MoveToElement();
			}

			while(reader.Read() == true)
			{
				if (reader.NodeType == XmlNodeType.EndElement)
					break;
				if (reader.NodeType != XmlNodeType.Element)
					continue;
				
				switch (reader.Name)
				{
					case "sheetData":
						// Unlike the DOM path, sheetData is always built from the entry here,
						// without checking for a reader.
						this.sheetData = new CT_sheetData(entry, this);
						this.AppendDefaultNodeListXml(reader, this.sheetData);
						break;
					case "dimension":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_dimension>(ref this.dimension, reader);
						break;
					case "sheetViews":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheetViews>(ref this.sheetViews, reader);
						break;
					case "sheetFormatPr":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheetFormatPr>(ref this.sheetFormatPr, reader);
						break;
					case "cols":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cols>(ref this.cols, reader);
						break;
					case "phoneticPr":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_phoneticPr>(ref this.phoneticPr, reader);
						break;
					case "printOptions":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_printOptions>(ref this.printOptions, reader);
						break;
					case "pageMargins":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_pageMargins>(ref this.pageMargins, reader);
						break;
					case "pageSetup":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_pageSetup>(ref this.pageSetup, reader);
						break;
					case "headerFooter":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headerFooter>(ref this.headerFooter, reader);
						break;
					case "drawing":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_drawing>(ref this.drawing, reader);
						break;
					case "mergeCells":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_mergeCells>(ref this.mergeCells, reader);
						break;
					case "colBreaks":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_colBreaks>(ref this.colBreaks, reader);
						break;
					case "rowBreaks":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_colBreaks>(ref this.rowBreaks, reader);
						break;
					case "hyperlinks":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_hyperlinks>(ref this.hyperlinks, reader);
						break;
					case "extLst":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_extLst>(ref this.extLst, reader);
						break;
					case "controls":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_controls>(ref this.controls, reader);
						break;
					case "mc:AlternateContent":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref this.alternateContent, reader);
						break;
					case "autoFilter":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_SHEET_autoFilter>(ref this.autoFilter, reader);
						break;
					// Unprefixed AlternateContent goes to the same field as the prefixed form; if
					// both appear, the later one is what remains.
					case "AlternateContent":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_AlternateContent>(ref this.alternateContent, reader);
						break;
					default:
						this.AppendDefaultNodeListXml(reader, null);
						break;
				}
			}
			//
			if (this.rowBreaks != null)
				this.rowBreaks.rowBreakMode = true;

			// The reader is closed here, so neither the caller nor a later call can read from it
			// again.
			reader.Close();

			//
			return true;
		}

		//set element data
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			if (this.modify == false)
			{
				return true;
			}

			XlsxNodeList childs = new XlsxNodeList(domParam.root as XmlElement);
			childs.RemoveChild(null);

			return base.SetDefaultElementData(domParam, baseElement);
		}

		/// <summary>
		/// Streaming writer: the four children refreshed here (column breaks, row breaks, merge
		/// cells, header/footer) are the ones the setters in this class change, so they are brought
		/// up to date before the default writer emits the sheet.
		/// </summary>
		internal bool SetElementData(XmlsEntry entry, XlsxXml xml, string namespaceURI)
		{
			if (this.modify == false)
			{
				return true;
			}

			if (this.colBreaks != null) this.colBreaks.SetElementData(new DOMPARAM(), null);
			if (this.rowBreaks != null) this.rowBreaks.SetElementData(new DOMPARAM(), null);
			if (this.mergeCells != null) this.mergeCells.SetElementData(new DOMPARAM(), null);
			if (this.headerFooter != null) this.headerFooter.SetElementData(new DOMPARAM(), null);

			return base.SetDefaultElementData(entry, xml, namespaceURI);
		}

		//column
		internal CT_col SelectColumn(int rx)
		{
			if (this.cols == null)
			{
				return null;
			}
			
			return this.cols.SelectColumn(rx);
		}

		/// <summary>
		/// Creates cols on first use and positions it by the index of sheetData in the default node
		/// list, then lets cols create or update the column described by columnKey.
		/// </summary>
		internal CT_col CreateColumn(ColumnKey columnKey)
		{
			if (this.cols == null)
			{
				this.cols = new CT_cols();
				this.cols.SetParent(this, "cols");

				this.AppendDefaultNodeList(null, this.cols, this.SearchDefaultNodeList("sheetData"));
			}
			if (this.cols == null)
				return null;
			
			return this.cols.CreateColumn(columnKey);
		}

		//merge
		internal bool SetMergeCell(int sx, int sy, int ex, int ey, bool deleteThisData)
		{
			if (this.mergeCells == null)
			{
				this.mergeCells = new CT_mergeCells();
				this.mergeCells.count = new XlsxBaseAttr();
				this.mergeCells.SetParent(this, "mergeCells");

				this.mergeCells.count.value = "1";
				this.mergeCells.LearnAttribute("count", null, this.mergeCells.count, false, -1);

				this.AppendDefaultNodeList(null, this.mergeCells, this.SearchDefaultNodeList("phoneticPr"));
			}
			if (this.mergeCells == null)
				return false;

			return this.mergeCells.SetMergeCell(sx, sy, ex, ey, deleteThisData);
		}

		//break
		internal bool SetColBreak(int sx, bool deleteThisData)
		{
			// For a sheet with no breaks, SetColBreak(5, false) first runs SetRowBreak(0, false),
			// which also calls SetBreak(0, false) on the new row breaks, and only then creates
			// colBreaks anchored on rowBreaks.
			if (this.colBreaks == null)
			{
				// create "rowBreak" too so the XML will allow a new "colBreak"
				if (this.rowBreaks == null)
				{
					this.SetRowBreak(0, false);
				}

				this.colBreaks = new CT_colBreaks();
				this.colBreaks.count = new XlsxBaseAttr();
				this.colBreaks.manualBreakCount = new XlsxBaseAttr();
				this.colBreaks.SetParent(this, "colBreaks");

				this.colBreaks.count.value = "1";
				this.colBreaks.manualBreakCount.value = "1";
				this.colBreaks.LearnAttribute("count", null, this.colBreaks.count, false, -1);
				this.colBreaks.LearnAttribute("manualBreakCount", null, this.colBreaks.manualBreakCount, false, -1);

				// Both counters start at "1", and the trailing true is passed so the insert is
				// made relative to rowBreaks' index.
				this.AppendDefaultNodeList(null, this.colBreaks, this.SearchDefaultNodeList("rowBreaks"), true);
			}
			if (this.colBreaks == null)
				return false;

			return this.colBreaks.SetBreak(sx, deleteThisData);
		}

		/// <summary>
		/// Creates rowBreaks on first use with count and manualBreakCount set to "1" and row mode
		/// on, then records or removes the break at row sy.
		/// </summary>
		internal bool SetRowBreak(int sy, bool deleteThisData)
		{
			if (this.rowBreaks == null)
			{
				this.rowBreaks = new CT_colBreaks();
				this.rowBreaks.count = new XlsxBaseAttr();
				this.rowBreaks.manualBreakCount = new XlsxBaseAttr();
				this.rowBreaks.SetParent(this, "rowBreaks");
				this.rowBreaks.rowBreakMode = true;
				
				this.rowBreaks.count.value = "1";
				this.rowBreaks.manualBreakCount.value = "1";
				this.rowBreaks.LearnAttribute("count", null, this.rowBreaks.count, false, -1);
				this.rowBreaks.LearnAttribute("manualBreakCount", null, this.rowBreaks.manualBreakCount, false, -1);

				// The insertion anchor falls back from colBreaks to ignoredErrors to drawing; if
				// none exists, -1 is passed on as the index.
				int i = this.SearchDefaultNodeList("colBreaks");
				if (i == -1)
					i = this.SearchDefaultNodeList("ignoredErrors");
				if (i == -1)
					i = this.SearchDefaultNodeList("drawing");

				this.AppendDefaultNodeList(null, this.rowBreaks, i);
			}
			if (this.rowBreaks == null)
				return false;

			return this.rowBreaks.SetBreak(sy, deleteThisData);
		}

		//format
		internal bool GetColWidth(int sx, ref double colWidth)
		{
			if (this.cols == null)
				return false;

			CT_col col = this.cols.SelectColumn(sx);
			if (col == null)
				return false;

			if (XlsxBaseAttr.IsValid(col.width))
			{
				if (XlsxBaseAttr.IsValid(col.hidden))
				{
					colWidth = 0;
				}
				else
				{
					// If the width text fails to parse, TryParse leaves colWidth at 0 and the
					// method still returns true.
					double.TryParse(col.width.value, NumberStyles.Float, CultureInfo.InvariantCulture, out colWidth);
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Column indexes are zero-based in 0..16383; for example, SetColWidth(3, 12.5) builds a
		/// key with min = max = 3 and width 12.5.
		/// </summary>
		internal bool SetColWidth(int sx, double colWidth)
		{
			if (colWidth < 0d)
				return false;

			if (sx < 0 || sx > 16383)
				return false;

			//
			ColumnKey ck = new ColumnKey();
			ck.min = sx;
			ck.max = sx;
			ck.width = colWidth;

			CT_col column = this.CreateColumn(ck);

			if (column == null)
				return false;

			return true;
		}

		/// <summary>
		/// Returns -1 when there is no cols element, no matching column, or no style attribute; a
		/// style text that does not parse yields 0.
		/// </summary>
		internal int GetColXfNo(int sx)
		{
			if (this.cols == null)
				return -1;

			CT_col col = this.cols.SelectColumn(sx);
			if (col == null || col.style == null)
				return -1;

			int no = 0;
			int.TryParse(col.style.value, out no);
			return no;
		}

		/// <summary>
		/// A negative argument keeps the current value; any value still unset afterwards gets its
		/// default, so SetPageMargins(-1, 0.5, -1, -1, -1, -1) on a new element gives left "0.7874"
		/// and right "0.5".
		/// </summary>
		internal bool SetPageMargins(double left, double right, double top, double bottom, double header, double footer)
		{
			if (this.pageMargins == null)
			{
				this.pageMargins = new CT_pageMargins();
				this.pageMargins.SetParent(this, "pageMargins");

				this.AppendDefaultNodeList(null, this.pageMargins, this.SearchDefaultNodeList("phoneticPr"), true);
			}
			if (this.pageMargins.left == null)
				this.pageMargins.left = new XlsxBaseAttr();
			if (this.pageMargins.right == null)
				this.pageMargins.right = new XlsxBaseAttr();
			if (this.pageMargins.top == null)
				this.pageMargins.top = new XlsxBaseAttr();
			if (this.pageMargins.bottom == null)
				this.pageMargins.bottom = new XlsxBaseAttr();
			if (this.pageMargins.header == null)
				this.pageMargins.header = new XlsxBaseAttr();
			if (this.pageMargins.footer == null)
				this.pageMargins.footer = new XlsxBaseAttr();

			if (left >= 0) this.pageMargins.left.value = left.ToString(CultureInfo.InvariantCulture);
			if (right >= 0) this.pageMargins.right.value = right.ToString(CultureInfo.InvariantCulture);
			if (top >= 0) this.pageMargins.top.value = top.ToString(CultureInfo.InvariantCulture);
			if (bottom >= 0) this.pageMargins.bottom.value = bottom.ToString(CultureInfo.InvariantCulture);
			if (header >= 0) this.pageMargins.header.value = header.ToString(CultureInfo.InvariantCulture);
			if (footer >= 0) this.pageMargins.footer.value = footer.ToString(CultureInfo.InvariantCulture);


			// 標準ページ余白を指定する
			if (this.pageMargins.left.value == null) this.pageMargins.left.value = "0.7874";
			if (this.pageMargins.right.value == null) this.pageMargins.right.value = "0.7874";
			if (this.pageMargins.top.value == null) this.pageMargins.top.value = "0.98425";
			if (this.pageMargins.bottom.value == null) this.pageMargins.bottom.value = "0.98425";
			if (this.pageMargins.header.value == null) this.pageMargins.header.value = "0.3";
			if (this.pageMargins.footer.value == null) this.pageMargins.footer.value = "0.3";
			
			//
			int length = this.pageMargins.attributeList.Count;
			for (int i = 0; i < length; i++)
				this.pageMargins.attributeList[i] = null;
			this.pageMargins.attributeList.Clear();

			//
			this.pageMargins.LearnAttribute("left", null, this.pageMargins.left, false, -1);
			this.pageMargins.LearnAttribute("right", null, this.pageMargins.right, false, -1);
			this.pageMargins.LearnAttribute("top", null, this.pageMargins.top, false, -1);
			this.pageMargins.LearnAttribute("bottom", null, this.pageMargins.bottom, false, -1);
			this.pageMargins.LearnAttribute("header", null, this.pageMargins.header, false, -1);
			this.pageMargins.LearnAttribute("footer", null, this.pageMargins.footer, false, -1);

			//
			this.SetModify();

			//
			return true;
		}

		/// <summary>
		/// All six outputs are zeroed first; false means only that the element is missing, and each
		/// value stays 0 when its attribute is invalid or fails to parse.
		/// </summary>
		internal bool GetPageMargins(ref double left, ref double right, ref double top, ref double bottom, ref double header, ref double footer)
		{
			left = 0;
			right = 0;
			top = 0;
			bottom = 0;
			header = 0;
			footer = 0;

			if (this.pageMargins == null)
				return false;

			if (XlsxBaseAttr.IsValid(this.pageMargins.left))
			{
				double.TryParse(this.pageMargins.left.value, NumberStyles.Float, CultureInfo.InvariantCulture, out left);
			}
			if (XlsxBaseAttr.IsValid(this.pageMargins.right))
			{
				double.TryParse(this.pageMargins.right.value, NumberStyles.Float, CultureInfo.InvariantCulture, out right);
			}
			if (XlsxBaseAttr.IsValid(this.pageMargins.top))
			{
				double.TryParse(this.pageMargins.top.value, NumberStyles.Float, CultureInfo.InvariantCulture, out top);
			}
			if (XlsxBaseAttr.IsValid(this.pageMargins.bottom))
			{
				double.TryParse(this.pageMargins.bottom.value, NumberStyles.Float, CultureInfo.InvariantCulture, out bottom);
			}
			if (XlsxBaseAttr.IsValid(this.pageMargins.header))
			{
				double.TryParse(this.pageMargins.header.value, NumberStyles.Float, CultureInfo.InvariantCulture, out header);
			}
			if (XlsxBaseAttr.IsValid(this.pageMargins.footer))
			{
				double.TryParse(this.pageMargins.footer.value, NumberStyles.Float, CultureInfo.InvariantCulture, out footer);
			}
			return true;
		}

		/// <summary>
		/// A negative argument leaves that setting unchanged; pageOrder 0 writes an empty string,
		/// any other non-negative value writes "overThenDown", and orientation is converted through
		/// ST_Orientation.GetName.
		/// </summary>
		internal bool SetPageSetup(int paperSize, int scale, int orientation, int pageOrder)
		{
			if (this.pageSetup == null)
			{
				this.pageSetup = new CT_pageSetup();
				this.pageSetup.SetParent(this, "pageSetup");

				// Created on first use and positioned by the index of pageMargins, with the
				// trailing flag set.
				this.AppendDefaultNodeList(null, this.pageSetup, this.SearchDefaultNodeList("pageMargins"), true);
			}
			if (this.pageSetup.paperSize == null)
				this.pageSetup.paperSize = new XlsxBaseAttr();
			if (this.pageSetup.scale == null)
				this.pageSetup.scale = new XlsxBaseAttr();
			if (this.pageSetup.orientation == null)
				this.pageSetup.orientation = new XlsxBaseAttr();
			if (this.pageSetup.pageOrder == null)
				this.pageSetup.pageOrder = new XlsxBaseAttr();
			if (this.pageSetup.r_id == null)
				this.pageSetup.r_id = new XlsxBaseAttr();
			
			//
			if (paperSize >= 0)
				this.pageSetup.paperSize.value = paperSize.ToString();
			if (scale >= 0)
				this.pageSetup.scale.value = scale.ToString();
			if (orientation >= 0)
				this.pageSetup.orientation.value = ST_Orientation.GetName(orientation);
			if (pageOrder >= 0)
				this.pageSetup.pageOrder.value = (pageOrder == 0) ? "" : "overThenDown";

			if (this.pageSetup.paperSize.value == null) this.pageSetup.paperSize.value = "9"; // A4
			if (this.pageSetup.pageOrder.value == null) this.pageSetup.pageOrder.value = "";
			if (this.pageSetup.scale.value == null) this.pageSetup.scale.value = "100";
			if (this.pageSetup.orientation.value == null) this.pageSetup.orientation.value = "portrait";
			// r:id defaults to an empty string, so the attribute object always exists before it is
			// learned below.
			if (this.pageSetup.r_id.value == null) this.pageSetup.r_id.value = "";

			//
			this.pageSetup.LearnAttribute("paperSize", null, this.pageSetup.paperSize, true, -1);
			this.pageSetup.LearnAttribute("pageOrder", null, this.pageSetup.pageOrder, true, -1);
			this.pageSetup.LearnAttribute("scale", null, this.pageSetup.scale, true, -1);
			this.pageSetup.LearnAttribute("orientation", null, this.pageSetup.orientation, true, -1);
			this.pageSetup.LearnAttribute("r:id", null, this.pageSetup.r_id, true, -1);

			//
			this.SetModify();

			//
			return true;
		}

		/// <summary>
		/// Inverse of SetPageSetup: outputs start at 0, orientation comes from
		/// ST_Orientation.GetIndex, and pageOrder is 1 only for the exact text "overThenDown".
		/// </summary>
		internal bool GetPageSetup(ref int paperSize, ref int scale, ref int orientation, ref int pageOrder)
		{
			paperSize = 0;
			scale = 0;
			orientation = 0;
			pageOrder = 0;

			if (this.pageSetup == null)
				return false;

			if (XlsxBaseAttr.IsValid(this.pageSetup.paperSize))
			{
				int.TryParse(this.pageSetup.paperSize.value, out paperSize);
			}
			if (XlsxBaseAttr.IsValid(this.pageSetup.scale))
			{
				int.TryParse(this.pageSetup.scale.value, out scale);
			}
			if (XlsxBaseAttr.IsValid(this.pageSetup.orientation))
			{
				orientation = ST_Orientation.GetIndex(this.pageSetup.orientation.value);
			}
			pageOrder = 0;
			if (XlsxBaseAttr.IsValid(this.pageSetup.pageOrder))
			{
				if (string.Compare(this.pageSetup.pageOrder.value, "overThenDown") == 0)
					pageOrder = 1;
			}

			return true;
		}

		/// <summary>
		/// Bit 0x01 sets horizontal centring and 0x02 vertical; a cleared bit writes an empty
		/// string instead of removing the attribute, so centerMode 2 gives horizontalCentered ""
		/// and verticalCentered "1".
		/// </summary>
		internal bool SetPrintOptions(int centerMode)
		{
			if (this.printOptions == null)
			{
				this.printOptions = new CT_printOptions();
				this.printOptions.SetParent(this, "printOptions");

				this.AppendDefaultNodeList(null, this.printOptions, this.SearchDefaultNodeList("pageMargins"));
			}
			if (this.printOptions.horizontalCentered == null)
				this.printOptions.horizontalCentered = new XlsxBaseAttr();
			if (this.printOptions.verticalCentered == null)
				this.printOptions.verticalCentered = new XlsxBaseAttr();

			this.printOptions.horizontalCentered.value = ((centerMode & 0x01) != 0) ? "1" : "";
			this.printOptions.verticalCentered.value = ((centerMode & 0x02) != 0) ? "1" : "";

			this.printOptions.LearnAttribute("horizontalCentered", null, this.printOptions.horizontalCentered, true, -1);
			this.printOptions.LearnAttribute("verticalCentered", null, this.printOptions.verticalCentered, true, -1);

			this.SetModify();

			return true;
		}

		/// <summary>
		/// A bit is set only when the attribute text is exactly "1", so any other text, such as
		/// "true", reads as not centred.
		/// </summary>
		internal bool GetPrintOptions(ref int centerMode)
		{
			centerMode = 0;

			if (this.printOptions == null)
				return false;

			if (XlsxBaseAttr.IsValid(this.printOptions.horizontalCentered))
			{
				if (string.Compare(this.printOptions.horizontalCentered.value, "1") == 0)
					centerMode |= 0x01;
			}
			if (XlsxBaseAttr.IsValid(this.printOptions.verticalCentered))
			{
				if (string.Compare(this.printOptions.verticalCentered.value, "1") == 0)
					centerMode |= 0x02;
			}

			return true;
		}

		/// <summary>
		/// Bit 0x01 enables different odd/even pages and 0x02 a different first page; headerFooter
		/// is anchored after pageSetup, or after pageMargins if pageSetup is absent, and only
		/// headerFooter itself is marked modified.
		/// </summary>
		internal bool SetHeaderFooterMode(int mode)
		{
			if (this.headerFooter == null)
			{
				this.headerFooter = new CT_headerFooter();
				this.headerFooter.SetParent(this, "headerFooter");

				int index = this.SearchDefaultNodeList("pageSetup");
				if (index < 0)
					index = this.SearchDefaultNodeList("pageMargins");

				this.AppendDefaultNodeList(null, this.headerFooter, index, true);
			}

			if (this.headerFooter.differentOddEven == null)
				this.headerFooter.differentOddEven = new XlsxBaseAttr();
			if (this.headerFooter.differentFirst == null)
				this.headerFooter.differentFirst = new XlsxBaseAttr();

			this.headerFooter.differentOddEven.value = ((mode & 0x01) != 0) ? "1" : "";
			this.headerFooter.differentFirst.value = ((mode & 0x02) != 0) ? "1" : "";

			this.headerFooter.LearnAttribute("differentOddEven", null, this.headerFooter.differentOddEven, true, -1);
			this.headerFooter.LearnAttribute("differentFirst", null, this.headerFooter.differentFirst, true, -1);

			this.headerFooter.SetModify();

			return true;
		}

		/// <summary>
		/// footerMode chooses footers or headers, and mode 0, 1 or 2 picks odd, even or first; any
		/// other mode returns false, although headerFooter may already have been created by the
		/// call at the top.
		/// </summary>
		internal bool SetHeaderFooter(string newSheetName, bool footerMode, int mode)
		{
			if (this.headerFooter == null)
			{
				this.SetHeaderFooterMode(0x00);
			}

			string name = null;
			CT_COMMON_HeaderFooter part = new CT_COMMON_HeaderFooter();
			
			if (footerMode == true)
			{
				switch(mode)
				{
					case 0:	// odd
						name = "oddFooter";
						part = this.headerFooter.oddFooter;
						break;
					case 1: // even
						name = "evenFooter";
						part = this.headerFooter.evenFooter;
						break;
					case 2: // first
						name = "firstFooter";
						part = this.headerFooter.firstFooter;
						break;
					default:
						return false;
				}
			}
			else
			{
				switch(mode)
				{
					case 0:	// odd
						name = "oddHeader";
						part = this.headerFooter.oddHeader;
						break;
					case 1: // even
						name = "evenHeader";
						part = this.headerFooter.evenHeader;
						break;
					case 2: // first
						name = "firstHeader";
						part = this.headerFooter.firstHeader;
						break;
					default:
						return false;
				}
			}

			// A missing part is created, appended to headerFooter's node list, and stored back in
			// the matching field so later calls reuse it.
			if (part == null)
			{
				part = new CT_COMMON_HeaderFooter();
				part.SetParent(this.headerFooter, name);

				this.headerFooter.AppendDefaultNodeList(null, part);

				if (footerMode == true)
				{
					switch(mode)
					{
						case 0:	// odd
							this.headerFooter.oddFooter = part;
							break;
						case 1: // even
							this.headerFooter.evenFooter = part;
							break;
						case 2: // first
							this.headerFooter.firstFooter = part;
							break;
						default:
							return false;
					}
				}
				else
				{
					switch(mode)
					{
						case 0:	// odd
							this.headerFooter.oddHeader = part;
							break;
						case 1: // even
							this.headerFooter.evenHeader = part;
							break;
						case 2: // first
							this.headerFooter.firstHeader = part;
							break;
						default:
							return false;
					}
				}
			}

			// The text passed as newSheetName becomes the part's node value, and the part is
			// marked modified so it is written back.
			part.nodeValue = newSheetName;

			part.SetModify();

			return true;
		}

		//
		internal bool SetDrawing(string r_id)
		{
			if (this.drawing == null)
			{
				this.drawing = new CT_drawing();
				this.drawing.SetParent(this, "drawing");

				int i = this.SearchDefaultNodeList("legacyDrawing");
				if (i == -1)
					i = this.SearchDefaultNodeList("webPublishItems");

				this.AppendDefaultNodeList(null, this.drawing, i);
			}
			if (this.drawing.r_id == null)
				this.drawing.r_id = new XlsxBaseAttr();

			this.drawing.r_id.value = r_id;

			this.drawing.LearnAttribute("r:id", null, this.drawing.r_id, false, -1);

			this.SetModify();

			return true;
		}
	}
}
