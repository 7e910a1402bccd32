/*
 * Wraps one worksheet of a workbook being edited. It holds the parsed worksheet tree, its
 * relationships part and its drawing part, and turns grid-level requests into changes on them.
 * Cell ranges move through the workbook-wide clipboard in xlsxBookData.clipData: a Block, Row or
 * Column clip must be taken before the matching paste, and row and column pastes briefly switch
 * the mode to Block so they can reuse BlockPaste. Row and column insert or delete goes to the
 * sheet data, while TableModify moves table and chart references to match. Formatting calls pass
 * through ChangeXfno, which merges a border, font, fill, number format, style or alignment key
 * into each cell's xf, and new pictures, printer settings and copied relationship parts become
 * serial-numbered package entries whose content types are tracked in a shared flag word.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.IO;
using JalvoRia;
using JalvoRia.ExcelCreator;
using System.Security;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Most members reach the workbook through xlsxBookData, because the clipboard, package
	/// entries, styles and content types live there, so that field must be set before clips,
	/// relationships or drawings are used.
	/// </summary>
	internal class XlsxSheetData : XlsxDisposable
	{
		/// <summary>
		/// Bit flags, one per media kind, are OR-ed into xlsxBookData.validContentTypeFlags by
		/// CreateDrawData so that each image content type default is registered once; .bmp and .dib
		/// share the Png bit and .pct shares the Emf bit.
		/// </summary>
		internal const int MediaExtentionJpg = 0x1;
		internal const int MediaExtentionGif = 0x2;
		internal const int MediaExtentionPng = 0x4;
		internal const int MediaExtentionWmf = 0x8;
		internal const int MediaExtentionEmf = 0x10;
		internal const int MediaExtentionTiff = 0x20;
		/// <summary>
		/// These are further bits in the same validContentTypeFlags word; SetPrinterSettingsBin
		/// sets ContentTypePrinterSettings when it registers the bin default and clears
		/// ContentTypeDefault when both bits are set.
		/// </summary>
		internal const uint ContentTypePrinterSettings = 0x4000;
		internal const uint ContentTypeDefault = 0x8000;

		/// <summary>
		/// The owning workbook supplies package entries, the shared clipboard, style tables and
		/// content types to nearly every method here.
		/// </summary>
		internal XlsxBookData xlsxBookData				= null;
		internal CT_worksheet worksheet					= null;
		internal CT_sheet sheet							= null;
		internal XlsxDrawing xlsxDrawing				= null;
		internal XlsxComments xlsxComments				= null;
		/// <summary>
		/// This is the package entry of the sheet part itself; its full name is the base from which
		/// the relationships part name is derived.
		/// </summary>
		internal XmlsEntry xmlsEntry					= null;
		/// <summary>
		/// Set by LoadRelationships or CreateRelationFile; SetElementData writes the relationships
		/// only when both this entry and sheetRelationships are set.
		/// </summary>
		internal XmlsEntry relsXmlsEntry				= null;
		internal CT_Relationship myOwnRelationship		= null;
		internal CT_Relationships sheetRelationships	= null;
		/// <summary>
		/// Collects the flags that GetRelationType reports for each relationship read in
		/// LoadRelationships.
		/// </summary>
		internal uint			validEntryFlags			= 0;

		/// <summary>
		/// 変数格納
		/// </summary>
		internal XlsxVarName	varName = new XlsxVarName();

		/// <summary>
		/// This is the sheet name as known to the workbook, and SetSheetName passes it as the old
		/// name to RenameSheet.
		/// </summary>
		internal string			name = "";

		#region コンストラクタ

		public XlsxSheetData()
		{
		}

        /// <summary>
        /// Builds the worksheet tree from an already parsed node, because GetElementData with a
        /// null entry takes the node path.
        /// </summary>
        public XlsxSheetData(XlsxNode node)
            : base()
		{
			GetElementData(node, null);
		}

		#endregion

		/// <summary>
		/// Only the worksheet tree is disposed; the drawing, comments and relationship objects are
		/// merely dropped by reference, and the disposed flag makes repeated calls do nothing.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					if (worksheet != null) { worksheet.Dispose(); worksheet = null; }
					xlsxDrawing = null;
					xlsxComments = null;
					sheetRelationships = null;
				}
				disposed = true;
			}
		}
		/// <summary>
		/// 要素の読込
		/// </summary>
		/// <param name="node"></param>
		/// <param name="entry"></param>
		/// <returns></returns>
		internal bool GetElementData(XlsxNode node, XmlsEntry entry)
		{
			// An entry with an open reader is parsed from the entry itself and the node is
			// ignored; otherwise the tree is built from the node.
			worksheet = entry != null && entry.xlsxXml.reader != null ? new CT_worksheet(null, entry) : new CT_worksheet(node, null, entry);
			return true;
		}
		/// <summary>
		/// 要素の書込
		/// </summary>
		/// <param name="domParam"></param>
		/// <param name="baseElement"></param>
		/// <returns></returns>
		internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			// The drawing part and the relationships part are written before the sheet, and the
			// return value reflects only the worksheet write.
			if (xlsxDrawing != null)
			{
				xlsxDrawing.SetElementData(xlsxDrawing.xmlsEntry.DOMParam, null);
			}
			if (relsXmlsEntry != null && sheetRelationships != null)
			{
				sheetRelationships.SetElementData(relsXmlsEntry.DOMParam, null);
			}
			return worksheet != null ? worksheet.SetElementData(domParam, null) : false;
		}
		/// <summary>
		/// 要素の書込
		/// </summary>
		/// <param name="domParam"></param>
		/// <returns></returns>
		internal bool SetElementData(DOMPARAM domParam)
		{
			// Uses the same order as the overload above, but the worksheet is written to this
			// sheet's own entry and writer with domParam's namespace URI, so xmlsEntry must be
			// set.
			if (xlsxDrawing != null)
			{
				xlsxDrawing.SetElementData(xlsxDrawing.xmlsEntry.DOMParam, null);
			}
			if (relsXmlsEntry != null && sheetRelationships != null)
			{
				sheetRelationships.SetElementData(relsXmlsEntry.DOMParam, null);
			}
			return worksheet != null ? worksheet.SetElementData(xmlsEntry, xmlsEntry.xlsxXml, domParam.namespaceURI) : false;
		}
		/// <summary>
		/// 関連ファイルの読込
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		internal bool LoadRelationships(int index)
		{
			// The entry is cleared first, so a sheet without a relationships part ends with
			// relsXmlsEntry null and a false result.
			relsXmlsEntry = null;
			InternalFileName ifn = new InternalFileName(xmlsEntry.fullName);
			String relsName = ifn.GetRelationsipsFileName();

			XmlsEntry tempXmlsEntry = xlsxBookData.SearchEntry(null, relsName);
			if (tempXmlsEntry == null)
			{
				return false;
			}

			// One node object is re-pointed with Attach, first at the relationships root and later
			// at the drawing root.
			XlsxNode node = new XlsxNode();

			relsXmlsEntry = tempXmlsEntry;
			node.Attach(tempXmlsEntry.DOMParam.root, false);
			sheetRelationships = new CT_Relationships(node, null);

			XlsxBookData bookData = xlsxBookData;
			int relationshipCount = sheetRelationships.GetMainChildCount();
			for (int i = 0; i < relationshipCount; i++)
			{
				CT_Relationship relationship = (CT_Relationship)sheetRelationships.mainNodeList[i];
				// Each relationship gets its target entry resolved through the root-converted
				// target path, and GetRelationType adds that relationship's flags to
				// validEntryFlags.
				relationship.xmlsEntry = bookData.SearchEntry(null, XlsxShared.RootPathConvert(relationship.Target.value, false));
				XlsxRelationType relationType = bookData.GetRelationType(relationship.Type.value, ref validEntryFlags);
				// Only the first drawing relationship is loaded, because xlsxDrawing is no longer
				// null after it.
				if (relationType == XlsxRelationType.Drawing && xlsxDrawing == null)
				{
					node.Attach(relationship.xmlsEntry.DOMParam.root, false);
					xlsxDrawing = new XlsxDrawing(node);
					xlsxDrawing.xlsxBookData = xlsxBookData;
					xlsxDrawing.xmlsEntry = relationship.xmlsEntry;
					xlsxDrawing.LoadRelationships();
					xlsxDrawing.LoadDrawTableAll();
					int drawCount = GetDrawCount();
					// maxId becomes the highest id among the loaded draw values, so ids handed out
					// later by CreateDrawData continue after them; for ids 2, 5 and 3 it ends at
					// 5.
					xlsxDrawing.maxId = 0;
					for(index = 0; index < drawCount; index ++)
					{
						XlsxDrawValue drawValue = GetDrawValue(index);
						if(drawValue != null)
						{
							if (xlsxDrawing.maxId < drawValue.id)
							{
								xlsxDrawing.maxId = drawValue.id;
							}
						}
					}
				}
			}
			return true;
		}
		/// <summary>
		/// CellのClip
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal bool CellClip(int sx, int sy)
		{
			// A single cell is clipped as a 1 by 1 block.
			return BlockClip(sx, sy, 1, 1);
		}
		/// <summary>
		/// CellのPaste
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal bool CellPaste(int sx, int sy)
		{
			// Pastes whatever Block clip is on the clipboard at (sx, sy), which need not be a
			// single cell.
			return BlockPaste(sx, sy);
		}
		/// <summary>
		/// ○行保護の行ごとのClip
		/// </summary>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal bool RowClip(int sy, int count)
		{
			// A negative start, a zero count and any range whose last row reaches 1048575 are
			// rejected; for sy 10 and count 3 the rows clipped are 10 to 12.
			if (sy < 0 || count < 1)
			{
				return false;
			}
			int ey = sy + count - 1;
			if (ey >= 1048575)
			{
				return false;
			}
			XlsxClipData clipData = xlsxBookData.clipData;
			// The block clip across the full width comes first because BlockClip empties the
			// clipboard, so the row copies must be added after it; its result is not checked.
			BlockClip(0, sy, 16383, count);
			for(; sy <= ey; sy ++)
			{
				// Rows without a row element are skipped, so rowList holds copies, with their row
				// attributes, only of rows that exist.
				CT_row row = worksheet.sheetData.SelectRow(sy, false);
				if (row != null)
				{
					CT_row newRow = new CT_row();
					newRow.Copy(row);
					clipData.rowList.Add(newRow);
				}
			}
			// BlockClip left the mode at Block, and switching to Row makes RowPaste, not
			// BlockPaste, accept this clip.
			clipData.clipMode = ClipMode.Row;
			return true;
		}
		/// <summary>
		/// ○行保護の行ごとのPaste
		/// </summary>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal bool RowPaste(int sy)
		{
			// Needs a clip taken by RowClip; ycnt rows from sy are cleared and removed from the
			// bottom up before the copied rows are recreated.
			XlsxClipData clipData = xlsxBookData.clipData;
			if (clipData.clipMode != ClipMode.Row)
			{
				return false;
			}
			BlockClear(0, sy, 16383, clipData.ycnt);
			for (int i = clipData.ycnt - 1; i >= 0;i -- )
			{
				RemoveRow(sy + i);
			}
			int index, row;
			for (index = 0; index < clipData.rowList.Count; index++)
			{
				if (clipData.rowList[index] != null)
				{
					// Each copied row keeps its offset from the clip's first row: a row clipped at
					// 12 from a clip starting at 10, pasted at 40, is recreated at 42.
					row = clipData.rowList[index].ry - clipData.sy + sy;
					worksheet.sheetData.CreateRow(row, clipData.rowList[index]);
				}
			}
			// The mode is set to Block only so BlockPaste accepts the clip for the cell contents,
			// and is put back to Row so the same clip can be pasted again.
			clipData.clipMode = ClipMode.Block;
			bool ret = BlockPaste(0, sy);
			clipData.clipMode = ClipMode.Row;
			return ret;
		}
		/// <summary>
		/// ○行保護の行の挿入処理
		/// </summary>
		/// <param name="sy"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		internal bool RowInsert(int sy, int count)
		{
			// Only the sheet data rows move here; tables and charts are shifted by TableRowInsert,
			// which goes through TableModify.
			return worksheet.sheetData.RowInsert(sy, count);
		}
		/// <summary>
		/// ○行削除
		/// </summary>
		internal bool RowDelete(int sy, int count, bool condense)
		{
			return worksheet.sheetData.RowDelete(sy, count, condense);
		}
		/// <summary>
		/// ○列保護の行ごとのClip
		/// </summary>
		/// <param name="sx"></param>
		/// <returns></returns>
		internal bool ColumnClip(int sx, int count)
		{
			// A negative start or a zero count is rejected before the full height of the columns
			// is clipped.
			if (sx < 0 || count < 1)
			{
				return false;
			}
			int ex = sx + count - 1;
			XlsxClipData clipData = xlsxBookData.clipData;
			// BlockClip empties the clipboard and records every cell of these columns, so the
			// column records are added after it.
			BlockClip(sx, 0, count, 1048575);
            for (; sx <= ex; sx++)
            {
                // Columns without a col element are skipped; each recorded ColumnKey covers
                // exactly one column, with style and width parsed only when present and the width
                // read with the invariant culture.
                CT_col col = SelectColumn(sx);
                if (col != null)
                {
                    ColumnKey colKey = new ColumnKey();
                    colKey.min = sx;
                    colKey.max = sx;
                    if (XlsxBaseAttr.IsValid(col.style))
                    {
                        int.TryParse(col.style.value, out colKey.style);
                    }
                    if (XlsxBaseAttr.IsValid(col.width))
                    {
                        double.TryParse(col.width.value, NumberStyles.Float, CultureInfo.InvariantCulture, out colKey.width);
                    }
                    clipData.colList.Add(colKey);
                }
            }
			// Marks the clip as a column clip, so ColumnPaste accepts it and BlockPaste does not.
			clipData.clipMode = ClipMode.Column;
			return true;
		}
		/// <summary>
		/// ○列保護の行ごとのPaste
		/// </summary>
		/// <param name="sx"></param>
		/// <returns></returns>
		internal bool ColumnPaste(int sx)
		{
			// Cell contents are pasted through BlockPaste under a temporary Block mode, then the
			// target columns are reset and the clipped column formats are recreated.
			XlsxClipData clipData = xlsxBookData.clipData;
			if (clipData.clipMode != ClipMode.Column)
			{
				return false;
			}
			clipData.clipMode = ClipMode.Block;
			bool ret = BlockPaste(sx, 0);
			clipData.clipMode = ClipMode.Column;
			// A key spanning all pasted columns with deleteThisData set goes to CreateColumn
			// before the single-column keys are recreated; for sx 7 and xcnt 3 it covers columns 7
			// to 9.
			ColumnKey columnKey = new ColumnKey();
			columnKey.min = sx;
			columnKey.max = sx + clipData.xcnt - 1;
			columnKey.deleteThisData = true;
			CreateColumn(columnKey);
			for (int i = 0; i < clipData.colList.Count; i++)
			{
				if (clipData.colList[i] != null)
				{
					// The positions are set for this paste and then put back, so the clip can be
					// pasted again.
					int offset = clipData.colList[i].min - clipData.sx;
					// A column clipped at 4 from a clip starting at 3, pasted at 10, gets offset 1
					// and is created at column 11.
					clipData.colList[i].min = sx + offset;
					clipData.colList[i].max = sx + offset;
					CreateColumn(clipData.colList[i]);
					clipData.colList[i].min = clipData.sx + offset;
					clipData.colList[i].max = clipData.sx + offset;
				}
			}
			return ret;
		}
		/// <summary>
		/// ○列保護の列の挿入処理
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		internal bool ColumnInsert(int sx, int count)
		{
			// Column insertion in the sheet data only; table and chart references are moved by
			// TableColumnInsert.
			return worksheet.sheetData.ColumnInsert(sx, count);
		}
		/// <summary>
		/// ○列削除
		/// </summary>
		internal bool ColumnDelete(int sx, int count, bool condense)
		{
			// The condense flag is passed unchanged to the sheet data.
			return worksheet.sheetData.ColumnDelete(sx, count, condense);
		}
		/// <summary>
		/// ○○テーブル修正
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="xModifyCount"></param>
		/// <param name="yModifyCount"></param>
		/// <returns></returns>
		internal bool TableModify(int sx, int xModifyCount, int sy, int yModifyCount)
		{
			// Updates the table and chart references on this sheet after rows or columns are
			// inserted or deleted: a positive count means insertion and a negative count deletion,
			// with the row change and the column change handled in separate passes.
			XlsxBookData bookData = xlsxBookData;
			CT_Relationships ct_relationships = this.sheetRelationships;
			int ct_relationshipCount = ct_relationships.GetMainChildCount();
			// The relationships are walked from last to first because a table whose range is
			// deleted has its relationship removed from mainNodeList, and removing behind the walk
			// keeps the lower indices valid.
			for (int iRelationship = ct_relationshipCount - 1; iRelationship >= 0; iRelationship--)
			{
				CT_Relationship relationship = (CT_Relationship)ct_relationships.mainNodeList[iRelationship];
				uint validFlags = 0;
				XlsxRelationType relationType = bookData.GetRelationType(relationship.Type.value, ref validFlags);
				if (relationType == XlsxRelationType.Drawing)
				{
					if (this.xlsxDrawing != null && xlsxDrawing.drawingRelationships != null)
					{
						// Every chart reached through the drawing's relationships is updated,
						// whether or not it refers to the changed area.
						CT_Relationships drawingRelationships = xlsxDrawing.drawingRelationships;
						int startRow = drawingRelationships.GetMainChildCount();
						for (int iDrawRelationship = 0; iDrawRelationship < startRow; iDrawRelationship++)
						{
							CT_Relationship drawingRelationship = (CT_Relationship)drawingRelationships.mainNodeList[iDrawRelationship];
							XmlsEntry tempEntry = bookData.SearchEntry(null, XlsxShared.RootPathConvert(drawingRelationship.Target.value, false));
							uint validTempFlags = 0;
							XlsxRelationType tempRelationType = bookData.GetRelationType(drawingRelationship.Type.value, ref validTempFlags);
							if (tempEntry != null && tempRelationType == XlsxRelationType.Chart)
							{
								DirectChangeChart changeChart = new DirectChangeChart();
								// Counts are passed by sign: a deletion puts the magnitude in the
								// third or fourth argument slot, an insertion in the fifth or
								// sixth, with sx or sy as the anchor; a yModifyCount of -2 at sy 5
								// becomes (0, 5, 0, 2, 0, 0).
								if (yModifyCount > 0)
								{
									changeChart.ChangeCtrlAddress(tempEntry.DOMParam, this.xlsxBookData, this.worksheet.ownSheetIndex,
										0, sy, 0, 0, 0, yModifyCount, true);
								}
								if (yModifyCount < 0)
								{
									changeChart.ChangeCtrlAddress(tempEntry.DOMParam, this.xlsxBookData, this.worksheet.ownSheetIndex,
										0, sy, 0, -yModifyCount, 0, 0, true);
								}
								if (xModifyCount > 0)
								{
									changeChart.ChangeCtrlAddress(tempEntry.DOMParam, this.xlsxBookData, this.worksheet.ownSheetIndex,
										sx, 0, 0, 0, xModifyCount, 0, true);
								}
								if (xModifyCount < 0)
								{
									changeChart.ChangeCtrlAddress(tempEntry.DOMParam, this.xlsxBookData, this.worksheet.ownSheetIndex,
										sx, 0, -xModifyCount, 0, 0, 0, true);
								}
							}
						}
					}
				}
				if (relationType == XlsxRelationType.Table)
				{
					XmlsEntry tableEntry = bookData.SearchEntry(null, XlsxShared.RootPathConvert(relationship.Target.value, false));
					if (tableEntry != null)
					{
						bool ctTableDeleted = false;
						XlsxNode node = new XlsxNode();
						node.Attach(tableEntry.DOMParam.root, false);
						// The table part is parsed into a fresh CT_table over its root and written
						// back only if its range changed.
						CT_table ctTable = new CT_table(node, null);
						bool changeTableElement = false;
						int sx1, ex1, sy1, year1, topU, leftW, areaN;
						// All range values start at -1; A1toXYW fills sx1, sy1, ex1 and year1 from
						// the ref, and sx1 is set back to -1 when parsing fails.
						sx1 = sy1 = ex1 = year1 = topU = leftW = areaN = -1;
						if (ctTable.reference.value != null)
						{
							string range = ctTable.reference.value;

							if (XlsxShared.A1toXYW(range, ref sx1, ref sy1, ref ex1, ref year1, ref areaN, ref topU) == false)
							{
								sx1 = -1;
							}

							// The row pass runs first: a deleted-reference result marks the table
							// for removal, and an area-change result stores the new range and
							// shifts the autoFilter range the same way.
							int modifyResult = 0;
							if (yModifyCount > 0)
							{
								modifyResult = FormulaCtrl.ChangeAddressRef(0, sy, 0, 0, 0, yModifyCount, ref range);
							}
							if (yModifyCount < 0)
							{
								modifyResult = FormulaCtrl.ChangeAddressRef(0, sy, 0, -yModifyCount, 0, 0, ref range);
							}
							if (modifyResult == (int)CalcSheet.CalcAdrFlag.EXCEL_DELETED_REFERENCE)
							{
								ctTableDeleted = true;
							}
							if (modifyResult == (int)CalcSheet.CalcAdrFlag.EXCEL_AREACHANGE)
							{
								ctTable.reference.value = range;
								changeTableElement = true;
								if (ctTable.autoFilter != null && ctTable.autoFilter.reference.value != null)
								{
									if (yModifyCount > 0)
									{
										modifyResult = FormulaCtrl.ChangeAddressRef(0, sy, 0, 0, 0, yModifyCount, ref ctTable.autoFilter.reference.value);
									}
									if (yModifyCount < 0)
									{
										modifyResult = FormulaCtrl.ChangeAddressRef(0, sy, 0, -yModifyCount, 0, 0, ref ctTable.autoFilter.reference.value);
									}
								}
							}
							// The result is reset so a row-pass result cannot be read as a
							// column-pass result.
							modifyResult = 0;
							if (xModifyCount > 0)
							{
								modifyResult = FormulaCtrl.ChangeAddressRef(sx, 0, 0, 0, xModifyCount, 0, ref range);
							}
							if (xModifyCount < 0)
							{
								modifyResult = FormulaCtrl.ChangeAddressRef(sx, 0, -xModifyCount, 0, 0, 0, ref range);
							}
							if (modifyResult == (int)CalcSheet.CalcAdrFlag.EXCEL_DELETED_REFERENCE)
							{
								ctTableDeleted = true;
							}
							if (modifyResult == (int)CalcSheet.CalcAdrFlag.EXCEL_AREACHANGE)
							{
								ctTable.reference.value = range;
								changeTableElement = true;
								if (ctTable.autoFilter != null && ctTable.autoFilter.reference.value != null)
								{
									if (xModifyCount > 0)
									{
										modifyResult = FormulaCtrl.ChangeAddressRef(sx, 0, 0, 0, xModifyCount, 0, ref ctTable.autoFilter.reference.value);
									}
									if (xModifyCount < 0)
									{
										modifyResult = FormulaCtrl.ChangeAddressRef(sx, 0, -xModifyCount, 0, 0, 0, ref ctTable.autoFilter.reference.value);
									}
								}
								// On column deletion the tableColumn entries whose sheet column
								// falls in [sx, sx + count) are removed as one run: a table
								// starting at column 2 with five columns, with two deleted at sx
								// 3, loses entries 1 and 2, and the count attribute is rewritten.
								if (ctTable.tableColumns != null && xModifyCount < 0)
								{
									int firstNo = -1;
									int deleteCount = 0;
									int ct_tableColumnCount = ctTable.tableColumns.GetMainChildCount();
									int x1 = -xModifyCount;
									for (int i5 = 0; i5 < ct_tableColumnCount; i5++)
									{
										if (sx1 + i5 >= sx)
										{
											if (sx1 + i5 < sx + x1)
											{
												if (firstNo < 0)
												{
													firstNo = i5;
												}
												deleteCount++;
											}
										}
									}
									if (deleteCount != 0)
									{
										ctTable.tableColumns.RemoveChild(firstNo, deleteCount);
										ctTable.tableColumns.count.value = ctTable.tableColumns.GetMainChildCount().ToString();
									}
								}
								// New tableColumn entries are added only when the insertion lies
								// strictly inside the table, after its first column and not past
								// ex1.
								if (ctTable.tableColumns != null && xModifyCount > 0 && sx1 < sx && sx <= ex1)
								{
									int openLimitColumnId;
									int ct_tableColumnCount = ctTable.tableColumns.GetMainChildCount();
									int newTableColumnCount = xModifyCount;
									openLimitColumnId = -1;
									// New ids continue after the highest existing id, so with ids
									// 1, 2 and 3 and two inserted columns the new ids are 4 and 5.
									for (int iColumn = 0; iColumn < ct_tableColumnCount; iColumn++)
									{
										CT_tableColumn tableColumn = (CT_tableColumn)ctTable.tableColumns.mainNodeList[iColumn];
										int id = 0;
										int.TryParse(tableColumn.id.value, out id);
										if (id > openLimitColumnId)
										{
											openLimitColumnId = id;
										}
									}
									for (int iColumn = 0; iColumn < newTableColumnCount; iColumn++)
									{
										CT_tableColumn columnInserted = new CT_tableColumn();
										columnInserted.SetParent(ctTable.tableColumns, "tableColumn");
										openLimitColumnId++;
										columnInserted.id.value = string.Format("{0}", openLimitColumnId);
										columnInserted.name.value = string.Format("列{0}", openLimitColumnId);
										columnInserted.LearnAttribute("id", null, columnInserted.id, false, -1);
										columnInserted.LearnAttribute("name", null, columnInserted.name, false, -1);
										// Each new entry is placed at its column's position within
										// the table, and the header cell in row sy1 gets the same
										// generated name, the 列 prefix followed by the id.
										ctTable.tableColumns.AddChild(columnInserted, sx - sx1 + iColumn, null);
										WriteValue(sx + iColumn, sy1, -1, columnInserted.name.value);
									}
									ctTable.tableColumns.count.value = ctTable.tableColumns.GetMainChildCount().ToString();
								}
							}
						}
						if (changeTableElement == true)
						{
							// All existing children of the part's root are removed first, so
							// SetElementData writes the table into an empty root.
							XlsxNodeList list = new XlsxNodeList(tableEntry.DOMParam.root);
							list.RemoveChild(null);
							ctTable.SetElementData(tableEntry.DOMParam, null);
						}
						ctTable = null;
						// A deleted table loses its content-type override, its relation, its file
						// data and its package entry, and its relationship is taken out of this
						// sheet's list, which is then marked modified.
						if (ctTableDeleted == true)
						{
							xlsxBookData.RemoveOverride(tableEntry.fullName);
							InternalFileName ifn = new InternalFileName(tableEntry.fullName);
							string relPath = ifn.GetRelationsipsFileName();
							xlsxBookData.DeleteRelation(ifn);
							tableEntry.fileData = null;
							xlsxBookData.baseXlsxZip.Remove(tableEntry);
							ct_relationships.mainNodeList[iRelationship] = null;
							ct_relationships.mainNodeList.RemoveAt(iRelationship);
							ct_relationships.SetModify();
						}
					}
				}
			}
			return true;
		}
		/// <summary>
		/// ...テーブル行挿入
		/// </summary>
		/// <param name="sy"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		internal bool TableRowInsert(int sy, int count)
		{
			// A positive row count makes TableModify treat the change as an insertion at sy.
			return TableModify(0, 0, sy, count);
		}
		/// <summary>
		/// ○行削除
		/// </summary>
		internal bool TableRowDelete(int sy, int count)
		{
			// The count is negated because TableModify reads a negative row count as a deletion.
			return TableModify(0, 0, sy, -count);
		}
		/// <summary>
		/// ...テーブル列挿入
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="count"></param>
		/// <returns></returns>
		internal bool TableColumnInsert(int sx, int count)
		{
			// A positive column count makes TableModify treat the change as an insertion at sx.
			return TableModify(sx, count, 0, 0);
		}
		/// <summary>
		/// ○列削除
		/// </summary>
		internal bool TableColumnDelete(int sx, int count)
		{
			// The count is negated because TableModify reads a negative column count as a
			// deletion.
			return TableModify(sx, -count, 0, 0);
		}
		/// <summary>
		/// ○ブロックのClip(コピー)
		/// ルータなめ見ると追いつかねから、Sheetを直接なめる。
		/// Sheetは「ブロック」で直接指定できない
		/// ルータ的には全体に指定して必要なところだけ処理するのががきれい
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="xCount"></param>
		/// <param name="yCount"></param>
		/// <returns></returns>
		internal bool BlockClip(int sx, int sy, int xCount, int yCount)
		{
			// Negative origins, empty sizes and any block whose last column reaches 16383 or last
			// row reaches 1048575 are rejected.
			if (sx < 0 || sy < 0 || xCount < 1 || yCount < 1)
			{
				return false;
			}
			int ex = sx + xCount - 1;
			int ey = sy + yCount - 1;
			if (ex >= 16383 || ey >= 1048575)
			{
				return false;
			}
			// The shared clipboard is emptied and given the source sheet, origin and size; the
			// origin is kept there because sx and sy are reused below as the walk cursor.
			XlsxClipData clipData = xlsxBookData.clipData;
			clipData.Clear();
			clipData.sheetId = worksheet.ownSheetIndex;
			clipData.sx = sx;
			clipData.sy = sy;
			clipData.xcnt = xCount;
			clipData.ycnt = yCount;

			// The walk starts at the block origin and visits existing cells in order, stops at the
			// first cell past row ey, and skips cells outside the column range.
			bool ret = start(clipData.sx, clipData.sy);

			// sharedENTRY has one slot per shared formula index up to the sheet's maximum, and a
			// slot is set to '0' once the base cell of that shared formula has been seen inside
			// the clip.
			int maxSharedIndex = this.worksheet.sheetData.maxSharedIndex;
			char[] sharedENTRY = new char[maxSharedIndex + 1];
			CT_row r;
			CT_c cell, newCell, base_cell;
			while (ret == true)
			{
				r = null;
				cell = null;
				ret = this.next(ref sx, ref sy, ref r, ref cell);
				if (ret == false || sy > ey)
				{
					break;
				}
				if (sx < clipData.sx || sx > ex)
				{
					continue;
				}
				// Every cell in range is copied before its formula is examined, so cells without
				// formulas or with an out-of-range shared index are kept as plain copies.
				newCell = new CT_c();
				newCell.Copy(cell);
				clipData.blockList.Add(newCell);
				if (cell.f == null || cell.f.internalsi < 0 || cell.f.internalsi > maxSharedIndex)
				{
					continue;
				}
				// A cell with a shared range start is a shared formula base, so later members with
				// the same index can stay shared with it in the copy.
				if (cell.f.rsx >= 0)
				{
					sharedENTRY[cell.f.internalsi] = '0';
				}
				if (sharedENTRY[cell.f.internalsi] == '0')
				{
					continue;
				}
				// A member whose base lies outside the clip has its copy rewritten as a standalone
				// formula: with the base at column 2 and a clip starting at column 4 the slot
				// stays empty, and the copy is expanded relative to that base.
				base_cell = xlsxBookData.GetSharedFomulaBase(this.worksheet.ownSheetIndex, cell.f.internalsi);
				ExpandSharedFormula(newCell, base_cell, false);
			}

			// Merged areas that overlap the clip are clamped to it and stored relative to the clip
			// origin: for a clip at (2,5) sized 3 by 2 the exclusive ends are 5 and 7, so a merge
			// (1,4)-(3,9) becomes (2,5)-(3,6), stored as (0,0)-(1,1).
			int mergeCellCount = GetMergeCellCount();
			if (mergeCellCount > 0)
			{
				int cell_startX = clipData.sx;
				int cell_endX = cell_startX + clipData.xcnt;
				int cell_startY = clipData.sy;
				int cell_endY = cell_startY + clipData.ycnt;
				int sx1, sy1, ex1, ey1, i;
				for (i = 0; i < mergeCellCount; i++)
				{
					sx1 = sy1 = ex1 = ey1 = -1;
					GetMergeCell(i, ref sx1, ref sy1, ref ex1, ref ey1);
					if (ex1 < cell_startX || sx1 >= cell_endX
						|| ey1 < cell_startY || sy1 >= cell_endY)
					{
						continue;
					}
					if (sx1 < cell_startX)
					{
						sx1 = cell_startX;
					}
					if (sy1 < cell_startY)
					{
						sy1 = cell_startY;
					}
					if (ex1 >= cell_endX)
					{
						ex1 = cell_endX - 1;
					}
					if (ey1 >= cell_endY)
					{
						ey1 = cell_endY - 1;
					}
					RectArea rectArea = new RectArea();
					rectArea.sx = sx1 - cell_startX;
					rectArea.ex = ex1 - cell_startX;
					rectArea.sy = sy1 - cell_startY;
					rectArea.ey = ey1 - cell_startY;
					clipData.mergeList.Add(rectArea);
				}
			}
			// Block mode lets BlockPaste and CellPaste use this clip, and the temporary modes in
			// RowPaste and ColumnPaste reuse it too.
			clipData.clipMode = ClipMode.Block;
			return true;
		}
		/// <summary>
		/// ○ブロックの初期化
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="xCount"></param>
		/// <param name="yCount"></param>
		/// <returns></returns>
		internal bool BlockClear(int sx, int sy, int xCount, int yCount)
		{
			// Negative origins, empty sizes and blocks that end past column 16383 or row 1048575
			// are rejected.
			if (sx < 0 || sy < 0 || xCount < 1 || yCount < 1)
			{
				return false;
			}
			int ex = sx + xCount - 1;
			int ey = sy + yCount - 1;
			if (ex > 16383 || ey > 1048575)
			{
				return false;
			}
			int x = -1;
			int y = -1;
			bool ret = start(sx, sy);
			List<CT_c> cellList = new List<CT_c>();
			// Calculation-chain entries for the rectangle are cleared before its cells are
			// removed.
			this.xlsxBookData.CalcChainClear(this.worksheet, sx, sy, ex, ey);
			CT_row r = null;
			// Cells are only collected during the walk and removed afterwards, so no row changes
			// while start and next are still walking the sheet data.
			while (ret == true)
			{
				CT_c cell = null;
				ret = this.next(ref x, ref y, ref r, ref cell);
				if (ret == false || y > ey)
				{
					break;
				}
				if (x < sx || x > ex)
				{
					continue;
				}
				cellList.Add(cell);
			}
			r = null;
			// Cells are removed from the last collected back to the first, with the row lookup
			// reused while consecutive cells share a row; a row that SelectRow does not find is
			// skipped.
			for (int i = cellList.Count - 1; i >= 0;i--)
			{
				x = cellList[i].rx;
				y = cellList[i].ry;
				if (r == null || r.ry != y)
				{
					r = SelectRow(y, false);
				}
				if (r != null)
				{
				    r.RemoveCell(x);
				}
			}
			cellList.Clear();
			return true;
		}
		/// <summary>
		/// ○ブロックのPaste
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal bool BlockPaste(int sx, int sy)
		{
			XlsxClipData clipData = xlsxBookData.clipData;
			// Only a Block clip is accepted, and it must fit entirely: a clip 4 columns wide
			// pasted at sx 16381 is rejected because its last column would be 16384.
			if (clipData.clipMode != ClipMode.Block)
			{
				return false;
			}
			if (sx + clipData.xcnt - 1 > 16383)
			{
				return false;
			}
			if (sy + clipData.ycnt - 1 > 1048575)
			{
				return false;
			}
			int x = -1;
			int y = -1;
			// The target rectangle is cleared first so that cells absent from the clip do not
			// survive in the pasted area.
			BlockClear(sx, sy, clipData.xcnt, clipData.ycnt);
			CT_row row = null;
			int count = clipData.blockList.Count;
			for (int i = 0; i < count;i++)
			{
				CT_c newCell = clipData.blockList[i];
				// Each clipped cell keeps its offset from the clip origin: a cell clipped at (3,6)
				// from origin (2,5), pasted at (10,20), is created at (11,21); rows are created as
				// needed and reused for consecutive cells.
				x = clipData.blockList[i].rx - clipData.sx + sx;
				y = clipData.blockList[i].ry - clipData.sy + sy;
				if (row == null || row.ry != y)
				{
					row = SelectRow(y, true);
				}
				row.CreateCell(x, clipData.blockList[i], true);
			}
			int minX = sx;
			int minY = sy;
			int maxX = sx + clipData.xcnt - 1;
			int maxY = sy + clipData.ycnt - 1;

			// A second walk over the pasted rectangle moves each formula by the distance between
			// the clip origin and the paste origin, and cells without formulas are skipped.
			bool ret = start(sx, sy);
			while (ret == true)
			{
				CT_row r = null;
				CT_c cell = null;
				ret = next(ref x, ref y, ref r, ref cell);
				if (ret == false || y > maxY)
				{
					break;
				}
				if (x < minX || x > maxX || cell == null || cell.f == null)
				{
					continue;
				}
				int deltaSX = minX - clipData.sx;
				int deltaSY = minY - clipData.sy;
				if (cell.f != null)
				{
					cell.f.LoadCtrlString();
					cell.f.ChangeCtrlAddress(worksheet.ownSheetIndex, 0, 0, 0, 0, deltaSX, deltaSY, false);
				}
				// A shared formula base gets a fresh shared index just above the sheet's current
				// maximum, so the pasted group stays apart from the group it was copied from, and
				// its ref range is shifted by the same distance.
				if (XlsxBaseAttr.IsValid(cell.f.si) && XlsxBaseAttr.IsValid(cell.f.reference))
				{
					int source_internalsi = cell.f.internalsi;
					((CT_sheetData)cell.parent.parent).maxSharedIndex++;
					cell.f.internalsi = ((CT_sheetData)cell.parent.parent).maxSharedIndex;
					cell.f.si.value = cell.f.internalsi.ToString();
					CT_f cellf = cell.f;
					int modify_pos = FormulaCtrl.ChangeAddressXYW(
						0, 0, 0, 0, deltaSX, deltaSY,
						ref cellf.rsx, ref cellf.rsy, 3,
						ref cellf.rex, ref cellf.rey, 3,
						false);
					if (modify_pos != (int)CalcSheet.CalcAdrFlag.EXCEL_NO_CHANGE)
					{
						cellf.reference.value = XlsxShared.SetRefAddress(cellf.rsx, cellf.rsy, cellf.rex, cellf.rey);
						cellf.SetSharedRef();
					}
					// Cells inside both the base's new range and the pasted rectangle that still
					// carry the old index are re-linked to the new index and its si attribute.
					for (int i = cell.f.rsy; i <= cell.f.rey; i++)
					{
						if (i < minY)
						{
							continue;
						}
						if (i > maxY)
						{
							break;
						}
						for (int k = cell.f.rsx; k <= cell.f.rex; k++)
						{
							if (k < minX)
							{
								continue;
							}
							if (k > maxX)
							{
								break;
							}
							CT_c tempCell = this.worksheet.sheetData.SelectCell(k, i);
							if (tempCell != null && tempCell.f != null
								&& tempCell.f.si.value != null && tempCell.f.internalsi == source_internalsi)
							{
								tempCell.f.internalsi = cell.f.internalsi;
								tempCell.f.si = cell.f.si;
								tempCell.f.LearnAttribute("si", null, cell.f.si, true, -1);
							}
						}
					}
				}
			}
			// Merges over the whole pasted rectangle are first set with deleteThisData true, then
			// each clipped merge is set again at its offset from the paste origin.
			SetMergeCell(minX, minY, maxX, maxY, true);
			int clipMergeCount = clipData.mergeList.Count;
			if (clipMergeCount > 0)
			{
				for (int i = 0; i < clipMergeCount; i++)
				{
					RectArea rectAreaClip = clipData.mergeList[i];
					SetMergeCell(rectAreaClip.sx + minX, rectAreaClip.sy + minY,
						rectAreaClip.ex + minX, rectAreaClip.ey + minY, false);
				}
			}
			return true;
		}
		/// <summary>
		/// ○罫線書式
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <param name="borderPosition"></param>
		/// <returns></returns>
		internal bool BorderLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine, int borderPosition)
		{
			// A null border or a position outside the MasterForSet range is rejected before any
			// cell is touched; otherwise only the chosen side of the key is filled, and ChangeXfno
			// merges it into each cell.
			if (borderDefine == null)
			{
				return false;
			}
			BorderKey borderKey = new BorderKey();
			if (borderPosition < 0 || borderPosition >= (int)MasterForSet.max)
			{
				return false;
			}
			borderKey.pos[borderPosition] = borderDefine;
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeBorder, borderKey);
		}
		/// <summary>
		/// ○上罫線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <returns></returns>
		internal bool OverLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// The top side for every cell of the range.
			return BorderLine(sx, sy, ex, ey, borderDefine, (int)MasterForSet.top);
		}
		/// <summary>
		/// ○下罫線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <returns></returns>
		internal bool UnderLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// The bottom side for every cell of the range.
			return BorderLine(sx, sy, ex, ey, borderDefine, (int)MasterForSet.bottom);
		}
		/// <summary>
		/// ○右罫線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <returns></returns>
		internal bool RightLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// The right side for every cell of the range.
			return BorderLine(sx, sy, ex, ey, borderDefine, (int)MasterForSet.right);
		}
		/// <summary>
		/// ○左罫線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <returns></returns>
		internal bool LeftLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// The left side for every cell of the range.
			return BorderLine(sx, sy, ex, ey, borderDefine, (int)MasterForSet.left);
		}
		/// <summary>
		/// ○斜線指定
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="ud"></param>
		/// <returns></returns>
		internal bool DiagLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine, int ud)
		{
			BorderKey borderKey = new BorderKey();
			borderKey.pos[(int)MasterForSet.slash] = borderDefine;
			// Only the two lowest bits of ud are kept, so ud 5 gives a diagonal value of 1.
			ud &= 3;
			borderKey.diagonal = (uint)ud;
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeBorder, borderKey);
		}
		/// <summary>
		/// ○結合線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <returns></returns>
		internal bool LtcLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// All four sides are set on every cell in the range, so inner cell edges get lines as
			// well as the outline.
			BorderKey borderKey = new BorderKey();
			borderKey.pos[(int)MasterForSet.bottom] = borderDefine;
			borderKey.pos[(int)MasterForSet.top] = borderDefine;
			borderKey.pos[(int)MasterForSet.right] = borderDefine;
			borderKey.pos[(int)MasterForSet.left] = borderDefine;
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeBorder, borderKey);
		}
		/// <summary>
		/// ○囲み罫線
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="borderDefine"></param>
		/// <returns></returns>
		internal bool BoxLine(int sx, int sy, int ex, int ey, BorderDefine borderDefine)
		{
			// A single cell, given by an end of -1 or an end equal to its start, gets all four
			// sides through LtcLine.
			if ((ex == -1 || sx == ex) && (ey == -1 || sy == ey))
			{
				return LtcLine(sx, sy, ex, ey, borderDefine);
			}
			if (ex == -1)
			{
				ex = sx;
			}
			if (ey == -1)
			{
				ey = sy;
			}
			// The four edges are drawn one by one and the first failure is returned; for
			// (1,1)-(3,2) the top runs along row 1 over columns 1 to 3, the sides down columns 1
			// and 3 over rows 1 to 2, and the bottom along row 2, and corner cells keep both sides
			// because MixBorderKey merges with the existing border.
			bool retValue;
			if ((retValue = OverLine(sx, sy, ex, sy, borderDefine)) == false)
			{
				return retValue;
			}
			if ((retValue = LeftLine(sx, sy, sx, ey, borderDefine)) == false)
			{
				return retValue;
			}
			if ((retValue = RightLine(ex, sy, ex, ey, borderDefine)) == false)
			{
				return retValue;
			}
			if ((retValue = UnderLine(sx, ey, ex, ey, borderDefine)) == false)
			{
				return retValue;
			}
			return true;
		}
		/// <summary>
		/// ○罫線消去
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <returns></returns>
		internal bool BorderClear(int sx, int sy, int ex, int ey)
		{
			// A null key makes MixBorderKey reset the border index to 0 and clear the border apply
			// bit in every cell of the range.
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeBorder, null);
		}

		/// <summary>
		/// The margin, page setup and print option calls are passed straight to the worksheet tree.
		/// </summary>
		internal bool SetPageMargins(double left, double right
			, double top, double bottom, double header, double footer)
		{
			return worksheet.SetPageMargins(left, right, top, bottom, header, footer);
		}
		internal bool GetPageMargins(ref double left, ref double right
			, ref double top, ref double bottom, ref double header, ref double footer)
		{
			return worksheet.GetPageMargins(ref left, ref right, ref top, ref bottom, ref header, ref footer);
		}
		internal bool SetPageSetup(int paperSize, int scale, int orientation, int pageOrder)
		{
			return worksheet.SetPageSetup(paperSize, scale, orientation, pageOrder);
		}
		internal bool GetPageSetup(ref int paperSize, ref int scale, ref int orientation
			, ref int pageOrder)
		{
			return worksheet.GetPageSetup(ref paperSize, ref scale, ref orientation, ref pageOrder);
		}
		internal bool SetPrintOptions(int centerMode)
		{
			return worksheet.SetPrintOptions(centerMode);
		}
		internal bool GetPrintOptions(ref int centerMode)
		{
			return worksheet.GetPrintOptions(ref centerMode);
		}
		/// <summary>
		/// ○列書式番号の取得
		/// </summary>
		/// <param name="sx"></param>
		/// <returns></returns>
		internal int GetColXfNo(int sx)
		{
			// The column format comes from the worksheet's column elements, while the row format
			// below comes from the sheet data rows.
			return worksheet.GetColXfNo(sx);
		}
		/// <summary>
		/// ○行書式番号の取得
		/// </summary>
		/// <param name="sy"></param>
		/// <returns></returns>
		internal int GetRowXfNo(int sy)
		{
			return worksheet.sheetData.GetRowXfNo(sy);
		}
		/// <summary>
		/// ○書式定義
		/// </summary>
		/// <param name="sx"></param>
		/// <param name="sy"></param>
		/// <param name="ex"></param>
		/// <param name="ey"></param>
		/// <param name="fontKey"></param>
		/// <returns></returns>
		internal bool SetFont(int sx, int sy, int ex, int ey, FontKey fontKey)
		{
			// All these setters go through ChangeXfno, and a null key clears that kind of
			// formatting for the range.
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeFont, fontKey);
		}
		internal bool SetFill(int sx, int sy, int ex, int ey, FillKey fillKey)
		{
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeFill, fillKey);
		}
		internal bool SetNumFmt(int sx, int sy, int ex, int ey, NumFmtKey numFmtKey)
		{
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeNumFmt, numFmtKey);
		}
		internal bool SetCellStyle(int sx, int sy, int ex, int ey, CellStyleKey cellStyleKey)
		{
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeCellStyle, cellStyleKey);
		}
		internal bool SetAlignment(int sx, int sy, int ex, int ey, AlignmentKey alignmentKey)
		{
			return ChangeXfno(sx, sy, ex, ey, ChangeXfnoMode.ChangeAlignment, alignmentKey);
		}

		/// <summary>
		/// Collects template variable cells and text boxes into varName and clears them; each
		/// cleared cell keeps its own style index, or -1 when it has no s attribute.
		/// </summary>
		internal bool ClearVarName()
		{
			int sx = -1;
			int sy = -1;
			bool bret = start(0, 0);
			XlsxCellValue cellValue = new XlsxCellValue();
			cellValue.valueType = XlsxCellValueType.Clear;
			while (bret == true)
			{
				CT_row row = null;
				CT_c cell = null;
				bret = next(ref sx, ref sy, ref row, ref cell);
				if (bret == false)
				{
					break;
				}
				// Bits of XlsxVarName.insertMode switch parts off: with the 4 bit set,
				// shared-string cells are not treated as keywords, with the 1 bit set str cells
				// are not, and with the 2 bit set text boxes are not.
				if (cell.vMode != (short)CELLVMODE.NONE && cell.t != null && String.Compare(cell.t.value, "s") == 0 && (XlsxVarName.insertMode & 4) == 0)
				{
					// This branch takes the shared string index from the parsed value.
					int vVal = cell.vValue;
					string sString = xlsxBookData.GetSharedString((int)vVal);
					if (XlsxVarName.IsKeyWord(sString) == true)
					{
						XlsxVarNameDef varNameDef = new XlsxVarNameDef();
						varNameDef.name = sString;
						varNameDef.sx = cell.rx;
						varNameDef.sy = cell.ry;
						varNameDef.xf = cell.internals;
						// The keyword, position and style index are recorded through
						// SearchVarNameNo with true before the cell is cleared.
						varName.SearchVarNameNo(varNameDef, true);
						cellValue.xfno = XlsxBaseAttr.IsValid(cell.s) ? cell.internals : -1;
						cell.ClearCell(cellValue);
					}
				}
				else if (cell.t != null && cell.v != null)
				{
					// Here the shared string index is parsed from the v node text.
					if ((XlsxVarName.insertMode & 4) == 0 && String.Compare(cell.t.value, "s") == 0)
					{
						int vVal = 0;
						int.TryParse(cell.v.nodeValue, out vVal);
						string sString = xlsxBookData.GetSharedString((int)vVal);
						if (XlsxVarName.IsKeyWord(sString) == true)
						{
							XlsxVarNameDef varNameDef = new XlsxVarNameDef();
							varNameDef.name = sString;
							varNameDef.sx = cell.rx;
							varNameDef.sy = cell.ry;
							varNameDef.xf = cell.internals;
							varName.SearchVarNameNo(varNameDef, true);
							cellValue.xfno = XlsxBaseAttr.IsValid(cell.s) ? cell.internals : -1;
							cell.ClearCell(cellValue);
						}
					}
					else if ((XlsxVarName.insertMode & 1) == 0 && String.Compare(cell.t.value, "str") == 0
						&& XlsxVarName.IsKeyWord(cell.v.nodeValue) == true)
					{
						// Formula string results of type str are matched on their value text
						// itself.
						XlsxVarNameDef varNameDef = new XlsxVarNameDef();
						varNameDef.name = cell.v.nodeValue;
						varNameDef.sx = cell.rx;
						varNameDef.sy = cell.ry;
						varNameDef.xf = cell.internals;
						varName.SearchVarNameNo(varNameDef, true);
						cellValue.xfno = XlsxBaseAttr.IsValid(cell.s) ? cell.internals : -1;
						cell.ClearCell(cellValue);
					}
				}
			}
			if ((XlsxVarName.insertMode & 2) == 0)
			{
				int drawCount = GetDrawCount();
				for (int i = 0; i < drawCount; i++)
				{
					XlsxDrawValue drawValue = GetDrawValue(i);
					if (drawValue == null)
					{
						continue;
					}
					if (drawValue.isTextBox == false)
					{
						continue;
					}
					// Only text boxes with exactly one paragraph whose first run is a keyword are
					// taken.
					if (drawValue.txBody.ps.Count != 1)
					{
						continue;
					}
					XlsxDrawTxBody_p p = drawValue.txBody.ps[0];
					int pRCount = p.rs.Count;
					if (pRCount < 1)
					{
						continue;
					}
					XlsxDrawTxBody_r r = p.rs[0];
					if (r == null || r.t == null)
					{
						continue;
					}
					if (XlsxVarName.IsKeyWord(r.t) == false)
					{
						continue;
					}
					CT_txBody t = drawValue.txBody_DontTouch;
					if (t == null)
					{
						continue;
					}
					XlsxVarNameDef varNameDef = new XlsxVarNameDef();
					varNameDef.name = r.t;
					// With more than one run, the first run must be exactly XlsxVarName.keyWord,
					// and the variable name is the text of the remaining runs joined: the keyword
					// run followed by abc and def gives abcdef.
					if (pRCount >= 2)
					{
						if (String.Compare(r.t, XlsxVarName.keyWord) != 0)
						{
							continue;
						}
						StringBuilder sb = new StringBuilder();
						for (int j = 1; j < pRCount; j++)
						{
							XlsxDrawTxBody_r r2 = p.rs[j];
							if (r2 != null && r2.t != null)
							{
								sb.Append(r2.t);
							}
						}
						varNameDef.name = sb.ToString();
					}
					// The shape text is emptied through txBody_DontTouch, and the definition
					// carries positions and style -1 with txtBoxId 1, so it points at the text box
					// rather than at a cell.
					t.ChangeString("");
					varNameDef.sx = -1;
					varNameDef.sy = -1;
					varNameDef.xf = -1;
					varNameDef.txtBoxId = 1;
					varNameDef.txBody = t;
					varName.SearchVarNameNo(varNameDef, true);
					if (pRCount >= 2)
					{
						// Runs after the first are dropped from the parsed paragraph, from the
						// last down to index 1.
						for(int k = pRCount - 1; k > 0; k --)
						{
							p.rs[k] = null;
							p.rs.RemoveAt(k);
						}
					}
				}
			}
			return true;
		}
		/// <summary>
		/// ○行の高さの取得
		/// </summary>
		/// <param name="sy">行index -1のときはSheetの標準の高さを返す</param>
		/// <returns></returns>
		internal bool GetRowHeight(int sy, ref double rowHeight)
		{
			// rowHeight is -1 unless a value is found; sy -1 reads the sheet default from
			// sheetFormatPr using the invariant culture.
			rowHeight = -1.0;
			if (sy == -1)
			{
				//標準高さ
				if (worksheet == null || worksheet.sheetFormatPr == null || worksheet.sheetFormatPr.defaultRowHeight.value == null)
				{
					return false;
				}
				double.TryParse(worksheet.sheetFormatPr.defaultRowHeight.value, NumberStyles.Float, CultureInfo.InvariantCulture, out rowHeight);
				return true;
			}
			return worksheet != null && worksheet.sheetData != null ? worksheet.sheetData.GetRowHeight(sy, ref rowHeight) : false;
		}
		/// <summary>
		/// ○行の高さの設定
		/// </summary>
		/// <param name="sy">行index -1のときはSheetの標準の高さを設定する</param>
		/// <returns></returns>
		internal bool SetRowHeight(int sy, double rowHeight)
		{
			// A negative height is refused here only for the default; single row heights are left
			// to the sheet data.
			if (sy == -1)
			{
				//標準高さ
				if (rowHeight < 0.0)
				{
					return false;
				}
				if (worksheet == null || worksheet.sheetFormatPr == null)
				{
					return false;
				}
				// LearnAttribute runs only when the attribute had no value before, so a newly set
				// default is registered on the element once.
				bool newCreated = (worksheet.sheetFormatPr.defaultRowHeight.value == null) ? true : false;
				worksheet.sheetFormatPr.defaultRowHeight.value = rowHeight.ToString(CultureInfo.InvariantCulture);
				if (newCreated == true)
				{
					worksheet.sheetFormatPr.LearnAttribute("defaultRowHeight", null, worksheet.sheetFormatPr.defaultRowHeight, false, -1);
				}
				return true;
			}
			return worksheet != null && worksheet.sheetData != null ? worksheet.sheetData.SetRowHeight(sy, rowHeight) : false;
		}
		/// <summary>
		/// ○列の幅の取得
		/// </summary>
		/// <param name="sx">列index -1のときはSheetの標準の幅を返す</param>
		/// <returns></returns>
		internal bool GetColWidth(int sx, ref double colWidth)
		{
			// An absent or empty default width gives -1 and false.
			if (sx == -1)
			{
				//標準幅
				if (worksheet != null && worksheet.sheetFormatPr != null
					&& XlsxBaseAttr.IsValid(worksheet.sheetFormatPr.defaultColWidth))
				{
					if (worksheet.sheetFormatPr.defaultColWidth.value != null)
					{
						if (string.IsNullOrEmpty(worksheet.sheetFormatPr.defaultColWidth.value))
						{
							colWidth = -1.0;
							return false;
						}
						double.TryParse(worksheet.sheetFormatPr.defaultColWidth.value, NumberStyles.Float, CultureInfo.InvariantCulture, out colWidth);
						return true;
					}
				}
				colWidth = -1.0;
				return false;
			}
			return worksheet != null ? worksheet.GetColWidth(sx, ref colWidth) : false;
		}
		/// <summary>
		/// ○列の幅の設定
		/// </summary>
		/// <param name="sx">列index -1のときはSheetの標準の幅を設定する</param>
		/// <returns></returns>
		internal bool SetColWidth(int sx, double colWidth)
		{
			// A negative width is refused both for the default and for single columns.
			if (colWidth < 0.0)
			{
				return false;
			}
			if (sx == -1)
			{
				//標準幅
				if (worksheet == null || worksheet.sheetFormatPr == null)
				{
					return false;
				}
				bool newCreated = (worksheet.sheetFormatPr.defaultColWidth.value == null) ? true : false;
				worksheet.sheetFormatPr.defaultColWidth.value = colWidth.ToString(CultureInfo.InvariantCulture);
				if (newCreated == true)
				{
					worksheet.sheetFormatPr.LearnAttribute("defaultColWidth", null, worksheet.sheetFormatPr.defaultColWidth, false, -1);
				}
				return true;
			}
			return worksheet != null ? worksheet.SetColWidth(sx, colWidth) : true;
		}
		/// <summary>
		/// ○ドローイングのファイル数
		/// </summary>
		/// <returns></returns>
		internal int GetDrawDataCount()
		{
			// Counts the anchor children of the drawing tree, whereas GetDrawCount counts the
			// loaded draw values.
			if (xlsxDrawing == null)
			{
				return 0;
			}
			if (xlsxDrawing.wsDr == null)
			{
				return 0;
			}
			return xlsxDrawing.wsDr.GetMainChildCount();
		}
		/// <summary>
		/// ○ドローイングの追加
		/// </summary>
		/// <param name="drawValue"></param>
		/// <returns></returns>
		internal bool CreateDrawData(XlsxDrawValue drawValue, int replaceIndex)
		{
			// Only pictures and shapes are accepted; on the first call the sheet gets a drawing
			// part, and a relationships part if it lacks one, and the drawing's relationship id is
			// set on the worksheet when it has no drawing reference.
			if (drawValue == null)
			{
				return false;
			}
			if (drawValue.DrawType != XlsxDrawType.Picture && drawValue.DrawType != XlsxDrawType.Shape)
			{
				return false;
			}
			if (xlsxDrawing == null)
			{
				if (sheetRelationships == null)
				{
					sheetRelationships = CreateRelationFile();
				}
				// The drawing part is named by the next free serial, so serial 3 gives
				// ../drawings/drawing3.xml as the relationship target.
				int serial = xlsxBookData.baseXlsxZip.GetNextSerial("xl/drawings/drawing");
				string target = string.Format("../drawings/drawing{0}.xml", serial);
				CT_Relationship relationship = sheetRelationships.CreateRelationship("drawing", target);
				CreateDrawing(serial, new DOMPARAM());
				if (worksheet != null && worksheet.drawing == null)
				{
					worksheet.SetDrawing(relationship.Id.value);
				}
			}
			if (xlsxDrawing.wsDr == null)
			{
				return false;
			}
			string imagePrefix = "";
			string imageFileName = "";
			XmlsEntry mediaEntry = null;
			int imageSerial = -1;
			CT_twoCellAnchor twoCellAnchor = null;
			if (drawValue.DrawType == XlsxDrawType.Picture && drawValue.fileName != null)
			{
				int sepPos = 0, dotPos = 0;
				string pathStr = drawValue.fileName;
				// The last path separator and the last dot are located; a name without a dot
				// leaves dotPos at 0 and is rejected, as is a name whose only dot is its first
				// character.
				for (int i = 0; i < pathStr.Length; i++)
				{
					if (pathStr[i] == '\\' || pathStr[i] == '/')
					{
						sepPos = i;
					}
					if (pathStr[i] == '.')
					{
						dotPos = i;
					}
				}
				if (dotPos == 0)
				{
					return false;
				}
				string exStr = pathStr.Substring(dotPos);
				int mediaExtentionFlags = 0;
				// Extensions are matched case-sensitively, so .JPG maps to no flag and is rejected
				// by the default case below; .bmp and .dib are stored with the png suffix and .pct
				// with the emf suffix.
				switch (exStr)
				{
					case ".jpeg":
					case ".jpg":
						mediaExtentionFlags = MediaExtentionJpg;
						break;
					case ".gif":
						mediaExtentionFlags = MediaExtentionGif;
						break;
					case ".png":
					case ".bmp":
					case ".dib":
						mediaExtentionFlags = MediaExtentionPng;
						break;
					case ".wmf":
						mediaExtentionFlags = MediaExtentionWmf;
						break;
					case ".pct":
					case ".emf":
						mediaExtentionFlags = MediaExtentionEmf;
						break;
					case ".tiff":
					case ".tif":
						mediaExtentionFlags = MediaExtentionTiff;
						break;
				}
				switch (mediaExtentionFlags)
				{
					case MediaExtentionJpg:
						imagePrefix = ".jpeg";
						break;
					case MediaExtentionGif:
						imagePrefix = ".gif";
						break;
					case MediaExtentionPng:
						imagePrefix = ".png";
						break;
					case MediaExtentionWmf:
						imagePrefix = ".wmf";
						break;
					case MediaExtentionEmf:
						imagePrefix = ".emf";
						break;
					case MediaExtentionTiff:
						imagePrefix = ".tiff";
						break;
					default:
						return false;
				}
				// Each media kind's content type default is registered once per workbook, tracked
				// by its bit in validContentTypeFlags.
				if ((xlsxBookData.validContentTypeFlags & mediaExtentionFlags) == 0)
				{
					xlsxBookData.validContentTypeFlags |= (uint)mediaExtentionFlags;
					switch (mediaExtentionFlags)
					{
						case MediaExtentionJpg:
							xlsxBookData.contentTypes.CreateDefault("jpeg", "image/jpeg", false);
							break;
						case MediaExtentionGif:
							xlsxBookData.contentTypes.CreateDefault("gif", "image/gif", false);
							break;
						case MediaExtentionPng:
							xlsxBookData.contentTypes.CreateDefault("png", "image/png", false);
							break;
						case MediaExtentionWmf:
							xlsxBookData.contentTypes.CreateDefault("wmf", "image/x-wmf", false);
							break;
						case MediaExtentionEmf:
							xlsxBookData.contentTypes.CreateDefault("emf", "image/x-emf", false);
							break;
						case MediaExtentionTiff:
							xlsxBookData.contentTypes.CreateDefault("tiff", "image/tiff", false);
							break;
						default:
							return false;
					}
				}
				imageFileName = pathStr.Substring(sepPos + 1);
				byte[] bytes = null;
				// The whole file is read into memory, and the stream is disposed in finally, also
				// when an empty file returns false.
				FileStream file = new FileStream(drawValue.fileName, FileMode.Open, FileAccess.Read);
				try
				{
					if (file.Length == 0)
					{
						return false;
					}
					bytes = new byte[file.Length];
					file.Read(bytes, 0, (int)file.Length);
				}
				finally
				{
					if (file != null) ((IDisposable)file).Dispose();
				}
				// The image is stored under the next free media serial with the chosen suffix, so
				// serial 2 and a .jpg source give xl/media/image2.jpeg.
				int serial = xlsxBookData.baseXlsxZip.GetNextSerial("xl/media/image");
				string fileString = string.Format("{0}{1}{2}", "xl/media/image", serial, imagePrefix);
				mediaEntry = xlsxBookData.AppendEntry(fileString, bytes, (uint)((bytes != null) ? bytes.Length : 0));
				imageSerial = serial;
			}
			// The anchor is created with the oneCell mode string and the draw value, and its first
			// child holds the pic or sp element filled in below.
			twoCellAnchor = xlsxDrawing.wsDr.CreateTwoCellAnchor("xdr:twoCellAnchor", "oneCell", drawValue);
			if (twoCellAnchor == null)
			{
				return false;
			}

			DrawParam drawParam = new DrawParam((XlsxBaseDrw)twoCellAnchor.GetFirstChild());

			int drawCount = xlsxDrawing.wsDr.GetMainChildCount();
			// Ids continue from the counter set in LoadRelationships and never go below 2.
			xlsxDrawing.maxId++;
			if (xlsxDrawing.maxId < 2)
			{
				xlsxDrawing.maxId = 2;
			}
			if (drawValue.DrawType == XlsxDrawType.Picture)
			{
				// A picture gets a name from the anchor count, the source file name as its
				// description, and an image relationship whose id goes into the blip embed
				// attribute.
				drawParam.pic.nvPicPr.cNvPr.id.value = xlsxDrawing.maxId.ToString();
				drawParam.pic.nvPicPr.cNvPr.name.value = string.Format("図 {0}", drawCount + 1);
				drawParam.pic.nvPicPr.cNvPr.descr.value = imageFileName;
				if (xlsxDrawing.drawingRelationships == null)
				{
					xlsxDrawing.drawingRelationships = xlsxDrawing.CreateRelationFile();
				}
				string txTarget = string.Format("../media/image{0}{1}", imageSerial, imagePrefix);
				CT_Relationship tRelationship = xlsxDrawing.drawingRelationships.CreateRelationship("image", txTarget);
				tRelationship.xmlsEntry = mediaEntry;
				drawParam.pic.blipFill.blip.r_embed.value = tRelationship.Id.value;
				twoCellAnchor.SetModify();
				xlsxDrawing.LoadDrawTableSingle(twoCellAnchor);
				return true;
			}
			else
			{
				drawParam.sp.nvSpPr.cNvPr.id.value = xlsxDrawing.maxId.ToString();
				drawParam.sp.nvSpPr.cNvPr.name.value = string.Format("図形 {0}", drawCount + 1);
				twoCellAnchor.SetModify();
				// A shape gets only an id and a name from the anchor count before it is loaded
				// into the drawing's draw table.
				xlsxDrawing.LoadDrawTableSingle(twoCellAnchor);
				return true;
			}
		}
		/// <summary>
		/// ○PrintrSettingsBinの取得
		/// </summary>
		internal bool GetPrinterSettingsBin(ref XlsxPrinterSettingsBin printerSettingsBin)
		{
			// The binary is found by following pageSetup's r:id through the sheet relationships to
			// its package entry; size and data are reset before those lookups, so a later false
			// result leaves them at 0 and null.
			if (printerSettingsBin == null)
			{
				return false;
			}
			if (worksheet.pageSetup == null)
			{
				return false;
			}
			//PageSetup
			printerSettingsBin.size = 0;
			printerSettingsBin.data = null;
			if (XlsxBaseAttr.IsValid(worksheet.pageSetup.r_id) == false)
			{
				return false;
			}
			int index = -1;
			CT_Relationship ctRelationship = sheetRelationships.SelectId(worksheet.pageSetup.r_id.value, ref index);
			if (ctRelationship == null)
			{
				return false;
			}
			XmlsEntry tempEntry = xlsxBookData.SearchEntry(null, XlsxShared.RootPathConvert(ctRelationship.Target.value, false));
			if (tempEntry == null)
			{
				return false;
			}
			printerSettingsBin.data = tempEntry.fileData;
			printerSettingsBin.size = tempEntry.fileDataSize;
			return true;
		}
		/// <summary>
		/// ○PrinterSettingsBinの設定
		/// </summary>
		/// <param name="printerSettingsBin"></param>
		/// <returns></returns>
		internal bool SetPrinterSettingsBin(XlsxPrinterSettingsBin printerSettingsBin)
		{
			// A missing pageSetup is created with -1 for every value before its r:id is examined.
			if (printerSettingsBin == null)
			{
				return false;
			}
			if (worksheet.pageSetup == null)
			{
				worksheet.SetPageSetup(-1, -1, -1, -1);
			}
			// With an existing r:id, the referenced entry's bytes are replaced by a copy of size
			// bytes from data, so data must hold at least that many.
			if (!string.IsNullOrEmpty(worksheet.pageSetup.r_id.value))
			{
				int index = -1;
				CT_Relationship ctRelationship = sheetRelationships.SelectId(worksheet.pageSetup.r_id.value, ref index);
				if (ctRelationship == null)
				{
					return false;
				}
				XmlsEntry tempEntry = xlsxBookData.SearchEntry(null, XlsxShared.RootPathConvert(ctRelationship.Target.value, false));
				if (tempEntry == null)
				{
					return false;
				}
				tempEntry.fileData = null;
				tempEntry.fileDataSize = printerSettingsBin.size;
				tempEntry.fileData = new byte[tempEntry.fileDataSize];
				Array.Copy(printerSettingsBin.data, tempEntry.fileData, tempEntry.fileDataSize);
			}
			else
			{
				// Otherwise a new printer settings part is created under the next serial and
				// linked through a new relationship whose id goes into pageSetup.
				int serial = xlsxBookData.baseXlsxZip.GetNextSerial("xl/printerSettings/printerSettings");
				if (sheetRelationships == null)
				{
					sheetRelationships = CreateRelationFile();
				}
				string target = string.Format("../printerSettings/printerSettings{0}.bin", serial);
				CT_Relationship ctRelationship = sheetRelationships.CreateRelationship("printerSettings", target);
				worksheet.pageSetup.r_id.value = ctRelationship.Id.value;
				xlsxBookData.AppendEntry(XlsxShared.RootPathConvert(target, false), printerSettingsBin.data, printerSettingsBin.size);

				// The bin default content type is created once; when the ContentTypeDefault bit is
				// also set, it is cleared and CreateDefault is called again with true.
				if ((xlsxBookData.validContentTypeFlags & ContentTypePrinterSettings) == 0)
				{
					xlsxBookData.validContentTypeFlags |= ContentTypePrinterSettings;
					xlsxBookData.contentTypes.CreateDefault("bin", XlsxInitial.printerSettings, false);
				}
				if ((xlsxBookData.validContentTypeFlags & ContentTypePrinterSettings) != 0 && (xlsxBookData.validContentTypeFlags & ContentTypeDefault) != 0)
				{
					xlsxBookData.validContentTypeFlags &= ~ContentTypeDefault;
					xlsxBookData.contentTypes.CreateDefault("bin", XlsxInitial.printerSettings, true);
				}
			}
			return true;
		}
		internal CT_Relationships CreateRelationFile()
		{
			// Appends an empty relationships part named after this sheet's part and points
			// relsXmlsEntry at it; the returned tree is marked modified so that it is written out.
			InternalFileName ifn = new InternalFileName(xmlsEntry.fullName);
			String relsName = ifn.GetRelationsipsFileName();
			relsXmlsEntry = xlsxBookData.AppendEntry(relsName, (string)null, XlsxInitial.Relationships);
			XlsxNode node = new XlsxNode();
			node.Attach(relsXmlsEntry.DOMParam.root, false);
			CT_Relationships rel = new CT_Relationships(node, null);
			rel.SetModify();
			return rel;
		}
		/// <summary>
		/// ○数式の共有展開
		/// </summary>
		internal bool ExpandSharedFormula(CT_c expandCell, CT_c baseCell, bool absoluteChange)
		{
			// Needs a base cell that starts a shared range, and expandCell must already have a
			// formula element.
			if (baseCell == null || baseCell.f == null || baseCell.f.rsx < 0)
			{
				return false;
			}
			//clear f
			if (!XlsxBaseAttr.IsValid(expandCell.f.si))
			{
				expandCell.f.si = new XlsxBaseAttr();
			}
			expandCell.f.si.value = "";

			if (!XlsxBaseAttr.IsValid(expandCell.f.t))
			{
				expandCell.f.t = new XlsxBaseAttr();
			}
			expandCell.f.t.value = "";

			if (!XlsxBaseAttr.IsValid(expandCell.f.reference))
			{
				expandCell.f.reference = new XlsxBaseAttr();
			}
			expandCell.f.reference.value = "";

			// si, t and ref are emptied before SetSharedRef so the cell no longer belongs to the
			// shared group.
			expandCell.f.SetSharedRef();
			// The base formula is moved by the cell's distance from the base: a base at (2,3) and
			// a cell at (2,7) pass a delta of (0,4) to ChangeCtrlAddress, together with
			// absoluteChange.
			int deltaSX = expandCell.rx - baseCell.rx;
			int deltaSY = expandCell.ry - baseCell.ry;
			expandCell.f.nodeValue = baseCell.f.nodeValue;
			expandCell.f.LoadCtrlString();
			expandCell.f.ChangeCtrlAddress(this.worksheet.ownSheetIndex, 0, 0, 0, 0, deltaSX, deltaSY, absoluteChange);
			// The shifted formula is written back to text and parsed again so that the text and
			// the parsed form agree.
			expandCell.f.FlashString();
			expandCell.f.LoadCtrlString();
			return true;
		}
		/// <summary>
		/// ○シートの関連情報ファイルのコピー
		/// </summary>
		/// <param name="sourceSheetData"></param>
		/// <returns></returns>
		internal bool CopyRelationFile(XlsxSheetData sourceSheetData)
		{
			//Relations
			sheetRelationships = CreateRelationFile();

			// Each source relationship is copied by type into the new relationships part: drawings
			// and their parts are duplicated under new serials, pivot tables are skipped, external
			// targets keep their target, and other internal parts are copied to new entries.
			XlsxBookData bookData = xlsxBookData;
			CT_Relationships ct_relationships = sourceSheetData.sheetRelationships;
			int ct_relationshipCount = ct_relationships.GetMainChildCount();
			for (int i_relationship = 0; i_relationship < ct_relationshipCount; i_relationship++)
			{
				CT_Relationship relationship = (CT_Relationship)ct_relationships.mainNodeList[i_relationship];
				uint validFlags = 0;
				XlsxRelationType relationType = bookData.GetRelationType(relationship.Type.value, ref validFlags);
				switch (relationType)
				{
					case XlsxRelationType.Drawing:
						{
							if (sourceSheetData.xlsxDrawing != null)
							{
								// The new drawing target keeps the source target's form with the
								// new serial, and its tree is built from the source drawing's DOM.
								int serial = bookData.baseXlsxZip.GetNextSerial("xl/drawings/drawing");
								string target = XlsxShared.ChangeTargetFileName(relationship.Target.value, serial);
								CT_Relationship tempRelationship = sheetRelationships.Import(relationship, target);
								CreateDrawing(serial, sourceSheetData.xlsxDrawing.xmlsEntry.DOMParam);
								// The worksheet's drawing reference is pointed at the new
								// relationship only when it already has an r:id.
								if (worksheet.drawing.r_id.value != null)
								{
									worksheet.drawing.r_id.value = tempRelationship.Id.value;
								}
								if (sourceSheetData.xlsxDrawing.drawingRelationships != null)
								{
									xlsxDrawing.CopyRelationFile(sourceSheetData.xlsxDrawing, sourceSheetData.worksheet.ownSheetIndex, worksheet.ownSheetIndex);
								}
								xlsxDrawing.LoadDrawTableAll();
							}
							break;
						}
					case XlsxRelationType.PivotTable:
						break;
					default:
						{
							if (XlsxBaseAttr.IsValid(relationship.TargetMode) && relationship.TargetMode.value != null && string.Compare(relationship.TargetMode.value, "External") == 0)
							{
								sheetRelationships.Import(relationship, null);
							}
							else
							{
								XmlsEntry source = bookData.SearchEntry(null, XlsxShared.RootPathConvert(relationship.Target.value, false));
								if (source != null)
								{
									// The serial is requested for the name that
									// ChangeTargetFileName returns with -1, and the copy is named
									// with that serial.
									int serial = bookData.baseXlsxZip.GetNextSerial(XlsxShared.RootPathConvert(XlsxShared.ChangeTargetFileName(relationship.Target.value, -1), false));
									string target = XlsxShared.ChangeTargetFileName(relationship.Target.value, serial);
									CT_Relationship tempRelationship = sheetRelationships.Import(relationship, target);
									XmlsEntry entry = bookData.CopyEntry(XlsxShared.RootPathConvert(target, false), source);
									tempRelationship.xmlsEntry = entry;
									switch(relationType)
									{
										case XlsxRelationType.Table:
										{
											bookData.contentTypes.CreateOverrideOfficedocument(XlsxShared.RootPathConvert(entry.fullName, true), ".spreadsheetml.table+xml");

											// A copied table gets a new table id, and a display
											// name built from ctTable.displayName, that id and _1,
											// before it is rewritten into its emptied root.
											int key = bookData.GetNextTableIdNo();
											XlsxNode node = new XlsxNode();
											node.Attach(entry.DOMParam.root, false);
											CT_table ctTable = new CT_table(node, null);
											ctTable.id.value = key.ToString();
											ctTable.displayName.value = string.Format("{0}_{1}_1", ctTable.displayName, key);

											XlsxNodeList list = new XlsxNodeList(entry.DOMParam.root);
											list.RemoveChild(null);
											ctTable.SetElementData(entry.DOMParam, null);
											ctTable = null;
											break;
										}
										case XlsxRelationType.Comments:
										{
											// A copied comments part gets its own content-type
											// override.
											bookData.contentTypes.CreateOverrideOfficedocument(XlsxShared.RootPathConvert(entry.fullName, true), ".spreadsheetml.comments+xml");
											break;
										}
									}
								}
							}
							break;
						}
				}
			}
			return true;
		}
		internal bool CreateDrawing(int Id, DOMPARAM domParam)
		{
			// Registers the content-type override and a new package entry for drawing Id, so Id 3
			// gives /xl/drawings/drawing3.xml, with the entry name dropping the leading slash.
			xlsxDrawing = new XlsxDrawing();
			xlsxDrawing.xlsxBookData = xlsxBookData;
			xlsxDrawing.relsXmlsEntry = null;
			string fileName = string.Format("/xl/drawings/drawing{0}.xml", Id);
			xlsxBookData.contentTypes.CreateOverrideOfficedocument(fileName, ".drawing+xml");
			xlsxDrawing.xmlsEntry = xlsxBookData.AppendEntry(fileName.Substring(1), (string)null, XlsxInitial.drawing);
			XlsxNode node = new XlsxNode();
			// A domParam with a root, as CopyRelationFile passes, supplies the drawing tree; an
			// empty DOMPARAM uses the new entry's initial content.
			if (domParam.root != null)
			{
				node.Attach(domParam.root, false);
			}
			else
			{
				node.Attach(xlsxDrawing.xmlsEntry.DOMParam.root, false);
			}
			xlsxDrawing.wsDr = new CT_wsDr(node, null);
			// The tree is marked modified so that it is written even if nothing is added to it.
			xlsxDrawing.wsDr.SetModify();
			return true;
		}
		/// <summary>
		/// These counting helpers return 0 when the worksheet or the collection element is absent.
		/// </summary>
		internal int GetMergeCellCount()
		{
			if (worksheet == null || worksheet.mergeCells == null)
			{
				return 0;
			}
			return worksheet.mergeCells.GetMainChildCount();
		}
		internal int GetRowBreaksCount()
		{
			if (worksheet == null || worksheet.rowBreaks == null)
			{
				return 0;
			}
			return worksheet.rowBreaks.GetMainChildCount();
		}
		internal int GetColBreaksCount()
		{
			if (worksheet == null || worksheet.colBreaks == null)
			{
				return 0;
			}
			return worksheet.colBreaks.GetMainChildCount();
		}
		internal int GetDrawCount()
		{
			if (xlsxDrawing == null || xlsxDrawing.wsDr == null)
			{
				return 0;
			}
			return xlsxDrawing.drawValueList.Count;
		}
		internal int GetColCount()
		{
			if (worksheet == null || worksheet.cols == null)
			{
				return 0;
			}
			return worksheet.cols.GetMainChildCount();
		}
		internal int GetRowCount()
		{
			if (worksheet == null || worksheet.sheetData == null)
			{
				return 0;
			}
			return worksheet.sheetData.GetMainChildCount();
		}
		/// <summary>
		/// GetCol and GetRow index the element lists directly, so callers must keep the index below
		/// GetColCount or GetRowCount.
		/// </summary>
		internal CT_col GetCol(int index)
		{
			return (CT_col)worksheet.cols.mainNodeList[index];
		}
		internal CT_row GetRow(int index)
		{
			return (CT_row)worksheet.sheetData.mainNodeList[index];
		}
		internal XlsxDrawValue GetDrawValue(int index)
		{
			// An out-of-range index gives null instead of an exception.
			if (index < 0 || index >= GetDrawCount())
			{
				return null;
			}
			return xlsxDrawing.drawValueList[index];
		}
		/// <summary>
		/// Merge bounds are taken from the parsed coordinates of the ref attribute, and the out
		/// values stay untouched when false is returned.
		/// </summary>
		internal bool GetMergeCell(int index, ref int sx, ref int sy, ref int ex, ref int ey)
		{
			int count = GetMergeCellCount();
			if (index < 0 || index >= count)
			{
				return false;
			}
			CT_mergeCell mergeCell = (CT_mergeCell)worksheet.mergeCells.mainNodeList[index];
			if (mergeCell != null && XlsxBaseAttr.IsValid(mergeCell.reference))
			{
				sx = mergeCell.rsx;
				sy = mergeCell.rsy;
				ex = mergeCell.rex;
				ey = mergeCell.rey;
				return true;
			}
			else
			{
				return false;
			}
		}
		/// <summary>
		/// The break position is the parsed id of the break element; the out value stays untouched
		/// when false is returned.
		/// </summary>
		internal bool GetColBreak(int index, ref int sx)
		{
			int count = GetColBreaksCount();
			if (index < 0 || index >= count)
			{
				return false;
			}
			CT_brk tempBrk = (CT_brk)worksheet.colBreaks.mainNodeList[index];
			if (tempBrk != null && XlsxBaseAttr.IsValid(tempBrk.id))
			{
				sx = tempBrk.internalId;
				return true;
			}
			else
			{
				return false;
			}
		}
		internal bool GetRowBreak(int index, ref int sy)
		{
			int count = GetRowBreaksCount();
			if (index < 0 || index >= count)
			{
				return false;
			}
			CT_brk tempBrk = (CT_brk)worksheet.rowBreaks.mainNodeList[index];
			if (tempBrk != null && XlsxBaseAttr.IsValid(tempBrk.id))
			{
				sy = tempBrk.internalId;
				return true;
			}
			else
			{
				return false;
			}
		}
		/// <summary>
		/// Gives the position of this object in the workbook's sheet list, compared by reference,
		/// or -1 when it is not in the list.
		/// </summary>
		internal int GetLocalSheetId()
		{
			int count = xlsxBookData.sheetDataList.Count;
			for (int i = 0; i < count; i++)
			{
				if (object.ReferenceEquals(this, xlsxBookData.sheetDataList[i]))
				{
					return i;
				}
			}
			return -1;
		}
		internal bool SetHeaderFooterMode(int mode)
		{
			return worksheet.SetHeaderFooterMode(mode);
		}
		internal bool SetHeaderFooter(string newSheetName, bool isFooterMode, int mode)
		{
			return worksheet.SetHeaderFooter(newSheetName, isFooterMode, mode);
		}

		/// <summary>
		/// Mode 0 reads the odd-page header, 1 the even-page header and 2 the first-page header;
		/// any other mode or a missing element gives an empty string.
		/// </summary>
		internal string GetHeaderString(int mode)
		{
			if (worksheet.headerFooter == null)
			{
				return "";
			}
			CT_headerFooter c = worksheet.headerFooter;
			string allStr = "";
			switch (mode)
			{
				case 0:
					allStr = c.oddHeader != null ? c.oddHeader.nodeValue : "";
					break;
				case 1:
					allStr = c.evenHeader != null ? c.evenHeader.nodeValue : "";
					break;
				case 2:
					allStr = c.firstHeader != null ? c.firstHeader.nodeValue : "";
					break;
			}
			return allStr;
		}
		/// <summary>
		/// The footer modes follow the header modes: 0 odd, 1 even and 2 first page.
		/// </summary>
		internal string GetFooterString(int mode)
		{
			if (worksheet.headerFooter == null)
			{
				return "";
			}
			CT_headerFooter c = worksheet.headerFooter;
			string allStr = "";
			switch (mode)
			{
				case 0:
					allStr = c.oddFooter != null ? c.oddFooter.nodeValue : "";
					break;
				case 1:
					allStr = c.evenFooter != null ? c.evenFooter.nodeValue : "";
					break;
				case 2:
					allStr = c.firstFooter != null ? c.firstFooter.nodeValue : "";
					break;
			}
			return allStr;
		}
		/// <summary>
		/// Renames through the workbook, passing the current name as the old one.
		/// </summary>
		internal bool SetSheetName(string newSheetName)
		{
			return xlsxBookData.RenameSheet(name, newSheetName);
		}
		internal string GetSheetName()
		{
			return name;
		}
		/// <summary>
		/// Only the first sheet view is changed; nothing is written when the parsed state already
		/// matches, and deselection writes an empty string.
		/// </summary>
		internal bool SetTabSelected(bool isTabSelect)
		{
			if (worksheet.sheetViews == null)
			{
				return false;
			}
			if (worksheet.sheetViews.GetMainChildCount() < 1)
			{
				return false;
			}
			CT_sheetView ctSheetView = (CT_sheetView)worksheet.sheetViews.GetFirstChild();
			int before = 0;
			if (XlsxBaseAttr.IsValid(ctSheetView.tabSelected))
			{
				int.TryParse(ctSheetView.tabSelected.value, out before);
			}
			if ((before == 0 && !isTabSelect) || (before == 1 && isTabSelect))
			{
				return true;
			}
			if (ctSheetView.tabSelected == null)
			{
				ctSheetView.tabSelected = new XlsxBaseAttr();
			}
			ctSheetView.tabSelected.value = isTabSelect ? "1" : "";
			ctSheetView.LearnAttribute("tabSelected", null, ctSheetView.tabSelected, true, -1);
			ctSheetView.SetModify();
			return true;
		}
		/// <summary>
		/// Missing views or a missing attribute mean that zeros are shown; a value that parses to
		/// 0, including text that fails to parse, means they are hidden.
		/// </summary>
		internal bool GetShowZeros()
		{
			if (worksheet.sheetViews == null)
			{
				return true;
			}
			if (worksheet.sheetViews.GetMainChildCount() < 1)
			{
				return true;
			}
			CT_sheetView ctSheetView = (CT_sheetView)worksheet.sheetViews.GetFirstChild();
			if (!XlsxBaseAttr.IsValid(ctSheetView.showZeros))
			{
				return true;
			}
			int showZeros;
			int.TryParse(ctSheetView.showZeros.value, out showZeros);
			if (showZeros == 0)
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// Scales outside 10 to 400 are refused, 100 is stored as an empty string, and
		/// zoomScaleNormal mirrors zoomScale.
		/// </summary>
		internal bool SetZoom(int scale)
		{
			if (scale < 10 || scale > 400)
			{
				return false;
			}
			if (worksheet.sheetViews == null)
			{
				return false;
			}
			if (worksheet.sheetViews.GetMainChildCount() < 1)
			{
				return false;
			}
			CT_sheetView ctSheetView = (CT_sheetView)worksheet.sheetViews.GetFirstChild();
			if (ctSheetView.zoomScale == null)
			{
				ctSheetView.zoomScale = new XlsxBaseAttr();
			}
			ctSheetView.zoomScale.value = scale == 100 ? "" : scale.ToString();
			if (ctSheetView.zoomScaleNormal == null)
			{
				ctSheetView.zoomScaleNormal = new XlsxBaseAttr();
			}
			ctSheetView.zoomScaleNormal.value = ctSheetView.zoomScale.value;
			ctSheetView.LearnAttribute("zoomScale", null, ctSheetView.zoomScale, true, -1);
			ctSheetView.LearnAttribute("zoomScaleNormal", null, ctSheetView.zoomScaleNormal, true, -1);
			ctSheetView.SetModify();
			return true;
		}
		/// <summary>
		/// With no attribute present, a request to show needs no change; showing writes an empty
		/// string and hiding writes 0.
		/// </summary>
		internal bool SetShowGridLines(bool isShow)
		{
			if (worksheet.sheetViews == null)
			{
				return false;
			}
			if (worksheet.sheetViews.GetMainChildCount() < 1)
			{
				return false;
			}
			CT_sheetView ctSheetView = (CT_sheetView)worksheet.sheetViews.GetFirstChild();
			if (ctSheetView.showGridLines == null)
			{
				if (isShow == true)
				{
					return true;
				}
			}
			if (ctSheetView.showGridLines == null)
			{
				ctSheetView.showGridLines = new XlsxBaseAttr();
			}
			ctSheetView.showGridLines.value = isShow ? "" : "0";
			ctSheetView.LearnAttribute("showGridLines", null, ctSheetView.showGridLines, true, -1);
			ctSheetView.SetModify();
			return true;
		}
		/// <summary>
		/// When a shared formula base lies at or after (sx, sy) but its range reaches past (ex,
		/// ey), the first remaining member beyond that corner becomes a new base for the rest of
		/// the range.
		/// </summary>
		internal bool MoveSharedFormulaBase(CT_c orgCell, int sx, int sy, int ex, int ey)
		{
			if (!orgCell.IsSharedFormulaBase())
			{
				return false;
			}
			if (orgCell.rx < sx || orgCell.ry < sy)
			{
				return false;
			}
			if (orgCell.f.rex <= ex && orgCell.f.rey <= ey)
			{
				return false;
			}
			int moveSX, moveEX, moveSY;
			// The search starts right of ex on the range's top row when the range reaches past ex,
			// otherwise below ey on its left column; a base at (2,2) with range to (6,4), ex 3 and
			// ey 4 starts the search at (4,2).
			if (orgCell.f.rex > ex)
			{
				moveSX = ex + 1;
				moveSY = orgCell.f.rsy;
			}
			else
			{
				moveSX = orgCell.f.rsx;
				moveSY = ey + 1;
			}
			moveEX = orgCell.f.rex;
			int moveEY = orgCell.f.rey;
			int tryX, tryY;
			// The original cell's row is reused while the row number matches, and missing rows are
			// skipped.
			CT_row row = ((CT_row)orgCell.parent);
			int rowY = row.ry;
			for (tryY = moveSY; tryY <= moveEY; tryY ++)
			{
				if (rowY != tryY)
				{
					row = SelectRow(tryY, false);
				}
				if (row == null)
				{
					continue;
				}
				rowY = row.ry;
				for (tryX = moveSX; tryX <= moveEX; tryX++)
				{
					// The original base position is skipped.
					if (tryX == orgCell.f.rsx && tryY == orgCell.f.rsy)
					{
						continue;
					}
					CT_c targetCell = row.SelectCell(tryX, false);
					if (targetCell != null && targetCell.f != null && targetCell.f.t.value != null
						&& orgCell.f.si.value != null
						&& string.Compare(targetCell.f.t.value, "shared") == 0
						&& string.Compare(targetCell.f.si.value, orgCell.f.si.value) == 0)
					{
						if (!XlsxBaseAttr.IsValid(targetCell.f.reference))
						{
							targetCell.f.reference = new XlsxBaseAttr();
						}
						// The first cell with the same si and t shared gets a ref from its own
						// position to the range end, (4,2)-(6,4) in the example, and the base
						// formula moved by its distance from the old base, (2,0); the search stops
						// there.
						targetCell.f.reference.value = XlsxShared.SetRefAddress(tryX, tryY,
							orgCell.f.rex, orgCell.f.rey);
						targetCell.f.LearnAttribute("ref", null, targetCell.f.reference, false, (int)CELLATTRREF.SHARED);
						targetCell.f.nodeValue = orgCell.f.nodeValue;
						targetCell.f.LoadCtrlString();
						targetCell.f.ChangeCtrlAddress(this.worksheet.ownSheetIndex, 0, 0, 0, 0, tryX - orgCell.f.rsx, tryY - orgCell.f.rsy, false);
						targetCell.f.FlashString();
						targetCell.f.LoadCtrlString();
						targetCell.f.SetSharedRef();
						return true;
					}
				}
			}
			return false;
		}
		private CT_row SelectRow(int sy, bool create)
		{
			return worksheet.sheetData.SelectRow(sy, create);
		}
		private CT_row CreateRow(int sy)
		{
			return worksheet.sheetData.CreateRow(sy, null);
		}
		internal CT_col SelectColumn(int rx)
		{
			return worksheet.SelectColumn(rx);
		}
		internal CT_col CreateColumn(ColumnKey columnKey)
		{
			return worksheet.CreateColumn(columnKey);
		}
		internal bool SetMergeCell(int sx, int sy, int ex, int ey, bool deleteThisData)
		{
			return worksheet.SetMergeCell(sx, sy, ex, ey, deleteThisData);
		}
		internal bool SetColBreak(int sx, bool deleteThisData)
		{
			return worksheet.SetColBreak(sx, deleteThisData);
		}
		internal bool SetRowBreak(int sy, bool deleteThisData)
		{
			return worksheet.SetRowBreak(sy, deleteThisData);
		}
		internal bool WriteValue(int sx, int sy, XlsxCellValue cellValue)
		{
			return worksheet.sheetData.WriteValue(sx, sy, cellValue);
		}
		/// <summary>
		/// A non-null string is written as a string value; otherwise value is written as a Long.
		/// </summary>
		internal bool WriteValue(int sx, int sy, int value, string s)
		{
			XlsxCellValue cellValue = new XlsxCellValue();
			if (s != null)
			{
				cellValue.valueType = XlsxCellValueType.String;
				cellValue.s = s;
			}
			else
			{
				cellValue.valueType = XlsxCellValueType.Long;
				cellValue.lVal = value;
			}
			return worksheet.sheetData.WriteValue(sx, sy, cellValue);
		}
		internal bool RemoveRow(int sy)
		{
			return worksheet.sheetData.RemoveRow(sy);
		}
		internal bool RemoveCell(int sx, int sy)
		{
			return worksheet.sheetData.RemoveCell(sx, sy);
		}


		/// <summary>
		/// start positions the sheet data cursor, next returns the following existing cell with its
		/// row and coordinates or false at the end, and top restarts from (0,0).
		/// </summary>
		internal bool start(int sx, int sy)
		{
			return worksheet.sheetData.start(sx, sy);
		}
		internal bool top()
		{
			return worksheet.sheetData.start(0, 0);
		}
		internal bool next(ref int sx, ref int sy, ref CT_row row, ref CT_c cell)
		{
			return worksheet.sheetData.next(ref sx, ref sy, ref row, ref cell);
		}
		internal bool GetLastPos(ref int sx, ref int sy, bool dataOnly, bool xOnly)
		{
			return worksheet.sheetData.GetLastPos(ref sx, ref sy, dataOnly, xOnly);
		}
		internal bool GetVarIndexPosition(string str, ref int startPos, ref int varCount)
		{
			return varName.GetVarIndexPosition(str, ref startPos, ref varCount);
		}
		internal XlsxVarNameDef GetVarNameDef(int index)
		{
			return varName.GetVarNameDef(index);
		}
		internal string GetSheetState()
		{
			// Gives the state attribute of the workbook's sheet entry, or null when it is not set.
			return XlsxBaseAttr.IsValid(sheet.state) ? sheet.state.value : null;
		}
		#region 内部処理
		//==================================================================================
		//	内部処理
		//===================================================================================
		protected bool ChangeXfno(int sx, int sy, int ex, int ey, ChangeXfnoMode changeMode, object key)
		{
			// An end of -1 means the range is a single row or column at its start; every cell in
			// the rectangle is created if missing, so formatting a large range adds that many
			// cells.
			if (ex == -1)
			{
				ex = sx;
			}
			if (ey == -1)
			{
				ey = sy;
			}
			for (int y = sy; y <= ey; y++)
			{
				CT_row row = SelectRow(y, true);
				for (int x = sx; x <= ex; x++)
				{
					CT_c cell = row.SelectCell(x, true);
					// The cell's current xf, including its protection values, is the starting key,
					// so only the requested kind of formatting changes.
					CT_xf xfItem = xlsxBookData.GetXf(cell.internals);
					XFKey xfKey = new XFKey();
					if (xfItem != null)
					{
						xfItem.xfKey.CopyTo(ref xfKey);
					}
					if (xfItem != null && xfItem.protection != null)
					{
						xfKey.protectionKey.valid = 1;
						if (xfItem.protection.locked.value != null)
						{
							int.TryParse(xfItem.protection.locked.value, out xfKey.protectionKey.locked);
						}
						if (xfItem.protection.hidden.value != null)
						{
							int.TryParse(xfItem.protection.hidden.value, out xfKey.protectionKey.hidden);
						}
					}
					// Mix results are not checked, so when a Mix method refuses a key, xfKey stays
					// unchanged and the cell gets the index of its current format.
					switch (changeMode)
					{
						case ChangeXfnoMode.ChangeBorder:
							{
								this.MixBorderKey(ref xfKey, (BorderKey)key, 1);
								break;
							}
						case ChangeXfnoMode.ChangeFont:
							{
								this.MixFontKey(ref xfKey, (FontKey)key, 1);
								break;
							}
						case ChangeXfnoMode.ChangeFill:
							{
								this.MixFillKey(ref xfKey, (FillKey)key, 1);
								break;
							}
						case ChangeXfnoMode.ChangeNumFmt:
							{
								this.MixNumFmtKey(ref xfKey, (NumFmtKey)key, 1);
								break;
							}
						case ChangeXfnoMode.ChangeCellStyle:
							{
								this.MixCellStyleKey(ref xfKey, (CellStyleKey)key, 1);
								break;
							}
						case ChangeXfnoMode.ChangeAlignment:
							{
								MixAlignmentKey(ref xfKey, (AlignmentKey)key, 1);
								break;
							}
					}
					//先に生成
					int newNo = xlsxBookData.SearchXfNo(xfKey);
					// The index from SearchXfNo becomes the cell's internal style index and its s
					// attribute.
					cell.internals = newNo;
					if (!XlsxBaseAttr.IsValid(cell.s))
					{
						cell.s = new XlsxBaseAttr();
					}
					int befLength = string.IsNullOrEmpty(cell.s.value) ? 0 : cell.s.value.Length;
					cell.s.value = cell.internals.ToString();
					// LearnAttribute is needed only when s was absent or empty before, so the
					// attribute is registered once.
					if (befLength == 0)
					{
						cell.LearnAttribute("s", null, cell.s, false, -1);
					}
					cell.SetModify();
					// In streaming mode the changed cell is saved through the row's current cell
					// info right away.
					if (((CT_sheetData)cell.parent.parent).streamMode == JalvoRia.ExcelCreator.StreamMode.Streaming)
					{
						cell.Save(ref row.currentCellInfo);
					}
				}
			}
			return true;
		}

		/// <summary>
		/// BordKeyを混ぜて、BorderKeyを生成し、BorderNoのセット
		/// </summary>
		/// <param name="xfKey"></param>
		/// <param name="borderKey"></param>
		/// <param name="mixMode"></param>
		/// <returns></returns>
		protected bool MixBorderKey(ref XFKey xfKey, BorderKey borderKey, int mixMode)
		{
			// A null key removes the border by setting index 0 and clearing bit 0x2; the Mix
			// methods use 0x01 for alignment, 0x2 border, 0x4 fill, 0x8 font and 0x10 number
			// format.
			if (borderKey == null)
			{
				xfKey.borderId = 0;
				xfKey.ApplyFlags &= ~(0x2);
				return true;
			}
			else
			{
				int borderNo = -1;
				// With mixMode 0, or no border applied yet, the new key is used as it is.
				if (mixMode == 0 || xfKey.borderId == 0 || (xfKey.ApplyFlags & 0x2) == 0)
				{
					/* 基本になる xf または border が指定されていないので新規作成 */
					borderNo = this.xlsxBookData.SearchBorderNo(borderKey);
					xfKey.borderId = borderNo;
					xfKey.ApplyFlags |= 0x2;
					return true;
				}
				CT_border ctBorder = this.xlsxBookData.GetBorder(xfKey.borderId);
				BorderKey tempBorderKey = new BorderKey();
				if (ctBorder != null)
				{
					ctBorder.borderKey.CopyTo(ref tempBorderKey);
				}
				// Otherwise the existing border is merged: each side whose new style number is
				// above 0 replaces the old side, and the diagonal bits are added only when the
				// slash side is set, so an existing top line plus a new bottom line gives both.
				for (int i = 0; i < (int)MasterForSet.max; i++)
				{
					if (borderKey.pos[i].styleNo > 0)
					{
						tempBorderKey.pos[i] = borderKey.pos[i];
						if (i == (int)MasterForSet.slash)
						{
							tempBorderKey.diagonal |= borderKey.diagonal;
						}
					}
				}
				borderNo = this.xlsxBookData.SearchBorderNo(tempBorderKey);
				xfKey.borderId = borderNo;
				xfKey.ApplyFlags |= 0x2;
				return true;
			}
		}

		protected bool MixFontKey(ref XFKey xfKey, FontKey fontKey, int mixMode)
		{
			// A null key resets the font to index 0 and clears bit 0x8; a key with an empty name
			// is refused and xfKey stays unchanged.
			if (fontKey == null)
			{
				xfKey.fontId = 0;
				xfKey.ApplyFlags &= ~(0x8);
				return true;

			}
			else if (fontKey.name.Length == 0)
			{
				return false;
			}
			else
			{
				int fontNo = xlsxBookData.SearchFontNo(fontKey);
				xfKey.fontId = fontNo;
				xfKey.ApplyFlags |= 0x8;
				return true;
			}
		}
		protected bool MixFillKey(ref XFKey xfKey, FillKey fillKey, int mixMode)
		{
			// A null key resets the fill to index 0 and clears bit 0x4; otherwise the searched
			// fill index is applied.
			if (fillKey == null)
			{
				xfKey.fillId = 0;
				xfKey.ApplyFlags &= ~(0x4);
				return true;

			}
			int fillNo = xlsxBookData.SearchFillNo(fillKey);
			xfKey.fillId = fillNo;
			xfKey.ApplyFlags |= 0x4;
			return true;
		}
		protected bool MixNumFmtKey(ref XFKey xfKey, NumFmtKey numFmtKey, int mixMode)
		{
			// A null key clears bit 0x10; a positive numFmtId in the key is used directly,
			// otherwise the format is searched and its internal id is used, with 0 when nothing is
			// found.
			if (numFmtKey == null)
			{
				xfKey.numFmtId = 0;
				xfKey.ApplyFlags &= ~(0x10);
				return true;
			}
			int numFmtId = 0;
			if (numFmtKey.numFmtId > 0)
			{
				numFmtId = numFmtKey.numFmtId;
			}
			else
			{
				int numFmtNo = xlsxBookData.SearchNumFmtNo(numFmtKey);
				if (numFmtNo >= 0)
				{
					CT_numFmt itemNumFmt = xlsxBookData.GetNumFmt(numFmtNo);
					if (itemNumFmt != null)
					{
						numFmtId = itemNumFmt.internalNumFmtId;
					}
				}
			}
			xfKey.numFmtId = numFmtId;
			xfKey.ApplyFlags |= 0x10;
			return true;
		}
		protected bool MixCellStyleKey(ref XFKey xfKey, CellStyleKey cellStyleKey, int mixMode)
		{
			// Only xfId changes and no apply bit is involved; an unmatched style gives 0.
			if (cellStyleKey == null)
			{
				xfKey.xfId = 0;
				return true;

			}
			int xfId = 0;
			int cellStyleNo = xlsxBookData.SearchCellStyleNo(cellStyleKey);
			if (cellStyleNo >= 0)
			{
				CT_cellStyle ctCellStyle = xlsxBookData.GetCellStyle(cellStyleNo);
				if (ctCellStyle != null)
				{
					xfId = ctCellStyle.internalxfId;
				}
			}
			xfKey.xfId = xfId;
			return true;
		}

		protected bool MixAlignmentKey(
			ref XFKey xfKey,
			AlignmentKey alignmentKey,
			int mixMode)
		{
			// The alignment key object itself is stored in xfKey; a null key clears bit 0x01 and
			// leaves the stored alignment key as it was.
			if (alignmentKey == null)
			{
				xfKey.ApplyFlags &= ~(0x01);
				return true;
			}

			xfKey.ApplyFlags |= 0x01;
			xfKey.alignmentKey = alignmentKey;
			return true;
		}
		#endregion
	}
}
