/*
 * Models one spreadsheet row: it reads the row's attributes and its "c" cell children from a DOM
 * node or an XmlReader, lets callers find, create, remove and shift cells by column index, and
 * writes the row back out. The parent CT_sheetData's streamMode picks how cells are held. In
 * OutputMode they live as CT_c objects in mainNodeList. Otherwise each cell is kept as a
 * CellIndexInfo in cellIndexTable, sorted by column, and is turned into a temporary CT_c with Load
 * and written back with Save. Rows with no r attribute take their index from the parent's defry
 * counter.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
	internal class CT_row : XlsxBase
	{
		/// <summary>
		/// Zero-based row index, one less than the 1-based r attribute.
		/// </summary>
		internal int ry;
		/// <summary>
		/// Reset to -1 each time a row is read from the XmlReader, before its cells are read.
		/// </summary>
		internal int defrx;
		internal XlsxBaseAttr collapsed = null;
		internal XlsxBaseAttr customFormat = null;
		internal XlsxBaseAttr customHeight = null;
		internal XlsxBaseAttr hidden = null;
		internal XlsxBaseAttr ht = null;
		internal XlsxBaseAttr outlineLevel = null;
		internal XlsxBaseAttr ph = null;
		internal XlsxBaseAttr r = null;
		internal XlsxBaseAttr s = null;
		internal XlsxBaseAttr spans = null;
		internal XlsxBaseAttr thickBot = null;
		internal XlsxBaseAttr thickTop = null;
		/// <summary>
		/// One entry per cell when not in OutputMode, in column order; the BinarySearch calls below
		/// rely on that order.
		/// </summary>
		internal List<CellIndexInfo> cellIndexTable = new List<CellIndexInfo>();
		/// <summary>
		/// Entry that the cell last returned by SelectCell or CreateCell is saved back into by
		/// WriteValue.
		/// </summary>
		internal CellIndexInfo currentCellInfo = null;
		public CT_row()
		{
		}
		public CT_row(XlsxNode node,XlsxBase p)
		{
			mainNodeList.Capacity = 4096;

			SetParent(p,null);
			GetElementData(node);
		}
		public CT_row(XmlReader reader,XlsxBase p)
		{
			// Both lists are sized ahead for up to 4096 entries, so adding cells to wide rows
			// doesn't keep growing the list.
			mainNodeList.Capacity = 4096;
			cellIndexTable.Capacity = 4096;
			
			SetParent(p,null);
			GetElementData(reader);
		}
		/// <summary>
		/// Disposes every child held in mainNodeList, then the base; cells held only as
		/// CellIndexInfo have nothing to dispose.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(!disposed)
			{
				if(disposing)
				{
					if(mainNodeList!=null)
					{
						for(int cnt=mainNodeList.Count,i=0;i<cnt;i++)
						{
							mainNodeList[i].Dispose();
						}
					}
				}
			}
			base.Dispose (disposing);
		}
		internal override bool GetElementData(XlsxNode node)
		{
			// DOM path: known attributes go to their fields, others go to LearnAttribute, "c"
			// children become CT_c children, and other elements are kept as default nodes.
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap AttrMap= new XlsxAttributeNodeMap(node.node);
			int len = AttrMap.length;
			int i;
			XlsxAttribute attr;
			for(i=0;i<len;i++)
			{
				if(!AttrMap.GetItem(i))
				{
					// Stops partway on a failed read, so fields set before this point keep their
					// values.
					return false;
				}
	
				attr=AttrMap.currentItem;
				switch(attr.sName)
				{
					case "r":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r,attr);
						break;
					case "s":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref s,attr);
						break;
					case "spans":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref spans,attr);
						break;
					case "collapsed":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref collapsed,attr);
						break;
					case "customFormat":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customFormat,attr);
						break;
					case "customHeight":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customHeight,attr);
						break;
					case "hidden":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden,attr);
						break;
					case "ht":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ht,attr);
						break;
					case "outlineLevel":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevel,attr);
						break;
					case "ph":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ph,attr);
						break;
					case "thickBot":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickBot,attr);
						break;
					case "thickTop":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickTop,attr);
						break;
					default:
						LearnAttribute(attr.sName,attr.sValue);
						break;
				}
			}

			XlsxNodeList NodeList = new XlsxNodeList(node.node as XmlElement);
			len = NodeList.length;
			XlsxNode cnode;
			for(i=0;i<len;i++)
			{
				if(!NodeList.GetItem(i,false))
				{
					return false;
				}
				if(NodeList.currentItem.nodeType == XmlNodeType.Element)
				{
					cnode = NodeList.currentItem;
					switch(cnode.sName)
					{
						case "c":
							GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_c>(cnode);
							break;
						default:
							AppendDefaultNodeList(cnode,null,-1);
							break;
					}
				}
			}

			if(XlsxBaseAttr.IsValid(r))
			{
				// int.Parse throws on a value that isn't a number; this path leaves the parent's
				// defry unchanged.
				ry = int.Parse(r.value)-1;
			}
			
			return true;
		}
		/// <summary>
		/// Streaming path: reads attributes, works out ry, then reads the children until the row's
		/// end element.
		/// </summary>
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);

			if(reader.HasAttributes)
			{
				int len = reader.AttributeCount;
				int i;
				for (i=0;i<len;i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "r":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r,reader);
							break;
						case "s":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref s,reader);
							break;
						case "spans":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref spans,reader);
							break;
						case "collapsed":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref collapsed,reader);
							break;
						case "customFormat":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customFormat,reader);
							break;
						case "customHeight":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customHeight,reader);
							break;
						case "hidden":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden,reader);
							break;
						case "ht":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ht,reader);
							break;
						case "outlineLevel":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevel,reader);
							break;
						case "ph":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ph,reader);
							break;
						case "thickBot":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickBot,reader);
							break;
						case "thickTop":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickTop,reader);
							break;
						default:
							LearnAttribute(reader.Name,reader.Value);
							break;
					}
				}
				// Moves the reader back from the last attribute to the element, so IsEmptyElement
				// and Read act on the row itself.
				reader.MoveToElement();
			}

			if(XlsxBaseAttr.IsValid(r))
			{
				// If the value doesn't parse, rx stays 0 and ry becomes -1; either way defry is
				// set to this row so that rows with no r continue from it.
				int rx=0;
				Int32.TryParse(r.value, out rx);
				ry = rx - 1;
				((CT_sheetData)parent).defry = ry;
			}else{
				// No r attribute: takes the next index after the previous row, e.g. a row after
				// r="5" (defry 4) gets ry 5.
				ry = ++((CT_sheetData)parent).defry;
			}
			defrx = -1;
			
			// A self-closed row has no children, so the loop must not run.
			if(reader.IsEmptyElement)
			{											
				return true;
			}

			if(((CT_sheetData)parent).streamMode == StreamMode.OutputMode)
			{
				while(reader.Read())
				{
					// The first end element is taken as this row's end, so each child's reader
					// must consume its own subtree.
					if(reader.NodeType == XmlNodeType.EndElement)
					{
						return true;
					}else if(reader.NodeType == XmlNodeType.Element)
					{
						switch(reader.Name)
						{
							case "c":
								GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_c>(reader);
								break;
							default:
								AppendDefaultNodeListXml(reader,null,-1);
								break;
						}
					}
				}
			}else{
				while(reader.Read())
				{
					if(reader.NodeType == XmlNodeType.EndElement)
					{
						return true;
					}else if(reader.NodeType == XmlNodeType.Element)
					{
						switch(reader.Name)
						{
							case "c":
								// The cell is read in full, its data is saved into a new table
								// entry, and the CT_c object is then dropped; cells must arrive in
								// ascending column order for the table to stay sorted.
								CT_c subnode = new CT_c(reader,this);
								
								CellIndexInfo info= new CellIndexInfo();
								info.rx = subnode.rx;
								cellIndexTable.Add(info);

								currentCellInfo = info;
								subnode.Save(ref currentCellInfo);
								break;
							default:
								AppendDefaultNodeListXml(reader,null,-1);
								break;
						}
					}
				}
			}	

			return true;
		}
		internal override bool SetElementData(XlsxXml xml,string namespaceURI)
		{
			// Not in OutputMode: builds temporary CT_c children from the table so they can be
			// written, then drops them and the table, so afterwards the row holds no cells.
			if(((CT_sheetData)parent).streamMode != StreamMode.OutputMode)
			{
				SetMainNodeList();
				
				if(mainNodeList.Count!=0)
				{
					if(spans==null){
						spans = new XlsxBaseAttr();
					}
					// spans is rebuilt from the first and last cells as 1-based columns, e.g. rx 0
					// and rx 4 give "1:5"; this relies on mainNodeList being sorted and holding
					// only CT_c.
					spans.value = (((CT_c)mainNodeList[0]).rx+1) + ":" + (((CT_c)mainNodeList[mainNodeList.Count-1]).rx+1);
				}
				
				bool flag = SetDefaultElementData(xml,namespaceURI);

				mainNodeList.Clear();
				cellIndexTable.Clear();
				cellIndexTable = null;
				
				return flag;
				
			}else{
				if(mainNodeList.Count!=0)
				{
					if(spans==null){
						spans = new XlsxBaseAttr();
					}
					spans.value = (((CT_c)mainNodeList[0]).rx+1) + ":" + (((CT_c)mainNodeList[mainNodeList.Count-1]).rx+1);
				}
			
				return SetDefaultElementData(xml,namespaceURI);
			}
		}
		/// <summary>
		/// Appends one loaded CT_c per table entry, in table order.
		/// </summary>
		internal void SetMainNodeList()
		{
			for(int cnt=cellIndexTable.Count,i=0;i<cnt;i++)
			{
				CellIndexInfo info = cellIndexTable[i];
				
				CT_c cell = new CT_c();
				cell.SetParent(this,"c");
				cell.Load(info);
				mainNodeList.Add(cell);
			}
		}

		/// <summary>
		/// Orders cells by column; negative means item1 lies to the left.
		/// </summary>
		internal override int ChildCompare(XlsxBase item1,XlsxBase item2)
		{
			CT_c im1 = (CT_c)item1;
			CT_c im2 = (CT_c)item2;
			return im1.rx - im2.rx;
		}
		/// <summary>
		/// The source row's r and spans must be set, as they are read without a null check; ht is
		/// copied only when the source has a valid one.
		/// </summary>
		internal void Copy(CT_row row)
		{
			base.Copy (row);

			if(r == null)
			{
				r = new XlsxBaseAttr();
			}
			if (spans == null)
			{
				spans = new XlsxBaseAttr();
			}

			r.name = row.r.name;	r.value = row.r.value;
			ry = row.ry;
			spans.name = row.spans.name;	spans.value = row.spans.value;

			LearnAttribute("r",null,r);
			LearnAttribute("spans",null,spans);

			if(XlsxBaseAttr.IsValid(row.ht))
			{
				if(ht == null)
				{
					ht = new XlsxBaseAttr();
				}
				// The source's name and value are copied into this row's own attribute object.
				ht.name = row.ht.name;	ht.value = row.ht.value;
				LearnAttribute("ht",null,ht);
			}
		}
		/// <summary>
		/// OutputMode searches the live children. In the other mode it loads a fresh CT_c from the
		/// matching table entry and points currentCellInfo at that entry, so changes reach the
		/// table only through a later Save.
		/// </summary>
		internal CT_c SelectCell(int sx,bool create)
		{
			if(((CT_sheetData)parent).streamMode == StreamMode.OutputMode)
			{
				CT_c sc = new CT_c();
				sc.rx = sx;
					
				int index =  BinarySearch(sc,SearchMode.FindOnly);
				sc = null;
				if(0 <= index)
				{
					return  (CT_c)mainNodeList[index];
				}
			}else{
				CellIndexInfo info = new CellIndexInfo();
				info.rx = sx;

				int index = cellIndexTable.BinarySearch(info,new CellIndexComparer());
				if(0 <= index)
				{
					currentCellInfo = cellIndexTable[index];
					CT_c c = new CT_c();
					c.SetParent(this,"c");
					c.Load(currentCellInfo);
				
					return c;
				}
			}
			if(create == false)
			{
				return null;
			}
			// Not found and create is true: a new cell is added in sorted position.
			return CreateCell(sx,null,true);
		}
		/// <summary>
		/// Builds a cell at column sx in this row, copying sourceCell's content when given, and
		/// sets r to the name made from the column and row indices.
		/// </summary>
		internal CT_c CreateCell(int sx,CT_c sourceCell,bool sortAppend)
		{
			CT_c c = new CT_c();
				
			c.r = new XlsxBaseAttr();
			c.internals = 0;
				
			if(sourceCell!=null)
			{
				c.Copy(sourceCell);
			}

			c.SetParent(this,"c");
			c.rx = sx;
			c.ry = ry;
			c.r.value = new XlsxShared.Cells(c.rx,c.ry).GetName();
			
			// The last argument is true only when a source cell was copied.
			c.LearnAttribute("r",null,c.r,sourceCell==null?false:true);
				
			if(sortAppend==true)
			{
				if(((CT_sheetData)parent).streamMode == StreamMode.OutputMode)
				{
					SortedAddChild(c,null);
				}else{
					currentCellInfo = new CellIndexInfo();
					currentCellInfo.rx = sx;
					
					int index = cellIndexTable.BinarySearch(currentCellInfo,new CellIndexComparer());
					// List.BinarySearch returns the complement of the insertion point when sx is
					// absent, e.g. entries at columns 1 and 5 and sx 3 give -2, and ~(-2) inserts
					// at 1; sx must not already be present.
					cellIndexTable.Insert(~index,currentCellInfo);
				}
			}
			
			// A copied formula cell is looked up in the workbook's calc chain, reached through the
			// worksheet that owns this row's sheetData.
			if(sourceCell != null && sourceCell.f != null)
			{
				int sheetIndex = ((CT_worksheet)parent.parent).ownSheetIndex;
				((CT_worksheet)parent.parent).xlsxBookData.SearchCalcChain(c.rx,c.ry,sheetIndex,false,c);
			}	
			
			SetModify();
			return c;
		}
		/// <summary>
		/// Returns false when no cell has column sx; otherwise marks the row modified and removes
		/// that one child.
		/// </summary>
		internal bool RemoveCell(int sx)
		{
			CT_c rc = new CT_c();
			rc.rx = sx;
		
			int index =  BinarySearch(rc,SearchMode.FindOnly);
			if(index < 0)
			{
				return false;
			}
				
			SetModify();
		
			return RemoveChild(index,1);
		}
		/// <summary>
		/// Shifts every cell at or after column rx right by count and renames it. Because the cells
		/// are sorted, once one would pass MAX_COLUMN every later one would too, so that cell and
		/// all after it are removed in one call after the loop.
		/// </summary>
		internal bool ColumnInsert(int rx,int count)
		{
			CT_c src = new CT_c();
			src.rx = rx;
			
			int start =  BinarySearch(src,SearchMode.FindOfStartPos);
			if(start < 0)
			{
				return false;
			}
			
			int removeStart=-1;
			int removeCount=0;
			int cnt = GetMainChildCount();
			
			for(int i=start;i<cnt;i++)
			{
				CT_c cell = (CT_c)mainNodeList[i];
			 	if(cell.rx + count > XlsxShared.MAX_COLUMN)
			 	{
			 		removeStart = i;
			 		removeCount = cnt - i;
			 		break;
			 	}
				
				cell.rx += count;
				if(cell.r == null)
				{
					cell.r = new XlsxBaseAttr();
				}
				cell.r.value = new XlsxShared.Cells(cell.rx,cell.ry).GetName();
				cell.LearnAttribute("r",null,cell.r);
			}
			
			if(removeCount != 0)
			{
				RemoveChild(removeStart,removeCount);
			}
			
			return true;
		}
		/// <summary>
		/// Removes cells in columns rx to rx+count-1. With condense, later cells move left, e.g. rx
		/// 2 and count 3 remove columns 2, 3 and 4, and a cell at 7 moves to 4. Removal waits until
		/// after the loop so indices stay valid.
		/// </summary>
		internal bool ColumnDelete(int rx,int count,bool condense)
		{
			CT_c src = new CT_c();
			src.rx = rx;
			
			int start =  BinarySearch(src,SearchMode.FindOfStartPos);
			if(start < 0)
			{
				return false;
			}
			
			int removeStart=-1;
			int removeCount=0;
			int cnt = GetMainChildCount();
			
			for(int i=start;i<cnt;i++)
			{
				CT_c cell = (CT_c)mainNodeList[i];
				if(cell.rx < rx + count)
			 	{
			 		if(removeStart < 0)
			 		{
			 			removeStart = i;
			 		}
			 		removeCount++;
			 	}else if(condense==true){
					cell.rx -= count;
					if(cell.r == null)
					{
						cell.r = new XlsxBaseAttr();
					}
					cell.r.value = new XlsxShared.Cells(cell.rx,cell.ry).GetName();
					cell.LearnAttribute("r",null,cell.r);
				}
			}
			
			if(removeCount != 0)
			{
				RemoveChild(removeStart,removeCount);
			}
			
			return true;
		}
		/// <summary>
		/// Returns false for a null value; otherwise finds or creates the cell and writes the
		/// value.
		/// </summary>
		internal bool WriteValue(int sx,XlsxCellValue cellValue)
		{
			if(cellValue == null)
			{
				return false;
			}
			
			CT_c c = SelectCell(sx,true);
			if(c == null)
			{
				return false;
			}
			
			bool flag = c.WriteValue(cellValue);
			// In InputMode the cell is a temporary copy, so the value is saved back into the table
			// entry that SelectCell or CreateCell set.
			if(((CT_sheetData)parent).streamMode == StreamMode.InputMode)
			{
				c.Save(ref currentCellInfo);
			}
			
			return flag;
		}
	}
}
