/*
 * Reads one sheet of an xlsx workbook into a ViewData for display. XlsxReadItem collects
 * visibility, default font, header and footer, the cell attribute, format and font tables,
 * drawable shapes, page setup, margins, column widths, row heights and page breaks. Cell contents
 * go through XlsxGetData, which walks the sheet's cells and folds merged ranges into their
 * top-left cell. It appends a record per kept cell to the document's work stream and keeps each
 * record's offset in cellData. XlsxReadData later re-reads a report's file into the ViewData at
 * the same index, refreshing the tables only when their counts changed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

namespace JalvoRia.ExcelCreator {
	public partial class Document {

		public void XlsxReadItem( Xlsx.XlsxCore xlsxCore, ViewData vd ) {

			int tmpXsize = 0;
			int tmpYsize = 0;

			// The sheet is selected by name first so the queries that follow read that sheet.
			xlsxCore.SheetNo = xlsxCore.SheetNo2( vd.sheetName );

			vd.isVisible = xlsxCore.IsVisibleSheet;

			// The palette is read from the first sheet processed and then kept for the document;
			// GetPalette answers from the default palette until then.
			if ( colorPalettes == null ) {
				colorPalettes = xlsxCore.GetColorPalette();
			}

			xlsxCore.GetFont( 0, ref vd.defFontName, ref vd.defFontPoint, ref vd.defFontColor, ref vd.defFontStyle, ref vd.defFontULine );

			vd.dataCount = 0;

			//ヘッダ・フッタ
			string hf = "";
			string hf2 = "";
			xlsxCore.GetHeaderFooter2( ref hf, ref hf2 );
			// Text not starting with a section code &L, &C or &R goes to the center section, e.g.
			// "Page &P" becomes "&CPage &P"; an empty string also fails all three tests and
			// becomes "&C".
			if ( hf.IndexOf( "&L" ) != 0 &&
				hf.IndexOf( "&C" ) != 0 &&
				hf.IndexOf( "&R" ) != 0 )
			{
				vd.headerString = "&C";
				vd.headerString += hf;
			} else {
				vd.headerString = hf;
			}

			if ( hf2.IndexOf( "&L" ) != 0 &&
				hf2.IndexOf( "&C" ) != 0 &&
				hf2.IndexOf( "&R" ) != 0 )
			{
				vd.footerString = "&C";
				vd.footerString += hf2;
			} else {
				vd.footerString = hf2;
			}

			int maxFormat = 0;
			int maxFont = 0;

			//属性情報
			xlsxCore.GetAttrCount( ref vd.attrCount, ref maxFormat, ref vd.fontCount );

			// Entries 0 through attrCount are read, so attrCount + 1 attributes. maxFont ends as
			// the largest formatNo used, and formatArray gets one slot per format number up to it,
			// so formatArray[ca.formatNo] in XlsxGetData stays in range.
			for ( int i = 0; i <= vd.attrCount; i++ ) {
				CellAttrInfo attrInfo = new CellAttrInfo();
				xlsxCore.GetAttr( i, ref attrInfo );
				vd.attrInfo.Add( attrInfo );
				if ( attrInfo.formatNo > maxFont ) {
					maxFont = attrInfo.formatNo;
				}
			}

			vd.formatArray = new String[ maxFont + 1 ];
			for ( int i = 0; i <= maxFont; i++ ) {
				vd.formatArray[ i ] = xlsxCore.GetFormat( i );
			}

			//フォント情報
			double fontSize = 0;
			int fontColor = 0;
			int fontStyle = 0;
			int fontULine = 0;
			string fontName = "";

			// Fonts 0 through fontCount are read; style, underline and color are reset after each
			// so a GetFont call that leaves them untouched does not carry the previous font's
			// values over.
			for ( int i = 0; i <= vd.fontCount; i++ ) {
				xlsxCore.GetFont( i, ref fontName, ref fontSize, ref fontColor, ref fontStyle, ref fontULine );

				FontInfo fontInfo = new FontInfo();
				fontInfo.fontName = fontName;
				fontInfo.fontPoint = fontSize;
				fontInfo.fontColor = fontColor;
				fontInfo.fontStyle = fontStyle;
				fontInfo.fontULine = fontULine;

				vd.fontInfo.Add( fontInfo );
				fontStyle = fontULine = fontColor = 0;
			}

			//描画オブジェクト
			int shapeCount = 0, shapeIndex = 0, index2, shapeType = 0;
			// shapeIndex is a cursor that GetShapeType advances; index2 keeps its value from
			// before the call and is the index used for the shape's data, text box info and text.
			xlsxCore.GetShapeCount( ref shapeCount, ref shapeIndex );
			ShapeData sd = new ShapeData();
			ShapePosition shapePosition = new ShapePosition();
			TextBoxInfo tbi = new TextBoxInfo();
			TextBoxData tbd = new TextBoxData();

			for ( int i = 0; i < shapeCount; i++ ) {
				index2 = shapeIndex;
				xlsxCore.GetShapeType( ref shapeType, ref shapeIndex );
				// Only line, rectangle, oval, arc, Bezier polygon, image and picture shapes (types
				// 0, 1, 2, 3, 6, 8, 30) are kept; every other type becomes -1 and is skipped.
				switch ( shapeType ) {
				case 0:              //VBDCOL_SH_LINE           = 0     //線描画
				case 1:              //VBDCOL_SH_RECT           = 1     //矩形
				case 2:              //VBDCOL_SH_OVAL           = 2     //楕円
				case 3:              //VBDCOL_SH_ARC             = 3    //円弧
				case 6:              //VBDCOL_SH_POLYBEZIER     = 6     //ベジエポリゴン
				case 8:              //VBDCOL_SH_IMAGE          = 8     //画像描画
				case 30:             //VBDCOL_SH_PICTURE        = 30     //番号でピクチャ描画
					break;
				case 4:              //VBDCOL_SH_FREEFORM       = 4     //フリーフォーム
				case 5:              //VBDCOL_SH_POLY           = 5     //ポリゴン
				case 7:              //VBDCOL_SH_TEXT           = 7     //フレーム描画
				default:
					shapeType = -1;
					break;
				}

				if ( shapeType != -1 ) {
					xlsxCore.GetShapeData( index2, ref sd, ref shapePosition );

					// A shape is kept only when sx, sy, ex and ey are all non-negative and at
					// least one of sx, ex, sxh, exh and one of sy, ey, syv, eyv is non-zero.
					if ( shapePosition.sx >= 0 && shapePosition.sy >= 0 && shapePosition.ex >= 0 && shapePosition.ey >= 0 ) {
						if ( shapePosition.sx != 0 || shapePosition.ex != 0 || shapePosition.sxh != 0 || shapePosition.exh != 0 ) {
							if ( shapePosition.sy != 0 || shapePosition.ey != 0 || shapePosition.syv != 0 || shapePosition.eyv != 0 ) {
								if ( shapeType != 25 ) {
									ShapeInfo shapeInfo = new ShapeInfo();

									vd.shapeInfo.Add( shapeInfo );
									vd.shapeCount++;

									shapeInfo.shapeType = sd.shapeType;
									shapeInfo.angle = sd.angle;
									shapeInfo.yellowPoint1 = sd.yellowPoint1;
									shapeInfo.yellowPoint2 = sd.yellowPoint2;
									shapeInfo.flipH = sd.flipH;
									shapeInfo.flipV = sd.flipV;
									shapeInfo.drawType = sd.drawType;
									shapeInfo.rect = new Rectangle( shapePosition.sxt, shapePosition.syt, shapePosition.ext, shapePosition.eyt );

									// tmpXsize and tmpYsize become one past the largest column and
									// row any kept shape touches, e.g. sx 2 and ex 5 give 6;
									// XlsxGetData takes them as its starting size.
									if ( tmpXsize <= shapePosition.sx ) {
										tmpXsize = shapePosition.sx + 1;
									}

									if ( tmpYsize <= shapePosition.sy ) {
										tmpYsize = shapePosition.sy + 1;
									}

									if ( tmpXsize <= shapePosition.ex ) {
										tmpXsize = shapePosition.ex + 1;
									}

									if ( tmpYsize <= shapePosition.ey ) {
										tmpYsize = shapePosition.ey + 1;
									}

									//枠線

									if ( sd.lineColor != -1 ) {
										// A lineColor of -1 means no outline, so shapeLine stays
										// unset. The style packs dash 0-7 as 1-8 in the low four
										// bits and lineStyle 0-4 as 0x10, 0x20, 0x40, 0x30, 0x50
										// above them; dash 2 with lineStyle 3 gives 0x33, and
										// values outside these ranges add nothing.
										shapeInfo.shapeLine = new ShapeLine();
										shapeInfo.shapeLine.width = sd.lineWidth;
										switch ( sd.lineDash ) {
										case 0: shapeInfo.shapeLine.style |= 0x0001; break;
										case 1: shapeInfo.shapeLine.style |= 0x0002; break;
										case 2: shapeInfo.shapeLine.style |= 0x0003; break;
										case 3: shapeInfo.shapeLine.style |= 0x0004; break;
										case 4: shapeInfo.shapeLine.style |= 0x0005; break;
										case 5: shapeInfo.shapeLine.style |= 0x0006; break;
										case 6: shapeInfo.shapeLine.style |= 0x0007; break;
										case 7: shapeInfo.shapeLine.style |= 0x0008; break;
										}

										switch ( sd.lineStyle ) {
										case 0: shapeInfo.shapeLine.style |= 0x0010; break;
										case 1: shapeInfo.shapeLine.style |= 0x0020; break;
										case 2: shapeInfo.shapeLine.style |= 0x0040; break;
										case 3: shapeInfo.shapeLine.style |= 0x0030; break;
										case 4: shapeInfo.shapeLine.style |= 0x0050; break;
										}

										// lineColor holds red in its low byte, green in the next
										// and blue in the third, so 0x0000FF becomes pure red; 0
										// maps to Color.Black.
										shapeInfo.shapeLine.foreColor = ( sd.lineColor == 0 ) ? Color.Black :
														Color.FromArgb( sd.lineColor & 0xff, ( sd.lineColor & 0xff00 ) >> 8, ( sd.lineColor & 0xff0000) >> 16 );

										shapeInfo.shapeLine.arrowStyleS = ( byte )sd.arrowStyleS;
										shapeInfo.shapeLine.arrowStyleE = ( byte )sd.arrowStyleE;
										// Arrow sizes 0-8 map to the byte codes listed, e.g. 4
										// gives 0x50; any other size leaves the field at its
										// default.
										switch ( sd.arrowSizeS ) {
										case 0: shapeInfo.shapeLine.arrowSizeS = 0; break;
										case 1: shapeInfo.shapeLine.arrowSizeS = 0x40; break;
										case 2: shapeInfo.shapeLine.arrowSizeS = 0x80; break;
										case 3: shapeInfo.shapeLine.arrowSizeS = 0x10; break;
										case 4: shapeInfo.shapeLine.arrowSizeS = 0x50; break;
										case 5: shapeInfo.shapeLine.arrowSizeS = 0x90; break;
										case 6: shapeInfo.shapeLine.arrowSizeS = 0x20; break;
										case 7: shapeInfo.shapeLine.arrowSizeS = 0x60; break;
										case 8: shapeInfo.shapeLine.arrowSizeS = 0xa0; break;
										}

										switch ( sd.arrowSizeE ) {
										case 0: shapeInfo.shapeLine.arrowSizeE = 0; break;
										case 1: shapeInfo.shapeLine.arrowSizeE = 0x40; break;
										case 2: shapeInfo.shapeLine.arrowSizeE = 0x80; break;
										case 3: shapeInfo.shapeLine.arrowSizeE = 0x10; break;
										case 4: shapeInfo.shapeLine.arrowSizeE = 0x50; break;
										case 5: shapeInfo.shapeLine.arrowSizeE = 0x90; break;
										case 6: shapeInfo.shapeLine.arrowSizeE = 0x20; break;
										case 7: shapeInfo.shapeLine.arrowSizeE = 0x60; break;
										case 8: shapeInfo.shapeLine.arrowSizeE = 0xa0; break;
										}
									}

									//インテリア
									if ( !sd.isNoFill ) {
										// isHalfCls forces fill style 5; otherwise fillEffect is
										// used as is. A fill color is set only for the None and
										// HalfCls styles, with the same byte order as lineColor.
										if ( sd.isHalfCls ) {
											shapeInfo.shapeFill.style = 0x5;
										} else {
											shapeInfo.shapeFill.style = ( uint ) sd.fillEffect;
										}

										if ( shapeInfo.shapeFill.style == ( uint )FillType.None || shapeInfo.shapeFill.style == ( uint )FillType.HalfCls ) {
											shapeInfo.shapeFill.foreColor = ( sd.fillColor == 0 ) ? Color.Black :
															Color.FromArgb( sd.fillColor & 0xff, ( sd.fillColor & 0xff00 ) >> 8, ( sd.fillColor & 0xff0000 ) >> 16 );
										}
									}

									//テキスト
									tbi.alcH = tbi.alcV = 0;
									// Alignment is reset first because tbi is shared by all
									// shapes; an alignment or rotation code outside the listed
									// cases leaves the shapeText value at its default.
									if ( xlsxCore.GetTextBoxInfo( index2, ref tbi ) ) {
										shapeInfo.shapeText.margin = ( int )sd.textMargin;

										switch ( tbi.alcH ) {
										case 1: shapeInfo.shapeText.alcH = ( byte )TextH.Left; break;
										case 5: shapeInfo.shapeText.alcH = ( byte )TextH.Center; break;
										case 6: shapeInfo.shapeText.alcH = ( byte )TextH.Right; break;
										}

										switch ( tbi.alcV ) {
										case 1: shapeInfo.shapeText.alcV = ( byte )TextV.Top; break;
										case 2: shapeInfo.shapeText.alcV = ( byte )TextV.Center; break;
										case 3: shapeInfo.shapeText.alcV = ( byte )TextV.Bottom; break;
										}

										switch ( tbi.rot ) {
										case 1: shapeInfo.shapeText.alcO97 = 255; break;
										case 2: shapeInfo.shapeText.alcO97 = 0; break;
										case 4: shapeInfo.shapeText.alcO97 = 180; break;
										case 5: shapeInfo.shapeText.alcO97 = 90; break;
										case 7: shapeInfo.shapeText.alcO97 = 255; break;
										}

										shapeInfo.shapeText.space = 0;
										int stringPos = 0;
										List<TextInfo> textInfoArray = new List<TextInfo>();

										// Each text box row becomes TextInfo runs. An empty row
										// (col[j] == 0) adds a lone "\n" run whose font comes from
										// the last run read into tbd, or from a fixed default name
										// and 11 points if none was read. Other rows give one run
										// per column entry, and the last run of every row except
										// the final one gets a trailing "\n". Two rows "ab" and
										// "c" give "ab\n" and "c".
										for ( int j = 0; j < tbi.row; j++ ) {
											if ( tbi.col[ j ] == 0 ) {
												//改行文字挿入
												TextInfo ti = new TextInfo();
												ti.type = 0;
												ti.fontName = ( tbd.fontName != null ) ? tbd.fontName : "ＭＳ Ｐゴシック";
												ti.fontPoint = ( tbd.fontPoint != 0.0f ) ? tbd.fontPoint : 11;
												ti.fontColor = tbd.fontColor;
												ti.textColor = Color.FromArgb( ti.fontColor & 0xff, (ti.fontColor & 0xff00) >> 8, (ti.fontColor & 0xff0000) >> 16 );
												ti.fontStyle = tbd.fontStyle;
												ti.fontULine = tbd.fontULine;
												ti.text = "\n";
												stringPos +=  ti.text.Length;
												textInfoArray.Add( ti );
											} else {
												//テキスト文字挿入
												for ( int k = 0; k < tbi.col[ j ]; k++ ) {
													// Style, underline and text are cleared before each
													// read so the previous run's values are not reused
													// when GetTextBoxData leaves them unset.
													tbd.fontStyle = tbd.fontULine = 0;
													tbd.text = "";
													xlsxCore.GetTextBoxData( index2, j, k, ref tbd );

													TextInfo ti = new TextInfo();
													ti.type = 0;
													ti.fontName = tbd.fontName;
													ti.fontPoint = tbd.fontPoint;
													ti.fontColor = tbd.fontColor;
													ti.textColor = Color.FromArgb( ti.fontColor & 0xff, (ti.fontColor & 0xff00) >> 8, (ti.fontColor & 0xff0000) >> 16 );
													ti.fontStyle = tbd.fontStyle;
													ti.fontULine = tbd.fontULine;
													ti.text = tbd.text;
													if ( j < tbi.row - 1 && k == tbi.col[ j ] - 1 ) {
														//行のだったら
														ti.text += "\n";
														stringPos++;
													}
													stringPos += tbd.text.Length;
													textInfoArray.Add( ti );
												}
											}
										}
										// The runs are appended at the end of the work stream, and
										// the offset taken before writing is stored in
										// shapeText.pos so the text can be found again by seeking
										// there.
										if ( textInfoArray.Count != 0 ) {
											//テンポラリファイルに書き込んでポジションを取得しておく
											shapeInfo.shapeText.pos = Seek( 0, SeekOrigin.End );
											TextInfo[] textInfo = new TextInfo[ textInfoArray.Count ];
											textInfo = textInfoArray.ToArray();
											WriteTextInfo( textInfo );
										}
									}

									if ( sd.isImage ) {
										// The image is cloned because sd is reused for every
										// shape, so shapeInfo keeps its own copy.
										shapeInfo.image = ( Image )( sd.image.Clone() );
									}
								}
							}
						}
					}
				}
			}

			//ページモード
			short headerLength = 0, footerLength = 0;

			xlsxCore.GetPageMode2( ref vd.paperKind, ref vd.scale, ref vd.orientation, ref vd.resolution );
			xlsxCore.GetPaperSize( ref vd.paperHeightOrg, ref vd.paperWidthOrg, ref vd.paperName );

			// A paper kind above Tools.MaxPaper marks the sheet as using a user-defined paper
			// size.
			if ( vd.paperKind > Tools.MaxPaper ) {
				vd.userPaper = true;
			}

			xlsxCore.GetMargin( ref vd.marginOrg, ref headerLength, ref footerLength );

			// Header and footer lengths are scaled by 10, e.g. 5 becomes 50.
			vd.headerOrg = ( int ) ( headerLength * 10 );
			vd.footerOrg = ( int ) ( footerLength * 10 );

			//本体
			Point maxSize = XlsxGetData( xlsxCore, vd, tmpXsize, tmpYsize );

			//列幅行高
			xlsxCore.GetColWidthEx( ref vd.widthOrg, maxSize.X );
			// Widths and heights are fetched for the size XlsxGetData returned, which covers the
			// shapes and every cell that has content, borders, fill or a merge.
			xlsxCore.GetRowHeightEx( vd.heightOrg, maxSize.Y );

			//ページブレイク情報
			int VBPage = 0, HBPage = 0;

			// Each break list takes count + 1 values read in one call; with a count of 0 nothing
			// is read and the list is left as it was.
			xlsxCore.GetBreakCount( ref VBPage, ref HBPage );
			if ( VBPage != 0 ) {
				int[] vBreak = new int[ VBPage + 1 ];
				xlsxCore.GetVBreak( vBreak, VBPage + 1 );
				for ( int j = 0; j < VBPage + 1; j++ ) {
					vd.breakV.Add( vBreak[ j ] );
				}
			}

			if ( HBPage != 0 ) {
				int[] hBreak = new int[ HBPage + 1 ];
				xlsxCore.GetHBreak( hBreak, HBPage + 1 );
				for ( int j = 0; j < HBPage + 1; j++ ) {
					vd.breakH.Add( hBreak[ j ] );
				}
			}

			//シート間印刷設定
			xlsxCore.GetSheetMode( ref vd.order, ref vd.center );
		}

		// 色を取得する
		public Color GetPalette( int index ) {
			// Until a workbook palette is loaded the default palette answers. After that, 65 gives
			// white, any other index outside 0-63 gives black (so 64 is black), and the rest come
			// from the loaded palette.
			if ( colorPalettes == null ) {
				return Tools.GetDefaultPalette( index );
			}

			if ( index == 65 ) {
				return Color.White;
			}

			if ( index < 0 || index >= 64 ) {
				return Color.Black;
			}

			return colorPalettes[index];
		}

		// データを取得する
		void XlsxReadData( int index ) {

			// reportInfoArray and viewDataArray are indexed together, so the entries at one index
			// must describe the same sheet; an index past the report list does nothing.
			if ( index >= reportInfoArray.Count ) {
				return;
			}

			ReportInfo ri = reportInfoArray[ index ];
			ViewData viewData = viewDataArray[ index ];

			Xlsx.XlsxCore xlsxCore = new Xlsx.XlsxCore( 800912677 );

			xlsxCore.ReadBook( ri.fileName );
			xlsxCore.SheetNo = xlsxCore.SheetNo2( viewData.sheetName );

			// Old cell records stay in the work stream; cellData is emptied and rebuilt with the
			// offsets of the newly appended records.
			viewData.cellData.Clear();
			viewData.dataCount = 0;

			//情報が変わっている場合は取得し直し
			int maxFormat = 0, maxFont = 0, attrCount = 0, fontCount = 0;

			xlsxCore.GetAttrCount( ref attrCount, ref maxFormat, ref fontCount );
			// The attribute, format and font tables are rebuilt the same way as in XlsxReadItem,
			// but only when the attribute or font count differs from the stored one.
			if ( viewData.attrCount != attrCount || viewData.fontCount != fontCount ) {
				//属性情報
				viewData.attrInfo.Clear();
				viewData.attrCount = attrCount;
				for ( int j = 0; j <= viewData.attrCount; j++ ) {
					CellAttrInfo attrInfo = new CellAttrInfo();
					xlsxCore.GetAttr( j, ref attrInfo );
					viewData.attrInfo.Add( attrInfo );
					if ( attrInfo.formatNo > maxFont ) {
						maxFont = attrInfo.formatNo;
					}
				}

				viewData.formatArray = new String[ maxFont + 1 ];
				for ( int j = 0; j <= maxFont; j++ ) {
					viewData.formatArray[ j ] = xlsxCore.GetFormat( j );
				}

				//フォント情報
				viewData.fontInfo.Clear();
				viewData.fontCount = fontCount;
				double fontSize = 0;
				int fontColor = 0;
				int fontStyle = 0;
				int fontULine = 0;
				string fontName = "";

				for ( int j = 0; j <= viewData.fontCount; j++ ) {
					xlsxCore.GetFont( j, ref fontName, ref fontSize, ref fontColor, ref fontStyle, ref fontULine );

					FontInfo fontInfo = new FontInfo();
					fontInfo.fontName = fontName;
					fontInfo.fontPoint = fontSize;
					fontInfo.fontColor = fontColor;
					fontInfo.fontStyle = fontStyle;
					fontInfo.fontULine = fontULine;

					viewData.fontInfo.Add( fontInfo );
					fontStyle = fontULine = fontColor = 0;
				}
			}

			//値
			XlsxGetData( xlsxCore, viewData, -1, -1 );

			// XlsxGetData was given -1 for both sizes, so it skipped the size and empty-cell pass
			// and the existing widths and heights stay; isReload is then set on the report.
			xlsxCore.CloseBook( true );

			ri.isReload = true;
		}

		//本体
		Point XlsxGetData( Xlsx.XlsxCore xlsxCore, ViewData vd, int maxX, int maxY ) {
			// getSizeFlag is true only when both maxX and maxY are -1, as XlsxReadData passes. The
			// cell loop still runs, but the method then returns (-1, -1) before sizing widthOrg
			// and heightOrg or adding empty cells.
			bool getSizeFlag = ( ( maxX != -1 ) || ( maxY != -1 ) ) ? false : true;

			//セルデータ取得
			int row, col, attr = 0;
			// Merge ranges are rectangles whose X and Y are the top-left column and row and whose
			// Width and Height hold the bottom-right column and row, all inclusive, not sizes.
			int cbMerge = xlsxCore.GetMergeCellCount();
			Rectangle[] rMergeScope = xlsxCore.GetMergeCellScope();

			CellData ad;
			int x = 0, y = 0;
			int mem = 0, isFormula = 0;
			int x2 = 0, y2 = 0;
			int formatType = 0;
			String dat = "", dat2 = "", formatString = "";
			double value = 0.0;

			while ( true ) {
				int color = -1;
				dat = "";
				dat2 = "";
				formatString = "";

				// mem is a read cursor passed in and updated by GetReadBin; a value of 0 or less
				// ends the walk over the sheet's cells.
				xlsxCore.GetReadBin( ref x, ref y, ref attr, ref dat, ref formatType, ref value, ref isFormula, mem, ref mem );
				if ( mem <= 0 ) {
					break;
				}

				TextInfo ti = new TextInfo();
				// formatType 2 and 3 give run type 1, and for 3 the value handed to formatting
				// becomes isFormula; a format string starting with "@" sets the type back to 0
				// below.
				switch ( formatType ) {
				case 2:		//出力不要とする項目が欲しかったのでここを利用する（出力モード仮想Virtual）
					ti.type = 1;
					break;
				case 3:	//数式
					ti.type = 1;
					value = ( double )isFormula;
					break;
				default:
					ti.type = 0;
					break;
				}

				// mergeCell becomes 1 when the cell lies inside any merge range, e.g. (2, 1)
				// inside a range from (1, 1) to (3, 3).
				CellAttrInfo ca = vd.attrInfo[ attr ];
				ca.mergeCell = 0;
				for ( row = 0; row < cbMerge; row++ ) {
					if ( rMergeScope[ row ].X <= x && rMergeScope[ row ].Width >= x &&
						rMergeScope[ row ].Y <= y && rMergeScope[ row ].Height >= y )
					{
						ca.mergeCell = 1;
						break;
					}
				}

				// Only cells with a formatted value, a border, a diagonal, a pattern, a merge or
				// horizontal alignment 6 extend maxX and maxY to one past their column and row,
				// e.g. a bordered cell at x 3 makes maxX at least 4.
				if ( formatType != 0 || dat2.Length != 0 || ca.top != 0 || ca.bottom != 0 ||
					ca.left != 0 || ca.right != 0 || ca.diagPal != 0 || ca.diag != 0 ||
					ca.pattern != 0 || ca.mergeCell != 0 || ca.alcH == 6 )
				{

					if ( maxX <= x ) {
						maxX = x + 1;
					}

					if ( maxY <= y ) {
						maxY = y + 1;
					}
				}
				formatString = vd.formatArray[ ca.formatNo ];

				//書式を取得する
				if ( formatString.IndexOf( "@", 0 ) == 0 ) {
					ti.type = 0;
				}

				//表示する値
				if ( formatType <= 1 && dat.Length == 0 ) {
					// Empty raw text with formatType 0 or 1 displays as an empty string; otherwise
					// FormatCellData builds the displayed text and may set color to a palette
					// index that overrides the font color.
					dat2 = "";
				} else {
					dat2 = xlsxCore.FormatCellData( formatType, dat, value, formatString, ca.formatNo, doubleMode, ref color );
				}

				int length = dat2.Length;
				// A displayed value ending in a line feed gets a second one, e.g. "abc\n" becomes
				// "abc\n\n".
				if ( length > 0 && dat2[ length - 1 ] == ( char )0x0a ) {
					dat2 += "\n";
				}

				//フォント
				FontInfo fi = new FontInfo();
				fi = vd.fontInfo[ ca.fontNo ];

				ti.fontName = fi.fontName;      //フォント名取得
				ti.fontPoint = fi.fontPoint;    //フォントサイズ取得
				ti.fontColor = fi.fontColor;    //フォント色
				ti.fontStyle = fi.fontStyle;    //スタイル
				ti.fontULine = fi.fontULine;    //下線

				if ( color != -1 ) {
					ti.textColor = GetPalette( ( short )color );
				} else {
					ti.textColor = Color.FromArgb( ti.fontColor & 0xff, ( ti.fontColor & 0xff00 ) >> 8, ( ti.fontColor & 0xff0000 ) >> 16 );
				}

				if ( ca.alcH == 7 || ca.alcH == 8 || ca.alcK == 1 ) {	//ふりがな
					// TrimEnd with an empty array removes trailing white space for these alignment
					// and kana settings.
					dat2 = dat2.TrimEnd( new char[0] );
				}

				//結合セルセット
				x2 = x;
				y2 = y;
				// A top-left cell takes the range's bottom-right corner as its end and stops the
				// search. A bottom-left or top-right corner cell copies its bottom or right
				// border, and left or top if none is set, into the attribute of the top-left
				// cell's record. That attribute is read from the index stored first at the
				// record's offset. Any other cell inside a range sets x to -1 and is dropped.
				for ( row = 0; row < cbMerge; row++ ) {
					if ( rMergeScope[ row ].X == x && rMergeScope[ row ].Y == y ) {	//結合セル左上
						x2 = rMergeScope[ row ].Width;
						y2 = rMergeScope[ row ].Height;
						break;
					}

					if ( (rMergeScope[ row ].X == x && rMergeScope[ row ].Height == y) ||	//結合セル右上 or 左下
						(rMergeScope[ row ].Y == y && rMergeScope[ row ].Width == x) ) {
						for ( col = 0; col < vd.dataCount; col++ ) {
							ad = vd.cellData[ col ];
							if ( ad.start.X == rMergeScope[ row ].X && ad.start.Y == rMergeScope[ row ].Y ) {	//元のｾﾙ
								break;
							}
						}

						// If the top-left record is not in cellData, this range is passed over and
						// the search goes on with the next one.
						if ( col >= vd.cellData.Count ) {
							continue;
						}

						ad = vd.cellData[ col ];
						Seek( ad.pos, SeekOrigin.Begin );
						Read( ref attr );					//元のｾﾙの属性

						CellAttrInfo ca2 = vd.attrInfo[ attr ];
						if ( rMergeScope[ row ].X == x && rMergeScope[ row ].Height == y ) {	//結合セル左下
							ca2.bottom = ca.bottom;
							ca2.bottomPal = ca.bottomPal;

							if ( ca2.left <= 0 ) {
								ca2.left = ca.left;
								ca2.leftPal = ca.leftPal;
							}
						}

						if ( rMergeScope[ row ].Y == y && rMergeScope[ row ].Width == x ) {	//結合セル右上
							ca2.right = ca.right;
							ca2.rightPal = ca.rightPal;

							if ( ca2.top <= 0 ) {
								ca2.top = ca.top;
								ca2.topPal = ca.topPal;
							}
						}
						vd.attrInfo[ attr ] = ca2;
					}

					if ( rMergeScope[ row ].X <= x && rMergeScope[ row ].Y <= y &&
						rMergeScope[ row ].Width >= x && rMergeScope[ row ].Height >= y )
					{
						x = -1;	//結合している
						break;
					}
				}

				if ( x != -1 ) {	//通常セル
					// A merged top-left cell gets its own copy of the attribute appended to
					// attrInfo, so the later border copying from its corners changes only this
					// cell and not others sharing the original index.
					if ( x != x2 || y != y2 ) {
						//結合セルの属性のみ、左上を残して他は-1にしてリストへ格納
						vd.attrCount++;
						attr = vd.attrCount;
						vd.attrInfo.Add( ca );
					}

					ad = new CellData();
					// Each record is appended at the end of the stream: the attribute index, then
					// either the text length followed by one TextInfo, or 0. ad.pos is the
					// record's start and ad.start spans from (x, y) to (x2, y2).
					ad.pos = Seek( 0, SeekOrigin.End );
					ad.start = new Rectangle( x, y, x2, y2 );

					vd.cellData.Add( ad );
					vd.dataCount++;

					Write( attr );

					// Text is stored when the raw value is non-empty, the display text has two or
					// more characters, or it is one printable character (0x20 or above); a lone
					// "\n" from an empty value is written as length 0.
					if ( dat.Length != 0 || dat2.Length > 1 || (dat2.Length == 1 && dat2[0] >= 0x20) ) { //報告書仕様 "0x20"
						Write( dat2.Length );
						TextInfo[] tis = new TextInfo[1];
						ti.text = dat2;
						ti.isEmpty = false;
						tis[0] = ti;
						WriteTextInfo( tis );
					} else {
						Write( 0 );
					}
				}
			}

			if ( getSizeFlag ) {
				return new Point( -1, -1 );
			}

			// heightOrg is sized here but used first as a scratch marker for occupied rows;
			// XlsxReadItem passes it to GetRowHeightEx afterwards.
			vd.widthOrg = new Int32[maxX];
			vd.heightOrg = new Int32[maxY];

			//行高さテンポラリ取得
			int dc = vd.dataCount;
			mem = 0;
			for ( col = 0; col < maxX; col++ ) {
				// For each column with a column-level attribute (not -1), rows not covered by an
				// existing cell record in that column get an empty record with that attribute and
				// length 0 (mem is 0 here). For example, a formatted column 2 with data only in
				// row 0 and maxY 3 gets records for rows 1 and 2. dc limits the scan to records
				// present before this pass.
				attr = xlsxCore.GetColXfNo( col );

				if ( attr != -1 ) {
					Array.Clear( vd.heightOrg, 0, maxY );
					for ( row = 0; row < dc; row++ ) {
						ad = vd.cellData[ row ];
						if ( ad.start.X <= col && ad.start.Width >= col ) {
							for ( y = ad.start.Y; y <= Math.Min( maxY - 1, ad.start.Height ); y++ ) {
								vd.heightOrg[ y ] = 1;
							}
						}
					}

					//空の場合
					for ( row = 0; row < maxY; row++ ) {
						if ( vd.heightOrg[ row ] == 0 ) {
							ad = new CellData();
							ad.pos = Seek( 0, SeekOrigin.End );
							ad.start = new Rectangle( col, row, col, row );

							vd.cellData.Add( ad );
							vd.dataCount++;

							Write( attr );
							Write( mem );
						}
					}
				}
			}

			return new Point( maxX, maxY );
		}
	}

	public class FontInfo {
		public String fontName;         // font name
		public double fontPoint;        // point
		public int fontColor;           // color
		public int fontStyle;           // style
		public int fontULine;           // under line
	}
	/// <summary>
	/// style combines the dash and line style bits set in XlsxReadItem; the arrow sizes hold the
	/// byte codes from its size table.
	/// </summary>
	public class ShapeLine {
		public int width;       // 枠線太さ
		public uint style;      // pos0-3 dash * 16, pos4-5 lineStyle * 16
		public Color foreColor; // 枠線色
		public Color backColor; // 未使用

		//附箋・吹き出し用
		public byte arrowStyleS;
		public byte arrowSizeS;
		public byte arrowStyleE;
		public byte arrowSizeE;
	}

	/// <summary>
	/// style holds either 5 for isHalfCls or the raw fillEffect; foreColor is set only for the None
	/// and HalfCls styles.
	/// </summary>
	public class ShapeFill {
		public uint style;      // 塗りパターンVBDCOL_FILL_NORMAL = 0, VBDCOL_FILL_SOLID = 1, VBDCOL_FILL_PATTERN = 2, VBDCOL_FILL_GRADATION = 3, VBDCOL_FILL_HATCH = 4, VBDCOL_FILL_HALFCLS = 5
		public Color foreColor; // 塗りつぶし色
		public Color backColor; // 未使用
	}
}
