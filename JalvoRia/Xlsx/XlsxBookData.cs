/*
 * Keeps the in-memory model of a whole xlsx package: the part entries, the parsed content types,
 * workbook, workbook relationships, styles, shared strings, calc chain and custom properties, plus
 * one XlsxSheetData per sheet. GetElementData must run first, because it stores the XlsxZip,
 * builds the typed trees, fills sheetDataList in workbook tab order, and fills searchTable sorted
 * by name through the SortArray base. SetElementData later writes the changed trees back into
 * their DOM or streamed entries. Sheet creation, copying, renaming and deletion keep the lists,
 * workbook.sheets, content-type overrides, relationships, defined names, tab indexes and the calc
 * chain in step. The calc-chain helpers first make sure its searchTable is sorted, and rebind
 * formula cells whenever that sort had to run.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// 全シート情報、ブック、スタイルを扱うクラス
    /// </summary>
    internal class XlsxBookData : SortArray<XlsxSheetData>
    {
        /// <summary>
        /// Sheets in tab order. A position here matches the position of the same sheet's CT_sheet
        /// in workbook.sheets.mainNodeList, so CreateNewSheet and DeleteSheet always insert or
        /// remove in both at the same index. Entries created as placeholders in GetElementData can
        /// keep a null worksheet.
        /// </summary>
        internal List<XlsxSheetData> sheetDataList = new List<XlsxSheetData>();
        /// <summary>
        /// Highest table id found so far. -1 means the package has not been scanned yet.
        /// GetNextTableIdNo scans on its first call and then only increments this value.
        /// </summary>
        internal int tableId_max = -1;
        /// <summary>
        /// Holds the same XlsxSheetData objects as sheetDataList, sorted by ChildCompare
        /// (case-insensitive name) for BinarySearch. A sheet's name must never change while it sits
        /// here, so RenameSheet removes the entry, renames it, and re-adds it.
        /// </summary>
        internal List<XlsxSheetData> searchTable = new List<XlsxSheetData>();

        internal XmlsEntry xmlContent_Types;   // [Content_Types].xmlのXML情報
        internal XmlsEntry xmlRels;// _rels/.relsのXML情報
        internal XmlsEntry xmlApp;   // docProps/app.xmlのXML情報
        internal XmlsEntry xmlCore;   // docProps/core.xmlのXML情報
        internal XmlsEntry xmlWorkbook;// xl/workbook.xmlのXML情報
        internal XmlsEntry xmlTheme;   // xl/theme/theme1.xmlのXML情報
        internal XmlsEntry xmlRelsWorkbook;  // //xl/_rels/workbook.xml.relsのXML情報
        internal XlsxStyles xlsxStyles;  // xl/styles.xmlのXML情報
        internal XlsxSharedStrings xlsxSharedStrings;// xl/sharedStrings.xmlのXML情報
        internal XlsxCalcChain xlsxCalcChain;//xl/calcChain.xmlのXML情報
        internal XlsxCustom xlsxCustom;    //docProps/custom.xmlのXML情報

        internal CT_Types contentTypes;  // [Content_Types].xmlの内容のCT_Types
        internal CT_workbook workbook;// xl/workbook.xmlの内容のCT_workbook
        internal CT_Relationships rootRelationships;// _rels/.relsの内容

        internal string[] themeMajorFontName = new string[4];
        internal string[] themeMinorFontName = new string[4];

        internal bool imageFileNonDeleteMode;   // 画像ファイルの削除をしない
        /// <summary>
        /// Bit 256 is set by GetElementData when the loaded workbook already had a definedNames
        /// element. SetElementData then replaces that element instead of appending a new one.
        /// </summary>
        internal uint validEntryFlags = 0;     // ファイル存在チェック引数フラグ
        /// <summary>
        /// Reset and rebuilt from the Default extensions in [Content_Types].xml each time
        /// GetElementData runs.
        /// </summary>
        internal uint validContentTypeFlags = 0;  // ファイル存在チェック引数フラグ
        /// <summary>
        /// Null until GetElementData seeds it with ST_SchemeColorVal defaults. While it is null,
        /// GetThemeSchemeColor falls back to those defaults. Dispose sets it back to null.
        /// </summary>
        internal int[] themeSchemeColorVal;  // テーマカラーの色値

        internal XlsxClipData clipData = new XlsxClipData(); // 範囲コピー、カット用

        /// <summary>
        /// Assigned in GetElementData only after the three required parts are found. SearchEntry,
        /// AppendEntry, CopyEntry, every Remove call, and the SAX/DOM branching (xmlMode) all go
        /// through it.
        /// </summary>
        internal XlsxZip baseXlsxZip;

        /// <summary>
        /// Seeds only the theme font name defaults, four slots per array as the comments below
        /// index them. The lists and clipData are already created by their field initialisers.
        /// </summary>
        public XlsxBookData()
        {
            themeMajorFontName[0] = "Cambria"; // ext　ローマ字、全角
            themeMajorFontName[1] = "";        // east　東アジア(日本)
            themeMajorFontName[2] = "";        // cs　複雑文字（アラビア語、ヘブライ語）
            themeMajorFontName[3] = "ＭＳ Ｐゴシック"; //windowsのLang

            themeMinorFontName[0] = "Calibri";    // ext　ローマ字、全角
            themeMinorFontName[1] = "";    // east　東アジア(日本)
            themeMinorFontName[2] = "";    // cs　複雑文字（アラビア語、ヘブライ語）
            themeMinorFontName[3] = "ＭＳ Ｐゴシック"; //windowsのLang
        }
        #region IDisposable メンバ

        /// <summary>
        /// Disposes each sheet through sheetDataList only. searchTable holds the same objects, so
        /// it is just cleared. Part entries and baseXlsxZip are left untouched. The disposed flag
        /// guards against a second run, and it is set even when disposing is false.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    //子コントロールのDisposeを呼び出す
                    for (int maxCount = sheetDataList.Count, i = 0; i < maxCount; i++)
                    {
                        sheetDataList[i].Dispose();
                    }
                    sheetDataList.Clear();
                    sheetDataList = null;
                    searchTable.Clear();
                    searchTable = null;
                    if (workbook != null)
                    {
                        workbook.Dispose();
                        workbook = null;
                    }
                    if (xlsxStyles != null)
                    {
                        xlsxStyles.Dispose();
                        xlsxStyles = null;
                    }
                    if (contentTypes != null)
                    {
                        contentTypes.Dispose();
                        contentTypes = null;
                    }
                    if (xlsxSharedStrings != null)
                    {
                        xlsxSharedStrings.Dispose();
                        xlsxSharedStrings = null;
                    }
                    if (xlsxCalcChain != null)
                    {
                        xlsxCalcChain.Dispose();
                        xlsxCalcChain = null;
                    }
                    if (xlsxCustom != null)
                    {
                        xlsxCustom.Dispose();
                        xlsxCustom = null;
                    }
                    themeSchemeColorVal = null;
                }
            }
            disposed = true;
        }
        #endregion

        private void Init()
        {
        }


        /// <summary>
        /// シートコピー
        /// </summary>
        /// <param name="sourceSheetName">コピー元シート名</param>
        /// <param name="newSheetName">作成するシート名</param>
        /// <param name="insertPosition">挿入する位置</param>
        /// <returns></returns>
        internal bool CopySheet(string sourceSheetName, string newSheetName, int insertPosition)
        {
            // A non-null source name makes CreateNewSheet parse a copy of that sheet. It returns
            // false for an invalid or already used new name, or a missing source.
            return CreateNewSheet(newSheetName, insertPosition, sourceSheetName);
        }

        /// <summary>
        /// 新規のシート名を作成する。
        /// VB版 CreateNewSheetName
        /// </summary>
        /// <returns>作成したシート名</returns>
        internal string CreateNewSheetName()
        {
            // Uses the current maxSheetId. CreateNewSheet increments it before calling here, so
            // the auto name matches the new part number: maxSheetId 3 becomes 4, which gives
            // "Sheet4".
            return "Sheet" + workbook.sheets.maxSheetId;
        }

        /// <summary>
        /// XlsxSheetDataからXlsxBookDataへのリンクをセットする。
        /// </summary>
        /// <param name="xlsxSheetData"></param>
        internal void LinkOfSheetInfo(XlsxSheetData xlsxSheetData)
        {
            // Wires the back references from the sheet, its worksheet and its sheetData to this
            // book. It must run after GetElementData has built worksheet and sheetData and after
            // sheet is set, because ownSheetIndex is parsed from sheet.sheetId. A non-numeric id
            // gives 0.
            xlsxSheetData.xlsxBookData = this;
            xlsxSheetData.worksheet.xlsxBookData = this;
            xlsxSheetData.worksheet.xlsxSheetData = xlsxSheetData;
            int.TryParse(xlsxSheetData.sheet.sheetId.value, out xlsxSheetData.worksheet.ownSheetIndex);
            xlsxSheetData.worksheet.sheetData.xlsxBookData = this;
            xlsxSheetData.worksheet.sheetData.xlsxSheetData = xlsxSheetData;
        }

        /// <summary>
        /// 新規シート作成
        /// </summary>
        /// <param name="newSheetName">作成するシート名</param>
        /// <param name="insertPosition">挿入する位置</param>
        /// <param name="sourceSheetName">コピー元のシート名</param>
        /// <returns></returns>
        internal bool CreateNewSheet(string newSheetName, int insertPosition, string sourceSheetName)
        {
            // A null name skips both checks and later gets an auto name. A CheckSheetName result
            // of 0 rejects the name.
            if (newSheetName != null && XlsxShared.CheckSheetName(newSheetName) == 0)
            {
                return false;
            }
            // The lookup is case-insensitive, so "sheet1" collides with an existing "Sheet1".
            if (newSheetName != null && SelectSheet(newSheetName) != null)
            {
                return false;   //すでにシートが存在する
            }

            XlsxSheetData sourceXlsxSheetData = null;
            if (sourceSheetName != null)
            {
                sourceXlsxSheetData = SelectSheet(sourceSheetName);
                if (sourceXlsxSheetData == null)
                {
                    return false;   //コピー元がない
                }
            }

            // Incremented first so that the part path, the sheetId and any auto name share one
            // number. Example: maxSheetId 3 becomes 4, the path is "/xl/worksheets/sheet4.xml",
            // the relationship target is "worksheets/sheet4.xml" (Substring(4) drops "/xl/"), and
            // the zip entry is "xl/worksheets/sheet4.xml" (Substring(1)).
            workbook.sheets.maxSheetId++;
            string sheetPath = "/xl/worksheets/sheet" + workbook.sheets.maxSheetId.ToString() + ".xml";
            CT_Relationship relationship = workbook.workbookRelationships.CreateRelationship("worksheet", sheetPath.Substring(4));
            XlsxSheetData xlsxSheetData = new XlsxSheetData();
            // 処理が追加されるたびにContentTypesの情報を更新
            contentTypes.CreateOverrideOfficedocument(sheetPath, ".spreadsheetml.worksheet+xml");

            // excelのバージョンを調べて取得
            // 0:default or rootの未知, 1:Excel2003, 2:Excel2007, 3:Excel2010, 4:Excel2013
            // 5:Excel2016
            int version = 0;
            // An absent fileVersion or a lastEdited that does not parse leaves version 0. Only a
            // value of 5 selects the worksheet2010 template; every other value uses the plain
            // worksheet template.
            CT_fileVersion ct_fileVersion = GetFileVersion();
            if (ct_fileVersion != null)
            {
                if (ct_fileVersion.lastEdited.value != null)
                {
                    int.TryParse(ct_fileVersion.lastEdited.value, out version);
                }
            }
            switch (version)
            {
                case 5: //Excel2016
                    xlsxSheetData.xmlsEntry = AppendEntry(sheetPath.Substring(1), null, XlsxInitial.worksheet2010);
                    break;
                default:
                    xlsxSheetData.xmlsEntry = AppendEntry(sheetPath.Substring(1), null, XlsxInitial.worksheet);
                    break;
            }

            // The new CT_sheet takes the relationship id and the incremented sheetId. It is placed
            // into workbook.sheets.mainNodeList further down, at the same position as in
            // sheetDataList.
            CT_sheet ct_sheet = workbook.sheets.CreateSheet(false);
            xlsxSheetData.sheet = ct_sheet;
            xlsxSheetData.myOwnRelationship = relationship;
            ct_sheet.r_id.value = relationship.Id.value;
            ct_sheet.internalSheetId = workbook.sheets.maxSheetId;
            ct_sheet.sheetId.value = ct_sheet.internalSheetId.ToString();
            ct_sheet.name.value = newSheetName;
            // Both null and "" fall back to the generated "Sheet<maxSheetId>" name.
            if (string.IsNullOrEmpty(ct_sheet.name.value))
            {
                ct_sheet.name.value = CreateNewSheetName();
            }

            // If AppendEntry returns null, nothing is parsed and LinkOfSheetInfo is skipped. The
            // sheet is still listed and named, but it has no worksheet, so SelectSheet(int)
            // returns null for it.
            if (xlsxSheetData.xmlsEntry != null)
            {
                if (sourceXlsxSheetData != null)
                { //リンクしないようワークシートのコピー
                    // SAX copy. The source's current state is first written to its temporary file,
                    // then a fresh XmlReader over that file feeds the new sheet's parser. The new
                    // sheet is therefore built from its own parsed objects rather than sharing the
                    // source's. The source must be flushed before the reader is created, or the
                    // copy would miss unsaved edits.
                    if (baseXlsxZip.xmlMode == XmlMode.SAX)
                    {
                        XlsxNode pnode = new XlsxNode();
                        sourceXlsxSheetData.SetElementData(sourceXlsxSheetData.xmlsEntry.DOMParam);  //まずコピー元データを取り込む
                        sourceXlsxSheetData.xmlsEntry.xlsxXml.reader = System.Xml.XmlReader.Create(sourceXlsxSheetData.xmlsEntry.xlsxXml.temporaryFile.GetFileName());  //ここからコピーするので、再取り込み
                        sourceXlsxSheetData.xmlsEntry.xlsxXml.Attach();
                        sourceXlsxSheetData.xmlsEntry.DOMParam.namespaceURI = sourceXlsxSheetData.xmlsEntry.xlsxXml.reader.NamespaceURI;
                        xlsxSheetData.GetElementData(pnode, sourceXlsxSheetData.xmlsEntry);
                    }
                    else
                    {
                        XlsxNode pnode = new XlsxNode();
                        // DOM copy. The source is serialised into its DOM first, and the new sheet
                        // parses a separate object tree from that root.
                        sourceXlsxSheetData.SetElementData(sourceXlsxSheetData.xmlsEntry.DOMParam, null);  //まずコピー元データを取り込む
                        pnode.Attach(sourceXlsxSheetData.xmlsEntry.DOMParam.root, false);
                        xlsxSheetData.GetElementData(pnode, null);
                    }
                    // Linking must follow parsing, because worksheet and sheetData only exist
                    // after GetElementData.
                    LinkOfSheetInfo(xlsxSheetData);
                    // 前準備完了
                    xlsxSheetData.worksheet.SetModify();
                    // Clears the tab-selected state that was copied along with the source's sheet
                    // data.
                    xlsxSheetData.SetTabSelected(false);
                }
                else
                {
                    // A blank sheet parses the template entry. In SAX mode the worksheet is also
                    // marked modified so it is written out.
                    if (baseXlsxZip.xmlMode == XmlMode.SAX)
                    {
                        XlsxNode pnode = new XlsxNode();
                        xlsxSheetData.GetElementData(pnode, xlsxSheetData.xmlsEntry);
                        xlsxSheetData.worksheet.SetModify();
                    }
                    else
                    {
                        XlsxNode pnode = new XlsxNode();
                        pnode.Attach(xlsxSheetData.xmlsEntry.DOMParam.root, false);
                        xlsxSheetData.GetElementData(pnode, null);
                    }
                    LinkOfSheetInfo(xlsxSheetData);
                }
            }
            // The name must be set before SortedAddChild, because ChildCompare orders by it.
            xlsxSheetData.name = xlsxSheetData.sheet.name.value;
            SortedAddChild(xlsxSheetData, searchTable);
            // A position from 0 to Count-1 inserts before the existing sheet there. Anything else,
            // such as -1 or Count, appends. Example: with 3 sheets, insertPosition 3 appends as
            // the fourth sheet.
            if (insertPosition >= 0 && insertPosition < sheetDataList.Count)
            {
                sheetDataList.Insert(insertPosition, xlsxSheetData);
                workbook.sheets.mainNodeList.Insert(insertPosition, ct_sheet);
                // Shifts the sheet-local defined names at or after the insertion point by one
                // sheet.
                if (workbook.definedNames != null)
                {
                    workbook.definedNames.InsertSheet(insertPosition, 1);
                }
                // Keeps the same sheet active after the insert: active 2 with an insert at 1
                // becomes 3. An active index of 0 is never shifted, because of the > 0 test. The
                // first-sheet index below follows the same rule.
                int activeSheetNo = GetActiveSheet();
                if (activeSheetNo > 0)
                {
                    if (insertPosition <= activeSheetNo)
                    {
                        SetActiveSheet(++activeSheetNo);
                    }
                }
                int firstSheetNo = GetFirstSheet();
                if (firstSheetNo > 0)
                {
                    if (insertPosition <= firstSheetNo)
                    {
                        SetFirstSheet(++firstSheetNo);
                    }
                }
            }
            else
            {
                sheetDataList.Add(xlsxSheetData);
                workbook.sheets.mainNodeList.Add(ct_sheet);
            }

            // These steps apply only to copies. They run after the new sheet is in sheetDataList,
            // so DefinedNameSheetCopy can find it by position.
            if (xlsxSheetData.xmlsEntry != null && sourceXlsxSheetData != null)
            {  // コピーのとき
                if (sourceXlsxSheetData.sheetRelationships != null)
                {
                    // Duplicates the parts the source's relationships point to, for the new sheet.
                    xlsxSheetData.CopyRelationFile(sourceXlsxSheetData);
                }
                // Registers each of the source sheet's calc chain formulas again under the new
                // sheet's id.
                CalcChainSheetCopy(xlsxSheetData.worksheet, sourceXlsxSheetData.worksheet.ownSheetIndex);
                // DefinedNameSheetCopy clamps an out-of-range position to the last sheet, which is
                // where the append branch above put the copy.
                DefinedNameSheetCopy(sourceXlsxSheetData.name, insertPosition);  //定義名を複写

                // After copying the var names, any txBody that pointed into the source's drawings
                // is redirected by reference identity. The drawing at index j in the source maps
                // to index j in the copy. If nothing matches, txBody stays null. This relies on
                // the copy's drawings keeping the source order.
                sourceXlsxSheetData.varName.CopyTo(ref xlsxSheetData.varName);
                int varMaxCount = sourceXlsxSheetData.varName.searchTable.Count;
                int drawCount = sourceXlsxSheetData.GetDrawCount();
                for (int i = 0; i < varMaxCount; i++)
                {
                    XlsxVarNameDef varName = sourceXlsxSheetData.varName.searchTable[i];
                    if (varName.txBody != null)
                    {  //txBodyトレースがあったらコピー先のtxBodyに切り替える
                        xlsxSheetData.varName.searchTable[i].txBody = null;
                        for (int j = 0; j < drawCount; j++)
                        {
                            XlsxDrawValue drawValue = sourceXlsxSheetData.GetDrawValue(j);
                            if (drawValue != null)
                            {
                                if (ReferenceEquals(drawValue.txBody_DontTouch, varName.txBody))
                                { // 同じならコピー先のdrawingのtxBodyに変更する
                                    drawValue = xlsxSheetData.GetDrawValue(j);
                                    xlsxSheetData.varName.searchTable[i].txBody = drawValue.txBody_DontTouch;
                                    break;  // イタレータからぬける
                                }
                            }
                        }
                    }
                }
            }
            // Marks the sheets collection modified so SetElementData rebuilds the sheets element.
            workbook.sheets.SetModify();
            return true;
        }

        /// <summary>
        /// SharedStrings新規作成
        /// </summary>
        /// <returns></returns>
        internal bool CreateNewSharedStrings()
        {
            // Adds the workbook relationship, the content-type override and a template part, then
            // parses the template. In SAX mode the flags below let strings be added and written
            // even though the part started empty.
            CT_Relationship relationship = workbook.workbookRelationships.CreateRelationship("sharedStrings", "sharedStrings.xml");
            xlsxSharedStrings = new XlsxSharedStrings();
            contentTypes.CreateOverrideOfficedocument("/xl/sharedStrings.xml", ".spreadsheetml.sharedStrings+xml");
            xlsxSharedStrings.xmlsEntry = AppendEntry("xl/sharedStrings.xml", null, XlsxInitial.sharedString);
            if (xlsxSharedStrings.xmlsEntry != null)
            {
                XlsxNode pnode = new XlsxNode();
                pnode.Attach(xlsxSharedStrings.xmlsEntry.DOMParam.root, false);
                xlsxSharedStrings.GetElementData(pnode);
            }
            if (baseXlsxZip.xmlMode == XmlMode.SAX)
            {
                xlsxSharedStrings.sst.sst.isValid = true; //対象データがなくても子データを作れるように
                xlsxSharedStrings.sst.modify = true;  //処理には必要ないがコピーするのに必要
            }
            return true;
        }
        /// <summary>
        /// CalcChain新規作成
        /// </summary>
        /// <returns></returns>
        internal bool CreateNewCalcChain()
        {
            // The part is named sharedCalcs.xml. Its relationship is stored in ownRelationship so
            // SetElementData can remove the relationship again if the chain ends up empty.
            CT_Relationship relationship = workbook.workbookRelationships.CreateRelationship("calcChain", "sharedCalcs.xml");
            xlsxCalcChain = new XlsxCalcChain();
            contentTypes.CreateOverrideOfficedocument("/xl/sharedCalcs.xml", ".spreadsheetml.calcChain+xml");
            xlsxCalcChain.ownRelationship = relationship;
            xlsxCalcChain.xmlsEntry = AppendEntry("xl/sharedCalcs.xml", null, XlsxInitial.calcChain);
            if (xlsxCalcChain.xmlsEntry != null)
            {
                XlsxNode pnode = new XlsxNode();
                pnode.Attach(xlsxCalcChain.xmlsEntry.DOMParam.root, false);
                xlsxCalcChain.GetElementData(pnode);
            }
            return true;
        }

        /// <summary>
        /// 全XML情報を取得
        /// </summary>
        /// <param name="xlsxZip"></param>
        /// <returns></returns>
        internal bool GetElementData(XlsxZip xlsxZip)
        {
            // [Content_Types].xml, _rels/.rels and xl/workbook.xml are required; missing any of
            // them returns false before baseXlsxZip is set. core.xml and app.xml may be absent.
            xmlContent_Types = xlsxZip.Search(null, "[Content_Types].xml");
            if (xmlContent_Types == null)
            {
                return false;
            }
            xmlRels = xlsxZip.Search(null, "_rels/.rels");
            if (xmlRels == null)
            {
                return false;
            }
            xmlCore = xlsxZip.Search(null, "docProps/core.xml");
            xmlApp = xlsxZip.Search(null, "docProps/app.xml");
            xmlWorkbook = xlsxZip.Search(null, "xl/workbook.xml");
            if (xmlWorkbook == null)
            {
                return false;
            }
            xmlTheme = xlsxZip.Search(null, "xl/theme/theme1.xml");

            // Later steps such as LoadRelationships reach the package through SearchEntry, so this
            // must be set before they run.
            this.baseXlsxZip = xlsxZip;
            // Each known image or binary default extension sets its own bit. A "bin" default whose
            // content type is the VBA project type also sets ContentTypeDefault.
            validContentTypeFlags = 0;
            XlsxNode node = null;
            int count = 0;
            int i;
            XlsxBase xlsxBase;
            CT_Default ct_default;
            if (xmlContent_Types != null)
            {
                node = new XlsxNode();
                node.Attach(xmlContent_Types.DOMParam.root, false);
                contentTypes = new CT_Types(node);
                // An empty content types part gets the minimum Defaults and Overrides needed for
                // the rels, core, app, workbook, styles and theme parts.
                if (contentTypes.GetMainChildCount() == 0)
                {
                    contentTypes.CreateDefault("rels", "application/vnd.openxmlformats-package.relationships+xml", false);
                    contentTypes.CreateDefault("xml", "application/xml", false);
                    contentTypes.CreateOverride("/docProps/core.xml", "application/vnd.openxmlformats-package.core-properties+xml");
                    contentTypes.CreateOverrideOfficedocument("/docProps/app.xml", ".extended-properties+xml");
                    contentTypes.CreateOverrideOfficedocument("/xl/workbook.xml", ".spreadsheetml.sheet.main+xml");
                    contentTypes.CreateOverrideOfficedocument("/xl/styles.xml", ".spreadsheetml.styles+xml");
                    contentTypes.CreateOverrideOfficedocument("/xl/theme/theme1.xml", ".theme+xml");
                }
                count = contentTypes.childNodeList.Count;
                for (i = 0; i < count; i++)
                {
                    xlsxBase = contentTypes.childNodeList[i];
                    ct_default = (CT_Default)xlsxBase.customClass;
                    if (XlsxBaseAttr.IsValid(ct_default.@extension))
                    {
                        switch (ct_default.@extension.value)
                        {
                            case "jpeg":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionJpg;
                                break;
                            case "gif":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionGif;
                                break;
                            case "emf":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionEmf;
                                break;
                            case "wmf":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionWmf;
                                break;
                            case "tif":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionTiff;
                                break;
                            case "png":
                                validContentTypeFlags |= XlsxSheetData.MediaExtentionPng;
                                break;
                            // The vbaProject type check uses string.Compare without ignoreCase, so
                            // it only matches that exact casing.
                            case "bin":
                                validContentTypeFlags |= XlsxSheetData.ContentTypePrinterSettings;
                                if (string.Compare(ct_default.contentType.value, "application/vnd.ms-office.vbaProject") == 0)
                                {
                                    validContentTypeFlags |= XlsxSheetData.ContentTypeDefault;
                                }
                                break;
                        }
                    }
                }
            }

            // The workbook is parsed before any sheet part. One placeholder XlsxSheetData is added
            // per listed sheet, so the worksheet relationships below can fill the slot whose
            // position SelectId returns.
            node = new XlsxNode();
            node.Attach(xmlWorkbook.DOMParam.root, false);
            workbook = new CT_workbook(node);
            workbook.xlsxBookData = this;
            count = workbook.sheets.GetMainChildCount();
            if (workbook.definedNames != null)
            {
                // Remembered so that SetElementData replaces the existing definedNames element
                // rather than appending a second one.
                validEntryFlags |= 256u;
            }
            for (i = 0; i < count; i++)
            {
                XlsxSheetData xlsxSheetData = new XlsxSheetData();
                sheetDataList.Add(xlsxSheetData);
            }
            // A missing theme part is created from a template. The version choice is the same as
            // in CreateNewSheet: a lastEdited of 5 picks theme2010, anything else the plain theme.
            if (xmlTheme == null)
            {
                // excelのバージョンを調べて取得
                // 0:default or rootの未知, 1:Excel2003, 2:Excel2007, 3:Excel2010, 4:Excel2013
                // 5:Excel2016
                int version = 0;
                CT_fileVersion ct_fileVersion = GetFileVersion();
                if (ct_fileVersion != null)
                {
                    if (ct_fileVersion.lastEdited.value != null)
                    {
                        int.TryParse(ct_fileVersion.lastEdited.value, out version);
                    }
                }
                switch (version)
                {
                    case 5: //Excel2016
                        xmlTheme = xlsxZip.AppendXmlsEntry("xl/theme/theme1.xml", null, XlsxInitial.theme2010);
                        break;
                    default:
                        xmlTheme = xlsxZip.AppendXmlsEntry("xl/theme/theme1.xml", null, XlsxInitial.theme);
                        break;
                }
            }

            // The array is seeded with the ST_SchemeColorVal defaults before ImportTheme is given
            // this object. Every index therefore holds a value even when the theme supplies none.
            int colorValMaxCount = ST_SchemeColorVal.GetCount();
            themeSchemeColorVal = new int[colorValMaxCount];
            for (int j = 0; j < colorValMaxCount; j++)
            {
                themeSchemeColorVal[j] = ST_SchemeColorVal.GetColorFromIndex(j);
            }
            DirectImportTheme directImportTheme = new DirectImportTheme();
            directImportTheme.ImportTheme(xmlTheme.DOMParam, this);

            // Loads xl/_rels/workbook.xml.rels into workbook.workbookRelationships. Without it no
            // other part can be resolved, so loading stops.
            if (!LoadRelationships())
            {
                return false;
            }
            // Only relationship types that start with this prefix (compared case-insensitively)
            // and have at least one more character are used. The remainder is compared
            // case-sensitively. Example: ".../relationships/worksheet" yields "worksheet". Types
            // with other prefixes are skipped.
            int relationsipsTypeLength = "http://schemas.openxmlformats.org/officeDocument/2006/relationships/".Length;
            count = workbook.workbookRelationships.GetMainChildCount();
            XmlsEntry xmlsEntry = null;
            for (i = 0; i < count; i++)
            {
                CT_Relationship ctRelationship = (CT_Relationship)workbook.workbookRelationships.mainNodeList[i];
                if (ctRelationship.Type.value.Length >= (relationsipsTypeLength + 1) &&
                    string.Compare(ctRelationship.Type.value, 0, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/", 0, relationsipsTypeLength, true) == 0)
                {
                    string type = ctRelationship.Type.value.Substring(relationsipsTypeLength);
                    if (string.Compare(type, "calcChain") == 0)
                    {
                        // Targets are resolved relative to "xl/", so a target of "calcChain.xml"
                        // is looked up as "xl/calcChain.xml".
                        xmlsEntry = xlsxZip.Search("xl/", ctRelationship.Target.value);
                        if (xmlsEntry != null)
                        {
                            node = new XlsxNode();
                            node.Attach(xmlsEntry.DOMParam.root, false);
                            xlsxCalcChain = new XlsxCalcChain(node);
                            xlsxCalcChain.xmlsEntry = xmlsEntry;
                            xlsxCalcChain.ownRelationship = ctRelationship;
                        }
                    }
                    if (string.Compare(type, "styles") == 0)
                    {
                        xmlsEntry = xlsxZip.Search("xl/", ctRelationship.Target.value);
                        if (xmlsEntry != null)
                        {
                            node = new XlsxNode();
                            node.Attach(xmlsEntry.DOMParam.root, false);
                            xlsxStyles = new XlsxStyles(node);
                            xlsxStyles.xmlsEntry = xmlsEntry;
                            xlsxStyles.myOwnRelationship = ctRelationship;
                        }
                    }
                    else if (string.Compare(type, "sharedStrings") == 0)
                    {
                        xmlsEntry = xlsxZip.Search("xl/", ctRelationship.Target.value);
                        if (xmlsEntry != null)
                        {
                            // In SAX mode, when the entry has a reader, the shared strings are
                            // read from the stream instead of a DOM. Marking them valid and
                            // modified makes sure they are written back.
                            if (xlsxZip.xmlMode == XmlMode.SAX && xmlsEntry.xlsxXml.reader != null)
                            {
                                xlsxSharedStrings = new XlsxSharedStrings(xmlsEntry.xlsxXml.reader);
                                xlsxSharedStrings.sst.sst.isValid = true; //開いてすぐ使うデータなのでNULLチェックは無いに等しい
                                if (xlsxZip.xmlMode == XmlMode.SAX)
                                {
                                    xlsxSharedStrings.sst.modify = true;  //処理には必要ないがコピーするのに必要
                                }
                            }
                            else
                            {
                                node = new XlsxNode();
                                node.Attach(xmlsEntry.DOMParam.root, false);
                                xlsxSharedStrings = new XlsxSharedStrings(node);
                            }
                            xlsxSharedStrings.xmlsEntry = xmlsEntry;
                            xlsxSharedStrings.myOwnRelationship = ctRelationship;
                        }
                    }
                    else if (string.Compare(type, "worksheet") == 0)
                    {
                        xmlsEntry = xlsxZip.Search("xl/", ctRelationship.Target.value);
                        if (xmlsEntry != null)
                        {
                            node = new XlsxNode();
                            node.Attach(xmlsEntry.DOMParam.root, false);
                            int sheetNo = -1;
                            // SelectId finds the CT_sheet that carries this relationship id and
                            // its position. A position outside sheetDataList abandons the whole
                            // load with false.
                            CT_sheet ctSheet = workbook.sheets.SelectId(ctRelationship.Id.value, ref sheetNo);
                            if (sheetNo < 0 || sheetNo >= sheetDataList.Count)
                            {
                                return false;
                            }
                            XlsxSheetData xlsxSheetData = sheetDataList[sheetNo];
                            xlsxSheetData.sheet = ctSheet;
                            xlsxSheetData.xmlsEntry = xmlsEntry;
                            xlsxSheetData.myOwnRelationship = ctRelationship;
                            xlsxSheetData.GetElementData(node, xmlsEntry);
                            xlsxSheetData.xlsxBookData = this;
                            xlsxSheetData.worksheet.xlsxBookData = this;
                            xlsxSheetData.worksheet.xlsxSheetData = xlsxSheetData;
                            int.TryParse(xlsxSheetData.sheet.sheetId.value, out xlsxSheetData.worksheet.ownSheetIndex);
                            int rId = 0;
                            // Substring(3) skips a three-character prefix such as "rId", so "rId7"
                            // gives 7. A non-numeric rest leaves 0.
                            int.TryParse(xlsxSheetData.sheet.r_id.value.Substring(3), out rId);
                            xlsxSheetData.LoadRelationships(rId);
                            xlsxSheetData.name = xlsxSheetData.sheet.name.value;
                            // Added to the name index only here, after the name is set from the
                            // sheet element.
                            SortedAddChild(xlsxSheetData, searchTable);

                            // Forces the worksheet to be written back in SAX mode.
                            if (xlsxZip.xmlMode == XmlMode.SAX)
                            {
                                xlsxSheetData.worksheet.modify = true;  //処理には必要ないがコピーするのに必要
                            }
                        }
                    }
                }
            }
            // Runs only after every sheet part is parsed. Placeholders without a worksheet are
            // skipped.
            count = sheetDataList.Count;
            for (i = 0; i < count; i++)
            {
                XlsxSheetData xlsxSheetData = sheetDataList[i];
                if (xlsxSheetData.worksheet != null)
                {
                    xlsxSheetData.ClearVarName();
                }
            }

            // Defined-name formulas are parsed after all sheets are named, so their sheet
            // references can be resolved against this book. GetDefinedNameCount returns -1 when
            // there are none, so the loop does not run.
            count = GetDefinedNameCount();
            for (i = 0; i < count; i++)
            {
                CT_definedName ctDefinedName = GetDefinedName(i);
                if (ctDefinedName != null)
                {
                    ctDefinedName.formulaCtrl.AnalysString(ctDefinedName.nodeValue, null, this);
                }
            }

            // docProps/custom.xml is optional; without it xlsxCustom stays null.
            xmlsEntry = xlsxZip.Search(null, "docProps/custom.xml");
            if (xmlsEntry != null)
            {
                node = new XlsxNode();
                node.Attach(xmlsEntry.DOMParam.root, false);
                xlsxCustom = new XlsxCustom(node);
                xlsxCustom.xmlsEntry = xmlsEntry;
            }
            return true;
        }

        /// <summary>
        /// XML情報をセットする
        /// </summary>
        /// <returns></returns>
        internal bool SetElementData()
        {
            // Write-back counterpart of GetElementData. Each tree is serialised into its own
            // entry, and the first failure returns false.
            if (xmlWorkbook == null)
            {
                return false;
            }
            XlsxNodeList xlsxNodeList = new XlsxNodeList(xmlWorkbook.DOMParam.root);
            if (workbook.sheets != null)
            {
                // The sheets element is rebuilt and swapped in only when the collection was
                // modified, for example by CreateNewSheet, RenameSheet or DeleteSheet.
                if (workbook.sheets.modify)
                {
                    XlsxElement xlsxElement = new XlsxElement();
                    xlsxElement.Create(xmlWorkbook.DOMParam, workbook.sheets.nodeName);
                    if (!workbook.sheets.SetElementData(xmlWorkbook.DOMParam, xlsxElement))
                    {
                        return false;
                    }
                    xlsxNodeList.ReplaceChild(workbook.sheets.nodeName, xlsxElement.element);
                }
            }
            if (workbook.sheets != null)
            {
                for (int i = 0; i < sheetDataList.Count; i++)
                {
                    XlsxSheetData xlsxSheetData = sheetDataList[i];
                    if (xlsxSheetData != null && xlsxSheetData.worksheet != null)
                    {
                        // In SAX mode, sheets with an entry use the streaming overload; otherwise
                        // the DOM overload is used.
                        if (baseXlsxZip.xmlMode == XmlMode.SAX && xlsxSheetData.xmlsEntry != null)
                        {
                            if (!xlsxSheetData.SetElementData(xlsxSheetData.xmlsEntry.DOMParam))
                            {
                                return false;
                            }
                        }
                        else
                        {
                            if (!xlsxSheetData.SetElementData(xlsxSheetData.xmlsEntry.DOMParam, null))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            if (workbook.definedNames != null)
            {
                if (workbook.definedNames.modify)
                {
                    // Unused children are pruned first. If none remain, the element is removed
                    // entirely. Otherwise it replaces the loaded element, or, when the workbook
                    // had none at load (bit 256 clear), it is appended relative to the "sheets"
                    // element.
                    workbook.definedNames.ChildCheckAndDelete();
                    if (workbook.definedNames.GetMainChildCount() < 1)
                    {
                        xlsxNodeList.RemoveChild(workbook.definedNames.nodeName);
                    }
                    else
                    {
                        XlsxElement xlsxElement = new XlsxElement();
                        xlsxElement.Create(xmlWorkbook.DOMParam, workbook.definedNames.nodeName);
                        if (!workbook.definedNames.SetElementData(xmlWorkbook.DOMParam, xlsxElement))
                        {
                            return false;
                        }
                        if ((validEntryFlags & 256u) != 0)
                        {
                            xlsxNodeList.ReplaceChild(workbook.definedNames.nodeName, xlsxElement.element);
                        }
                        else
                        {
                            xlsxNodeList.AppendChild(xlsxElement.element, "sheets", true);
                        }
                    }
                }
            }
            if (workbook.bookViews != null)
            {
                if (workbook.bookViews.modify)
                {
                    XlsxElement xlsxElement = new XlsxElement();
                    xlsxElement.Create(xmlWorkbook.DOMParam, workbook.bookViews.nodeName);
                    if (!workbook.bookViews.SetElementData(xmlWorkbook.DOMParam, xlsxElement))
                    {
                        return false;
                    }
                    xlsxNodeList.ReplaceChild(workbook.bookViews.nodeName, xlsxElement.element);
                }
            }
            // Styles are serialised whenever the part exists, with no modify check here.
            if (xlsxStyles != null)
            {
                if (!xlsxStyles.SetElementData(xlsxStyles.xmlsEntry.DOMParam, null))
                {
                    return false;
                }
            }

            if (xlsxSharedStrings != null)
            {
                if (baseXlsxZip.xmlMode == XmlMode.SAX && xlsxSharedStrings.xmlsEntry != null)
                {
                    if (!xlsxSharedStrings.SetElementData(xlsxSharedStrings.xmlsEntry, xlsxSharedStrings.xmlsEntry.xlsxXml, xlsxSharedStrings.xmlsEntry.DOMParam.namespaceURI))
                    {
                        return false;
                    }
                }
                else if (!xlsxSharedStrings.SetElementData(xlsxSharedStrings.xmlsEntry.DOMParam, null))
                {
                    return false;
                }
            }
            if (xlsxCalcChain != null)
            {
                // A chain that was modified and emptied while editing (for example by
                // CalcChainClear) loses its content-type override, its zip entry and its workbook
                // relationship.
                if (xlsxCalcChain.calcChain != null && xlsxCalcChain.calcChain.modify && xlsxCalcChain.calcChain.searchTable.Count == 0)
                {  // 処理中になくなったらファイル削除
                    RemoveOverride(xlsxCalcChain.xmlsEntry.fullName);
                    baseXlsxZip.Remove(xlsxCalcChain.xmlsEntry);
                    workbook.workbookRelationships.RemoveChild(xlsxCalcChain.ownRelationship);
                    xlsxCalcChain.xmlsEntry = null;
                }
                else
                {
                    if (!xlsxCalcChain.SetElementData(xlsxCalcChain.xmlsEntry.DOMParam, null))
                    {
                        return false;
                    }
                }
            }
            // Content types and workbook relationships are written after the calc-chain step, so
            // the override and relationship it removed are left out of the output.
            if (contentTypes != null)
            {
                if (!contentTypes.SetElementData(xmlContent_Types.DOMParam, null))
                {
                    return false;
                }
            }
            if (workbook.workbookRelationships != null)
            {
                if (!workbook.workbookRelationships.SetElementData(xmlRelsWorkbook.DOMParam, null))
                {
                    return false;
                }
            }
            if (xlsxCustom != null)
            {
                if (!xlsxCustom.SetElementData(xlsxCustom.xmlsEntry.DOMParam, null))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// workbook関係のrelationshipsのみ取得
        /// </summary>
        /// <returns></returns>
        internal bool LoadRelationships()
        {
            // Needs baseXlsxZip, which GetElementData sets before calling. An empty relationships
            // part gets the theme and styles relationships added.
            xmlRelsWorkbook = SearchEntry(null, "xl/_rels/workbook.xml.rels");
            if (xmlRelsWorkbook == null)
            {
                return false;
            }
            XlsxNode xlsxNode = new XlsxNode();
            xlsxNode.Attach(xmlRelsWorkbook.DOMParam.root, false);
            workbook.workbookRelationships = new CT_Relationships(xlsxNode);
            if (workbook.workbookRelationships.GetMainChildCount() == 0)
            {
                workbook.workbookRelationships.CreateRelationship("http://schemas.openxmlformats.org/officeDocument/2006/relationships/theme", "theme/theme1.xml");
                workbook.workbookRelationships.CreateRelationship("http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles", "styles.xml");
            }
            return true;
        }

        /// <summary>
        /// テーマから色を指定して取得
        /// </summary>
        /// <param name="schemeColorName"></param>
        /// <returns></returns>
        internal int GetThemeSchemeColor(string schemeColorName)
        {
            // Before GetElementData has built the table, the default color for the name is
            // returned; afterwards the loaded theme value is used.
            int index = ST_SchemeColorVal.GetIndex(schemeColorName);
            if (themeSchemeColorVal == null)
            {
                return ST_SchemeColorVal.GetColorFromIndex(index);
            }
            else
            {
                return themeSchemeColorVal[index];
            }
        }

        /// <summary>
        /// 数式情報の範囲内消去
        /// </summary>
        /// <param name="worksheet"></param>
        /// <param name="sx"></param>
        /// <param name="sy"></param>
        /// <param name="ex"></param>
        /// <param name="ey"></param>
        /// <returns></returns>
        internal bool CalcChainClear(CT_worksheet worksheet, int sx, int sy, int ex, int ey)
        {
            // Without a calc chain there is nothing to clear. Otherwise SearchCalcChain(0, 0, 0,
            // false, null) is called only to make sure searchTable is sorted before the binary
            // search.
            if (xlsxCalcChain == null)
            {
                return true;
            }
            SearchCalcChain(0, 0, 0, false, null);
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return true;
            }
            int srhSheetNum = worksheet.ownSheetIndex;
            CT_c2 calc_c2 = new CT_c2();
            calc_c2.rx = sx;
            calc_c2.ry = sy;
            calc_c2.internali = srhSheetNum;
            // Finds the first entry at or after (sheet, sx, sy). The loop below stops at another
            // sheet or once ry passes ey, which relies on searchTable being ordered by sheet and
            // then by ry.
            int i = xlsxCalcChain.calcChain.BinarySearch(calc_c2, SearchMode.FindOfStartPos, xlsxCalcChain.calcChain.searchTable);
            if (i < 0)
            {
                return false;
            }
            while (i < cocChainCount)
            {   // 数式機能あり
                int nextNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 dst_c2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[nextNo];
                if (dst_c2.internali != calc_c2.internali ||
                    dst_c2.ry > ey)
                {
                    break;
                }
                // Entries in the row band but outside sx..ex are stepped over, and the walk
                // continues.
                if (dst_c2.rx >= sx && dst_c2.rx <= ex && dst_c2.ry >= sy && dst_c2.ry <= ey)
                {   // 範囲内
                    CT_c dstCell = dst_c2.formulaCell;
                    if (dstCell != null && dstCell.f != null)
                    {
                        // Moves the shared-formula base out of the range before its chain entry is
                        // dropped.
                        worksheet.xlsxSheetData.MoveSharedFormulaBase(dstCell, sx, sy, ex, ey);
                    }
                    xlsxCalcChain.calcChain.SetModify();
                    // The entry is marked deleted and removed from searchTable only. i and the
                    // count are stepped back so the element that slides into slot i is not
                    // skipped.
                    dst_c2.deleted = true;
                    dst_c2.orgTblNo = -1;
                    xlsxCalcChain.calcChain.searchTable.RemoveAt(i);
                    i--;
                    cocChainCount--;
                }
                i++;
            }
            return true;
        }

        /// <summary>
        /// calcChainの数式アドレスを変更する
        /// </summary>
        /// <param name="rx"></param>
        /// <param name="ry"></param>
        /// <param name="deleteXCount"></param>
        /// <param name="deleteYCount"></param>
        /// <param name="moveXCount"></param>
        /// <param name="moveYCount"></param>
        /// <param name="worksheet"></param>
        /// <returns></returns>
        internal bool CalcChainChangeAddress(int rx, int ry, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount, CT_worksheet worksheet)
        {
            // Called after cells are inserted, deleted or moved on the worksheet. Every formula in
            // the chain, on any sheet, has its references into that sheet adjusted. Shared-formula
            // ranges and chain addresses are updated only for entries on the same sheet.
            if (xlsxCalcChain == null)
            {
                return true;
            }
            SearchCalcChain(0, 0, 0, false, null);
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return true;
            }
            int srhSheetNum = worksheet.ownSheetIndex;
            int oldSheetIndex = -1;
            XlsxSheetData srhXlsxSheetData = null;
            for (int i = 0; i < cocChainCount; i++)
            {   // 全部をさがす
                int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 c2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
                // The sheet lookup is cached for each run of equal internali. If the lookup fails,
                // the entry is skipped and oldSheetIndex is not updated, so the next entry looks
                // the sheet up again.
                if (c2.internali != oldSheetIndex)
                {
                    srhXlsxSheetData = SelectSheetBySheetId(c2.internali);
                    if (srhXlsxSheetData == null)
                    {
                        continue;
                    }
                    oldSheetIndex = c2.internali;
                }
                if (c2.formulaCell != null && c2.formulaCell.f != null)
                {
                    CT_f ct_f = c2.formulaCell.f;
                    ct_f.ChangeCtrlAddress(srhSheetNum, rx, ry, deleteXCount, deleteYCount, moveXCount, moveYCount, true);
                    if (srhSheetNum == oldSheetIndex && XlsxBaseAttr.IsValid(ct_f.reference))
                    {
                        int sx = ct_f.rsx;
                        int sy = ct_f.rsy;
                        int ex = ct_f.rex;
                        int ey = ct_f.rey;
                        // The shared range is moved like any other reference. A non-zero result
                        // means the range was affected.
                        int isExpand = FormulaCtrl.ChangeAddressXYW(rx, ry, deleteXCount, deleteYCount, moveXCount, moveYCount, ref sx, ref sy, 3, ref ex, ref ey, 3, false);
                        if (isExpand != 0)
                        {   // 共有数式
                            // When cells are moved, the shared formula is expanded into ordinary
                            // formulas. When they are only inserted or deleted, the new range is
                            // written back into reference.
                            if (moveYCount > 0 || moveXCount > 0)
                            {  // 移動元のSharedFormulaを展開しなくてはならない
                                ExpandAllSharedFormula(srhXlsxSheetData, i);
                            }
                            else
                            {
                                ct_f.rsx = sx;
                                ct_f.rsy = sy;
                                ct_f.rex = ex;
                                ct_f.rey = ey;
                                ct_f.reference.value = XlsxShared.SetRefAddress(ct_f.rsx, ct_f.rsy, ct_f.rex, ct_f.rey); ;
                                ct_f.SetSharedRef();
                            }
                        }
                    }
                }
                if (srhSheetNum == c2.internali)
                {   // calcChainのアドレス
                    // Both rx and ry are shifted by their counts once either axis qualifies.
                    // Example: ry 10 with moveYCount -3 takes an entry at row 15 to 12. An entry
                    // at 11 would land at 8, which is before ry, so it is removed below.
                    if ((moveYCount != 0 && c2.ry >= ry) || (moveXCount != 0 && c2.rx >= rx))
                    {
                        c2.ry += moveYCount;
                        c2.rx += moveXCount;
                        c2.r.value = new XlsxShared.Cells(c2.rx, c2.ry).GetName();
                        xlsxCalcChain.calcChain.SetModify();
                        //セルの移動元がなくなった場合には、calcChainデータを削除
                        if ((moveYCount != 0 && c2.ry < ry) || (moveXCount != 0 && c2.rx < rx))
                        {
                            c2.deleted = true;
                            c2.orgTblNo = -1;
                            xlsxCalcChain.calcChain.searchTable.RemoveAt(i);
                            i--;
                            cocChainCount--;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// calcChain先頭の共有数式をすべて展開する
        /// </summary>
        /// <param name="sheet"></param>
        /// <param name="baseIndex"></param>
        /// <returns></returns>
        internal bool ExpandAllSharedFormula(XlsxSheetData sheet, int baseIndex)
        {
            // baseIndex is a position in searchTable. Only the entries after it that belong to the
            // same sheet are scanned, and the scan stops at the first entry of another sheet. Each
            // cell whose internalsi matches the base is expanded from the base.
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            int srhSheetNum = sheet.worksheet.ownSheetIndex;
            int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[baseIndex]).orgTblNo;
            CT_c2 baseC = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
            CT_c baseCell = baseC.formulaCell;
            for (int i = baseIndex + 1; i < cocChainCount; i++)
            {
                int nowNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 nowC2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[nowNo];
                if (nowC2.internali != srhSheetNum)
                {
                    break;
                }
                if (nowC2.formulaCell != null)
                {
                    CT_c nowCell = nowC2.formulaCell;
                    if (nowCell.f.internalsi == baseCell.f.internalsi)
                    {
                        sheet.ExpandSharedFormula(nowCell, baseCell, false);
                    }
                }
            }
            // Afterwards the base's si, t and reference are emptied and SetSharedRef runs, so the
            // base no longer acts as a shared-formula head.
            if (baseCell != null && baseCell.f != null && baseCell.f.rsx >= 0)
            {  // 共有数式情報の初期化
                if (!XlsxBaseAttr.IsValid(baseCell.f.si))
                {
                    baseCell.f.si = new XlsxBaseAttr();
                }
                baseCell.f.si.value = "";
                if (!XlsxBaseAttr.IsValid(baseCell.f.t))
                {
                    baseCell.f.t = new XlsxBaseAttr();
                }
                baseCell.f.t.value = "";
                if (!XlsxBaseAttr.IsValid(baseCell.f.reference))
                {
                    baseCell.f.reference = new XlsxBaseAttr();
                }
                baseCell.f.reference.value = "";
                baseCell.f.SetSharedRef();
            }
            return true;
        }

        /// <summary>
        /// 共有数式ヘッドの情報を取得
        /// </summary>
        /// <param name="sheetIndex"></param>
        /// <param name="sharedIndex"></param>
        /// <returns></returns>
        internal CT_c GetSharedFomulaBase(int sheetIndex, int sharedIndex)
        {
            // Starts at the sheet's first chain entry (key rx 0, ry 0) and scans linearly within
            // the sheet. It returns the first cell whose internalsi matches and whose f.rsx is not
            // negative, or null once the scan leaves the sheet.
            if (xlsxCalcChain == null)
            {
                return null;
            }
            SearchCalcChain(0, 0, 0, false, null);
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return null;
            }
            CT_c2 calc_c2 = new CT_c2();
            calc_c2.ry = 0;
            calc_c2.rx = 0;
            calc_c2.internali = sheetIndex;
            int i = xlsxCalcChain.calcChain.BinarySearch(calc_c2, SearchMode.FindOfStartPos, xlsxCalcChain.calcChain.searchTable);
            if (i < 0)
            {
                return null;
            }
            while (i < cocChainCount)
            {   // 数式機能あり
                int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 base_c2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
                if (base_c2.internali != calc_c2.internali)
                {
                    return null;
                }
                CT_c baseC = base_c2.formulaCell;
                if (baseC != null && baseC.f != null && baseC.f.internalsi == sharedIndex)
                {
                    if (baseC.f.rsx >= 0)
                    {
                        return baseC;
                    }
                }
                i++;
            }
            return null;
        }

        /// <summary>
        /// CalcChainのシートコピー処理
        /// </summary>
        /// <param name="worksheet"></param>
        /// <param name="sourceSheetIndex"></param>
        /// <returns></returns>
        internal bool CalcChainSheetCopy(CT_worksheet worksheet, int sourceSheetIndex)
        {
            // worksheet is the new sheet and sourceSheetIndex the sheet being copied. A failed
            // search means the source has no formulas, which is not an error, so it returns true.
            if (xlsxCalcChain == null)
            {
                return true;
            }
            SearchCalcChain(0, 0, 0, false, null);
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return true;
            }
            int dstSheetIndex = worksheet.ownSheetIndex;
            CT_c2 calc_c2 = new CT_c2();
            calc_c2.ry = 0;
            calc_c2.rx = 0;
            calc_c2.internali = sourceSheetIndex;
            int i = xlsxCalcChain.calcChain.BinarySearch(calc_c2, SearchMode.FindOfStartPos, xlsxCalcChain.calcChain.searchTable);
            if (i < 0)
            {
                return true;
            }
            List<CT_c2> calcChainC2List = new List<CT_c2>();
            // The source entries are collected first, because the SearchCalcChain calls below add
            // entries and would shift searchTable under the loop.
            while (i < cocChainCount)
            {   // コピー元シートの数式探し
                int nextNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 sourceC2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[nextNo];
                if (sourceC2.internali != calc_c2.internali)
                {
                    break;
                }
                calcChainC2List.Add(sourceC2);
                i++;
            }
            for (int j = 0; j < calcChainC2List.Count; j++)
            {
                CT_c2 sourceC2 = calcChainC2List[j];
                // The cell is taken from the new worksheet at the source entry's rx, ry. Its
                // formula is reloaded and then registered in the chain under the new sheet id.
                CT_c sourceCell = worksheet.sheetData.SelectCell(sourceC2.rx, sourceC2.ry);
                if (sourceCell != null && sourceCell.f != null)
                {
                    sourceCell.f.LoadCtrlString();//指す場所が変わるので再度数式を取り込む
                }
                SearchCalcChain(sourceC2.rx, sourceC2.ry, dstSheetIndex, false, sourceCell);
            }
            return true;
        }

        /// <summary>
        /// シート名の改名を数式に反映
        /// </summary>
        /// <param name="sheetIndex"></param>
        internal bool CalcChainSheetNameChange(int sheetIndex)
        {
            // Used by RenameSheet before the name changes. Every formula in the chain is handed
            // the renamed sheet's id.
            if (xlsxCalcChain == null)
            {
                return true;
            }
            SearchCalcChain(0, 0, 0, false, null);
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return true;
            }
            for (int i = 0; i < cocChainCount; i++)
            {   // 名前を置き換え
                int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 dstC2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
                if (dstC2.formulaCell != null && dstC2.formulaCell.f != null)
                {
                    dstC2.formulaCell.f.ChangeSheetName(sheetIndex);
                }
            }
            return true;
        }

        /// <summary>
        /// 定義名のシートコピー処理
        /// </summary>
        /// <param name="sourceSheetName"></param>
        /// <param name="insertPosition"></param>
        /// <returns></returns>
        internal bool DefinedNameSheetCopy(string sourceSheetName, int insertPosition)
        {
            // Copies the names that belong to the source sheet as names local to the new sheet at
            // insertPosition, with their references retargeted from the source id to the new id.
            // The searchTable is rebuilt first if its count has drifted from the node list.
            if (workbook.definedNames == null)
            {
                return true;
            }
            int definedNameCount = workbook.definedNames.GetMainChildCount();
            if (definedNameCount < 1)
            {
                return true;
            }
            // 定義名
            if (definedNameCount != workbook.definedNames.searchTable.Count)
            {
                workbook.definedNames.SearchDefinedNameNo(null);
            }

            int sheetDataListCount = sheetDataList.Count;
            int oldSheetIndex2 = -1;
            int oldSheetListIndex2 = -1;
            for (int i = 0; i < sheetDataListCount; i++)
            {
                // The source is found by an exact, case-sensitive name match. oldSheetListIndex2
                // is its tab position and oldSheetIndex2 its sheet id.
                if (string.Compare(sheetDataList[i].name, sourceSheetName) == 0)
                {
                    oldSheetListIndex2 = i;
                    oldSheetIndex2 = sheetDataList[i].worksheet.ownSheetIndex;
                    break;
                }
            }
            if (oldSheetListIndex2 < 0)
            {
                return false;
            }
            // Clamped to the last position, matching where CreateNewSheet appends a sheet for an
            // out-of-range position.
            if (insertPosition < 0 || insertPosition >= sheetDataListCount)
            {
                insertPosition = sheetDataListCount - 1;
            }
            DefinedNameKey definedNameKey = new DefinedNameKey();
            definedNameKey.createMode = true;
            definedNameKey.localSheetId = insertPosition;
            int newSheetIndex2 = sheetDataList[insertPosition].worksheet.ownSheetIndex;
            // definedNameCount was taken before the loop, so names created by SearchDefinedNameNo
            // during the loop are not visited again.
            for (int i = 0; i < definedNameCount; i++)
            {   // 定義名テーブルからコピー元のシートの名前を探し、正規化して再登録
                CT_definedName ctDefinedName = (CT_definedName)workbook.definedNames.mainNodeList[i];
                if (ctDefinedName == null)
                {
                    continue;
                }
                // Workbook-wide names (local id -1) are copied only when their first reference
                // points at the source sheet. The copy becomes local to the new sheet through
                // definedNameKey.localSheetId.
                if (ctDefinedName.internalLocalSheetId == -1)
                {
                    definedNameKey.areas = ctDefinedName.nodeValue;
                    definedNameKey.name = XlsxBaseAttr.IsValid(ctDefinedName.name) ? ctDefinedName.name.value : "";
                    definedNameKey.comment = XlsxBaseAttr.IsValid(ctDefinedName.comment) ? ctDefinedName.comment.value : "";
                    FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
                    tmpFormulaCtrl.AnalysString(definedNameKey.areas, null, this);
                    int ctrlNo = 1;
                    int sharedSx = -1;
                    int sharedSy = -1;
                    int sharedEx = -1;
                    int sharedEy = -1;
                    tmpFormulaCtrl.GetFirstAddress(ref ctrlNo, ref sharedSx, ref sharedSy, ref sharedEx, ref sharedEy);
                    if (ctrlNo != oldSheetIndex2)
                    {
                        continue;
                    }
                    tmpFormulaCtrl.ChangeSheetId(oldSheetIndex2, newSheetIndex2);
                    tmpFormulaCtrl.FlashString(ref definedNameKey.areas);
                    workbook.definedNames.SearchDefinedNameNo(definedNameKey);
                }
                // Names local to the source's tab position are always copied, with their
                // references retargeted the same way.
                if (ctDefinedName.internalLocalSheetId == oldSheetListIndex2)
                {
                    definedNameKey.areas = ctDefinedName.nodeValue;
                    definedNameKey.name = XlsxBaseAttr.IsValid(ctDefinedName.name) ? ctDefinedName.name.value : "";
                    definedNameKey.comment = XlsxBaseAttr.IsValid(ctDefinedName.comment) ? ctDefinedName.comment.value : "";
                    FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
                    tmpFormulaCtrl.AnalysString(definedNameKey.areas, null, this);
                    tmpFormulaCtrl.ChangeSheetId(oldSheetIndex2, newSheetIndex2);
                    tmpFormulaCtrl.FlashString(ref definedNameKey.areas);
                    workbook.definedNames.SearchDefinedNameNo(definedNameKey);
                }
            }
            return true;
        }

        /// <summary>
        /// 参照テーブルから消去
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        internal bool RemoveOverride(string name)
        {
            // Returns false for a null name or an override that is not found. Otherwise it removes
            // exactly that one Override and marks the content types for write-back.
            if (name == null)
            {
                return false;
            }
            int findNo = -1;
            CT_Override ctOverride = contentTypes.SearchOverrideName(name, ref findNo);
            if (ctOverride == null)
            {
                return false;
            }
            contentTypes.RemoveChild(findNo, 1);
            contentTypes.SetModify();
            return true;
        }

        /// <summary>
        /// relationsType値からフラグ値を取得
        /// </summary>
        /// <param name="relationType"></param>
        /// <param name="flags"></param>
        /// <returns></returns>
        internal XlsxRelationType GetRelationType(string relationType, ref uint flags)
        {
            // The prefix is compared case-insensitively and the remainder case-sensitively. Each
            // known type ORs its own bit into flags (drawing 1, pivotTable 2, table 4, chart 8,
            // comments 16, hyperlink 32), so callers can collect several types. Unknown types
            // leave flags unchanged.
            int relationsipsTypeLength = "http://schemas.openxmlformats.org/officeDocument/2006/relationships/".Length;
            if (string.Compare(relationType, 0, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/", 0, relationsipsTypeLength, true) != 0)
            {
                return XlsxRelationType.Unknown;
            }
            string type = relationType.Substring(relationsipsTypeLength);
            if (string.Compare(type, "drawing") == 0)
            {
                flags |= 1u;
                return XlsxRelationType.Drawing;
            }
            if (string.Compare(type, "chart") == 0)
            {
                flags |= 8u;
                return XlsxRelationType.Chart;
            }
            if (string.Compare(type, "pivotTable") == 0)
            {
                flags |= 2u;
                return XlsxRelationType.PivotTable;
            }
            if (string.Compare(type, "comments") == 0)
            {
                flags |= 16u;
                return XlsxRelationType.Comments;
            }
            if (string.Compare(type, "table") == 0)
            {
                flags |= 4u;
                return XlsxRelationType.Table;
            }
            if (string.Compare(type, "hyperlink") == 0)
            {
                flags |= 32u;
                return XlsxRelationType.Hyperlink;
            }
            return XlsxRelationType.Unknown;
        }

        //----
        internal XmlsEntry SearchEntry(string prefix, string name)
        {
            // Thin forwarders to baseXlsxZip, usable only after GetElementData has assigned it.
            return baseXlsxZip.Search(prefix, name);
        }

        internal XmlsEntry AppendEntry(string name, byte[] data, uint size)
        {
            return baseXlsxZip.AppendBinaryEntry(name, data, size);
        }

        internal XmlsEntry AppendEntry(string name, string namespaceURI, string docData)
        {
            return baseXlsxZip.AppendXmlsEntry(name, namespaceURI, docData);
        }

        internal XmlsEntry CopyEntry(string name, XmlsEntry sourceEntry)
        {
            return baseXlsxZip.CopyEntry(name, sourceEntry);
        }

        /// <summary>
        /// シート番号からXlsxSheetDataを取得
        /// </summary>
        /// <param name="sheetNo"></param>
        /// <returns></returns>
        internal XlsxSheetData SelectSheet(int sheetNo)
        {
            // Looks the sheet up by tab position. A placeholder without a parsed worksheet counts
            // as absent.
            if (sheetNo < 0 || sheetNo >= sheetDataList.Count)
            {
                return null;
            }
            if (sheetDataList[sheetNo].worksheet == null)
            {
                return null;
            }
            return sheetDataList[sheetNo];
        }
        /// <summary>
        /// sheetNameからXlsxSheetDataを取得
        /// </summary>
        /// <param name="sheetName"></param>
        /// <returns></returns>
        internal XlsxSheetData SelectSheet(string sheetName)
        {
            // Doubled single quotes are collapsed before the case-insensitive search: "Bob''s"
            // becomes "Bob's". A lone quote is kept, so "'Data'" is searched with its quotes.
            XlsxSheetData ref_key = new XlsxSheetData();
            ref_key.name = sheetName;
            // シート名にシングルクォーテーション（'）が含まれているので除去処理
            if (sheetName.Contains("'"))
            {
                char[] cBlank = new char[sheetName.Length];

                int j = 0;
                int sCount = sheetName.Length;
                for (int i = 0; i < sCount; i++)
                {
                    cBlank[j++] = sheetName[i];
                    if (sheetName[i] == '\'' && i + 1 < sCount && sheetName[i + 1] == '\'')
                    {
                        i++;
                    }
                }

                ref_key.name = new string(cBlank, 0, j);
            }
            int sheetNo = BinarySearch(ref_key, SearchMode.FindOnly, searchTable);
            if (sheetNo >= 0)
            {
                return searchTable[sheetNo];
            }
            return null;
        }
        /// <summary>
        /// シートインデックスからXlsxSheetDataを取得（シート非表示などでも取得される）
        /// </summary>
        /// <param name="sheetId"></param>
        /// <returns></returns>
        internal XlsxSheetData SelectSheetBySheetId(int sheetId)
        {
            // Matches the numeric sheetId stored in ownSheetIndex, not the tab position, and
            // returns the first match in tab order.
            int getMainChildCount = sheetDataList.Count;
            for (int i = 0; i < getMainChildCount; i++)
            {
                if (sheetDataList[i].worksheet != null && sheetDataList[i].worksheet.ownSheetIndex == sheetId)
                {
                    return sheetDataList[i];
                }
            }
            return null;
        }
        /// <summary>
        /// 新規TableId値を取得
        /// </summary>
        /// <returns></returns>
        internal int GetNextTableIdNo()
        {
            // The first call scans every entry whose name starts with "xl/tables/table"
            // (case-insensitive), parses its table id and keeps the maximum. With none found it
            // uses 0, so the first id is 1. Example: ids 2 and 5 give 6, and the next call gives
            // 7.
            if (tableId_max >= 0)
            {
                return ++tableId_max;
            }
            string startStr = "xl/tables/table";
            int startStrLength = startStr.Length;
            int maxCount = baseXlsxZip.xmlsEntry.Count;
            for (int i = 0; i < maxCount; i++)
            {
                XmlsEntry entry = baseXlsxZip.xmlsEntry[i];
                if (string.Compare(startStr, 0, entry.fullName, 0, startStrLength, true) == 0)
                {
                    XlsxNode node = new XlsxNode();
                    node.Attach(entry.DOMParam.root, false);
                    CT_table ctTable = new CT_table(node);
                    int id = 0;
                    int.TryParse(ctTable.id.value, out id);
                    ctTable = null;
                    if (tableId_max < id)
                    {
                        tableId_max = id;
                    }
                }
            }
            if (tableId_max < 0)
            {
                tableId_max = 0;
            }
            return ++tableId_max;
        }
        /// <summary>
        /// シート名をリネームする
        /// </summary>
        /// <param name="oldSheetName"></param>
        /// <param name="newSheetName"></param>
        /// <returns></returns>
        internal bool RenameSheet(string oldSheetName, string newSheetName)
        {
            // Fails if the new name is invalid, already used (case-insensitive, so a change of
            // letter case alone is refused) or if the old name is unknown.
            if (newSheetName != null && XlsxShared.CheckSheetName(newSheetName) == 0)
            {
                return false;
            }

            XlsxSheetData ref_key = new XlsxSheetData();
            ref_key.name = newSheetName;
            int sheetNo = BinarySearch(ref_key, SearchMode.FindOnly, searchTable);

            if (sheetNo >= 0)
            {
                return false;
            }

            ref_key.name = oldSheetName;
            // 改名前のsheetNo
            sheetNo = BinarySearch(ref_key, SearchMode.FindOnly, searchTable);

            if (sheetNo < 0)
            {
                return false;
            }

            XlsxSheetData xlsxSheetData = searchTable[sheetNo];

            // The chain formulas and the defined names are told about the sheet before its name
            // changes. The rename flag on definedNames is cleared again with -1 once the rename is
            // done.
            CalcChainSheetNameChange(xlsxSheetData.worksheet.ownSheetIndex);

            if (workbook.definedNames != null)
            {
                workbook.definedNames.SetRenameFlag(xlsxSheetData.worksheet.ownSheetIndex);
            }

            // The entry is removed before its name changes and re-added after, so searchTable
            // stays sorted.
            searchTable.RemoveAt(sheetNo);
            xlsxSheetData.sheet.name.value = newSheetName;
            xlsxSheetData.name = newSheetName;
            SortedAddChild(xlsxSheetData, searchTable);
            xlsxSheetData.sheet.SetModify();

            if (workbook.definedNames != null)
            {
                workbook.definedNames.SetRenameFlag(-1);
            }

            XlsxBookData xlsxBookData = this;
            CT_Relationships ctRelationships = xlsxSheetData.sheetRelationships;
            int maxCount = ctRelationships != null ? ctRelationships.GetMainChildCount() : 0;
            string newSheetName_replaced = XlsxShared.GetSheetNameString(newSheetName);
            // Only Drawing relationships of the sheet are followed. For each chart part under the
            // drawing, the sheet name stored in the chart is updated to the form returned by
            // GetSheetNameString.
            for (int i = 0; i < maxCount; i++)
            {
                CT_Relationship ctRelationship = (CT_Relationship)ctRelationships.mainNodeList[i];
                uint flags = 0;
                XlsxRelationType relationType = xlsxBookData.GetRelationType(ctRelationship.Type.value, ref flags);
                if (relationType == XlsxRelationType.Drawing)
                {
                    if (xlsxSheetData.xlsxDrawing != null && xlsxSheetData.xlsxDrawing.drawingRelationships != null)
                    {
                        CT_Relationships drawingRelationships = xlsxSheetData.xlsxDrawing.drawingRelationships;
                        int drawingCount = drawingRelationships.GetMainChildCount();
                        for (int j = 0; j < drawingCount; j++)
                        {
                            CT_Relationship drawingCt_Relationship = (CT_Relationship)drawingRelationships.mainNodeList[j];
                            XmlsEntry drawingEntry = xlsxBookData.SearchEntry(null, XlsxShared.RootPathConvert(drawingCt_Relationship.Target.value, false));
                            uint tmpFlags = 0;
                            XlsxRelationType drawingRelationType = xlsxBookData.GetRelationType(drawingCt_Relationship.Type.value, ref tmpFlags);
                            if (drawingEntry != null && drawingRelationType == XlsxRelationType.Chart)
                            {
                                DirectChangeChart directChangeChart = new DirectChangeChart();
                                directChangeChart.ChangeSheetName(drawingEntry.DOMParam, xlsxBookData, newSheetName_replaced);
                            }
                        }
                    }
                    continue;
                }
            }
            return true;
        }

        /// <summary>
        /// シート削除
        /// </summary>
        /// <param name="sheetNo"></param>
        /// <param name="sheetCount"></param>
        /// <returns></returns>
        internal bool DeleteSheet(int sheetNo, int sheetCount)
        {
            // Returns false when the range leaves sheetDataList. Sheets are removed from the
            // highest index down so that lower indexes stay valid: sheetNo 1 with count 2 deletes
            // index 2, then index 1.
            bool isDeleteMode = false;
            if (sheetNo < 0 || sheetNo + sheetCount > sheetDataList.Count)
            {
                return false;
            }
            for (int i = 0; i < sheetCount; i++)
            {
                int srchSheet = sheetNo + sheetCount - i - 1;
                XlsxSheetData xlsxSheetData = sheetDataList[srchSheet];

                // definedNameから削除
                if (workbook.definedNames != null)
                {
                    int sheetIndexNo = -1;
                    // The defined names are told about the sheet's tab position, which SelectId
                    // finds from the sheet's relationship id.
                    workbook.sheets.SelectId(xlsxSheetData.sheet.r_id.value, ref sheetIndexNo);
                    if (sheetIndexNo >= 0)
                    {
                        workbook.definedNames.DeleteSheet(sheetIndexNo);
                    }
                }
                // Clears the sheet's whole grid from the calc chain: 16383 and 1048575 are the
                // last zero-based column and row of an xlsx sheet.
                CalcChainClear(xlsxSheetData.worksheet, 0, 0, 16383, 1048575);
                RemoveOverride(xlsxSheetData.xmlsEntry.fullName);
                workbook.workbookRelationships.RemoveChild(xlsxSheetData.myOwnRelationship);
                // drawingのrelation更新
                if (xlsxSheetData.xlsxDrawing != null && xlsxSheetData.xlsxDrawing.relsXmlsEntry != null && xlsxSheetData.xlsxDrawing.drawingRelationships.modify)
                {
                    xlsxSheetData.xlsxDrawing.drawingRelationships.SetElementData(xlsxSheetData.xlsxDrawing.relsXmlsEntry.DOMParam, null);
                }
                // 所属しているファイルを削除
                if (xlsxSheetData.relsXmlsEntry != null && xlsxSheetData.sheetRelationships != null)
                {
                    CT_Relationships relationships = xlsxSheetData.sheetRelationships;
                    int relationshipsCount = relationships.GetMainChildCount();
                    // Each target part loses its override, its own rels file (through
                    // DeleteRelation, recursively) and its entry. The sheet's relationship list is
                    // then emptied and its rels part removed.
                    for (int j = 0; j < relationshipsCount; j++)
                    {
                        CT_Relationship r = (CT_Relationship)relationships.mainNodeList[j];
                        XmlsEntry entry = SearchEntry(null, XlsxShared.RootPathConvert(r.Target.value, false));
                        if (entry != null)
                        {
                            RemoveOverride(entry.fullName);
                            InternalFileName internalFileName = new InternalFileName(entry.fullName);
                            internalFileName.GetRelationsipsFileName();
                            DeleteRelation(internalFileName);
                            entry.fileData = null;
                            baseXlsxZip.Remove(entry);
                        }
                        relationships.mainNodeList[j] = null;
                    }
                    relationships.mainNodeList.Clear();
                    relationships.SetModify();

                    baseXlsxZip.Remove(xlsxSheetData.relsXmlsEntry);
                    xlsxSheetData.relsXmlsEntry = null;
                }
                //パーツ削除
                baseXlsxZip.Remove(xlsxSheetData.xmlsEntry);

                //配列削除
                sheetDataList.RemoveAt(srchSheet);
                workbook.sheets.RemoveChild(srchSheet, 1);
                // 検索テーブルから削除
                int id_srchSheetCount = searchTable.Count;
                for (int id_srchSheet = 0; id_srchSheet < id_srchSheetCount; id_srchSheet++)
                {
                    if (ReferenceEquals(xlsxSheetData, searchTable[id_srchSheet]))
                    {
                        searchTable.RemoveAt(id_srchSheet);
                        isDeleteMode = true;
                        break;
                    }
                }
                xlsxSheetData = null;
                // Tab indexes at or after the removed position move back by one: active 3 after
                // deleting index 1 becomes 2. An index of 0 is left as it is.
                int activeSheetNo = GetActiveSheet();
                if (activeSheetNo > 0)
                {
                    if (srchSheet <= activeSheetNo)
                    {
                        SetActiveSheet(--activeSheetNo);
                    }
                }
                int firstSheetNo = GetFirstSheet();
                if (firstSheetNo > 0)
                {
                    if (srchSheet <= firstSheetNo)
                    {
                        SetFirstSheet(--firstSheetNo);
                    }
                }
            }
            if (isDeleteMode)
            {
                workbook.sheets.SetModify();
            }
            return isDeleteMode;
        }
        /// <summary>
        /// シート削除
        /// </summary>
        /// <param name="sheetName"></param>
        /// <returns></returns>
        internal bool DeleteSheet(string sheetName)
        {
            // Finds the sheet by name (case-insensitive), then finds its tab position by reference
            // and deletes that one sheet.
            XlsxSheetData xlsxSheetData = SelectSheet(sheetName);
            if (xlsxSheetData == null)
            {
                return false;
            }
            int sheetDataListCount = sheetDataList.Count;
            for (int i = 0; i < sheetDataListCount; i++)
            {
                if (ReferenceEquals(xlsxSheetData, sheetDataList[i]))
                {
                    return DeleteSheet(i, 1);
                }
            }
            return false;
        }

        /// <summary>
        /// 付属ファイル削除
        /// </summary>
        /// <param name="internalFileName"></param>
        /// <returns></returns>
        internal bool DeleteRelation(InternalFileName internalFileName)
        {
            // Walks the rels file of the given part. Each target that exists loses its override,
            // has its own relationships deleted recursively, and has its entry removed, and
            // finally the rels file itself is removed. It returns false when the part has no rels
            // file, which is where the recursion stops.
            XmlsEntry relsXmlsEntry = SearchEntry(null, internalFileName.GetRelationsipsFileName());
            if (relsXmlsEntry == null)
            {
                return false;
            }
            XlsxNode xlsxNode = new XlsxNode();
            xlsxNode.Attach(relsXmlsEntry.DOMParam.root, false);
            CT_Relationships relationships = new CT_Relationships(xlsxNode);
            int relationshipsCount = relationships.GetMainChildCount();
            for (int i = 0; i < relationshipsCount; i++)
            {
                CT_Relationship r = (CT_Relationship)relationships.mainNodeList[i];
                string target = r.Target.value;
                internalFileName.ReNewFileName(r.Target.value);
                XmlsEntry entry = SearchEntry(null, internalFileName.fileName);
                if (entry != null)
                {
                    RemoveOverride(entry.fullName);
                    DeleteRelation(internalFileName);  //再帰関数で付随するファイルを探しに行く
                    // With imageFileNonDeleteMode on, image targets keep their entry and data;
                    // only the relationship slot is cleared.
                    if (imageFileNonDeleteMode &&
                        r.Type.value != null &&
                        string.Compare("http://schemas.openxmlformats.org/officeDocument/2006/relationships/image", r.Type.value) == 0)
                    {   // 画像ファイルで削除しないモードなのでrelationのみ削除
                        relationships.mainNodeList[i] = null;
                        continue;
                    }
                    entry.fileData = null;
                    baseXlsxZip.Remove(entry);
                }
                relationships.mainNodeList[i] = null;
            }
            relationships.mainNodeList.Clear();
            relationships = null;
            baseXlsxZip.Remove(relsXmlsEntry);
            return true;
        }

        /// <summary>
        /// シート登録数取得
        /// </summary>
        /// <returns></returns>
        internal int GetSheetCount()
        {
            // Counts placeholders too, so it can exceed the number of sheets that have a
            // worksheet.
            return sheetDataList.Count;
        }

        /// <summary>
        /// 選択シート位置
        /// </summary>
        /// <returns></returns>
        internal int GetActiveSheet()
        {
            // Returns 0 when there is no bookViews element. A missing activeTab attribute is
            // created empty so the setters can write to it, and an empty or unparsable value also
            // gives 0.
            if (workbook.bookViews == null)
            {
                return 0;
            }
            if (workbook.bookViews.GetMainChildCount() < 1)
            {
                return 0;
            }
            CT_workbookView ctWorkbookView = (CT_workbookView)workbook.bookViews.GetFirstChild();
            if (!XlsxBaseAttr.IsValid(ctWorkbookView.activeTab))
            {
                ctWorkbookView.activeTab = new XlsxBaseAttr();
            }
            int answer = 0;
            int.TryParse(ctWorkbookView.activeTab.value, out answer);
            return answer;
        }
        /// <summary>
        /// 選択シートセット
        /// </summary>
        /// <param name="sheetNo"></param>
        /// <returns></returns>
        internal bool SetActiveSheet(int sheetNo)
        {
            // Returns false with no bookViews or an out-of-range index. Writing is skipped only
            // when the stored value already parses to sheetNo and is not null. LearnAttribute
            // registers the attribute so it is written out.
            if (workbook.bookViews == null)
            {
                return false;
            }
            if (workbook.bookViews.GetMainChildCount() < 1)
            {
                return false;
            }
            CT_workbookView ctWorkbookView = (CT_workbookView)workbook.bookViews.GetFirstChild();
            if (sheetNo < 0 || sheetNo >= GetSheetCount())
            {
                return false;
            }
            if (!XlsxBaseAttr.IsValid(ctWorkbookView.activeTab))
            {
                ctWorkbookView.activeTab = new XlsxBaseAttr();
            }
            int answer = 0;
            int.TryParse(ctWorkbookView.activeTab.value, out answer);
            if (answer == sheetNo && ctWorkbookView.activeTab.value != null)
            {
                return true;   // 変更なし
            }
            ctWorkbookView.activeTab.value = sheetNo.ToString();
            ctWorkbookView.LearnAttribute("activeTab", null, ctWorkbookView.activeTab, true, -1);
            ctWorkbookView.SetModify();
            return true;
        }

        /// <summary>
        /// 先頭シートを得る
        /// </summary>
        /// <returns></returns>
        internal int GetFirstSheet()
        {
            // Same pattern as GetActiveSheet, for the firstSheet attribute.
            if (workbook.bookViews == null)
            {
                return 0;
            }
            if (workbook.bookViews.GetMainChildCount() < 1)
            {
                return 0;
            }
            CT_workbookView ctWorkbookView = (CT_workbookView)workbook.bookViews.GetFirstChild();
            if (!XlsxBaseAttr.IsValid(ctWorkbookView.firstSheet))
            {
                ctWorkbookView.firstSheet = new XlsxBaseAttr();
            }
            int answer = 0;
            int.TryParse(ctWorkbookView.firstSheet.value, out answer);
            return answer;
        }
        /// <summary>
        /// 先頭シートをセット
        /// </summary>
        /// <param name="sheetNo"></param>
        /// <returns></returns>
        internal bool SetFirstSheet(int sheetNo)
        {
            // Reads firstSheet.value without creating the attribute first. Within this class it is
            // called only after GetFirstSheet, which creates the attribute when missing.
            if (workbook.bookViews == null)
            {
                return false;
            }
            if (workbook.bookViews.GetMainChildCount() < 1)
            {
                return false;
            }
            CT_workbookView ctWorkbookView = (CT_workbookView)workbook.bookViews.GetFirstChild();
            if (sheetNo < 0 || sheetNo >= GetSheetCount())
            {
                return false;
            }
            int answer = 0;
            int.TryParse(ctWorkbookView.firstSheet.value, out answer);
            if (answer == sheetNo && ctWorkbookView.firstSheet.value != null)
            {
                return true;   // 変更なし
            }
            ctWorkbookView.firstSheet.value = sheetNo.ToString();
            ctWorkbookView.LearnAttribute("firstSheet", null, ctWorkbookView.firstSheet, true, -1);
            ctWorkbookView.SetModify();
            return true;
        }

        /// <summary>
        /// デフォルトフォントを指定
        /// </summary>
        /// <param name="fontName"></param>
        /// <param name="fontPoint"></param>
        /// <returns></returns>
        internal bool SetDefaultFont(string fontName, double fontPoint)
        {
            // Changes fonts 0 and 1. A size outside 0..409 points fails, 0 keeps the size, and a
            // null name keeps the name. Font 1 gets (size + 1) / 2, so 11 gives 6. It returns
            // false when neither the name nor the size changed.
            CT_font ctFont = GetFont(0);
            CT_font ctFont1 = GetFont(1);
            if (fontPoint < 0d || fontPoint > 409d)
            {
                return false;
            }
            if (ctFont == null || ctFont1 == null)
            {
                return false;
            }
            bool tmpModify = false;
            if (fontName != null)
            {
                ctFont.name.val.value = fontName;
                ctFont1.name.val.value = fontName;
                ctFont.fontKey.name = ctFont.name.val.value;
                ctFont1.fontKey.name = ctFont1.name.val.value;
                // The scheme is removed after an explicit name is set, so the theme font no longer
                // overrides it.
                ctFont.DeleteScheme();
                ctFont1.DeleteScheme();
                tmpModify = true;
                ctFont.SetModify();
            }
            if (fontPoint > 0)
            {
                ctFont.sz.val.value = fontPoint.ToString();
                ctFont1.sz.val.value = ((fontPoint + 1) / 2).ToString();
                ctFont.fontKey.attr.sz = fontPoint;
                ctFont1.fontKey.attr.sz = (fontPoint + 1) / 2;
                tmpModify = true;
            }
            if (tmpModify)
            {
                ctFont.SetModify();
            }
            else
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Null before GetElementData has parsed the workbook.
        /// </summary>
        internal CT_fileVersion GetFileVersion()
        {
            if (workbook != null)
            {
                return workbook.fileVersion;
            }
            return null;
        }
        /// <summary>
        /// XfCountを取得
        /// </summary>
        /// <returns></returns>
        internal int GetXfCount()
        {
            // Here and in the count getters below, -1 means the part or collection is absent,
            // which is distinct from an empty collection's 0.
            if (xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.cellXfs != null)
                {
                    return xlsxStyles.styleSheet.cellXfs.GetMainChildCount();
                }
            }
            return -1;
        }
        /// <summary>
        /// FontCountを取得
        /// </summary>
        /// <returns></returns>
        internal int GetFontCount()
        {
            if (xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.fonts != null)
                {
                    return xlsxStyles.styleSheet.fonts.GetMainChildCount();
                }
            }
            return -1;
        }

        /// <summary>
        /// NumFmtCountを取得
        /// </summary>
        /// <returns></returns>
        internal int GetNumFmtCount()
        {
            if (xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.numFmts != null)
                {
                    return xlsxStyles.styleSheet.numFmts.GetMainChildCount();
                }
            }
            return -1;
        }
        /// <summary>
        /// DefinedNameCountを取得
        /// </summary>
        /// <returns></returns>
        internal int GetDefinedNameCount()
        {
            if (workbook.definedNames != null)
            {
                return workbook.definedNames.GetMainChildCount();
            }
            return -1;
        }
        /// <summary>
        /// 画像ファイルを削除しないモードを指定
        /// </summary>
        /// <param name="mode"></param>
        internal void SetImageFileNonDeleteMode(bool mode)
        {
            imageFileNonDeleteMode = mode;
        }

        /// <summary>
        /// Palette(IndexedColors)Countを取得
        /// </summary>
        /// <returns></returns>
        internal int GetPaletteCount()
        {
            if (xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.colors != null)
                {
                    if (xlsxStyles.styleSheet.colors.indexedColors != null)
                    {
                        return xlsxStyles.styleSheet.colors.indexedColors.GetMainChildCount();
                    }
                }
            }
            return -1;
        }
        /// <summary>
        /// CT_xfを取得
        /// </summary>
        /// <param name="xfno"></param>
        /// <returns></returns>
        internal CT_xf GetXf(int xfno)
        {
            // The style getters below all return null for a negative or too large index, or when
            // styles are not loaded.
            if (xfno >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.cellXfs != null && xfno < xlsxStyles.styleSheet.cellXfs.GetMainChildCount())
                {
                    return (CT_xf)xlsxStyles.styleSheet.cellXfs.mainNodeList[xfno];
                }
            }
            return null;
        }
        /// <summary>
        /// CT_borderを取得
        /// </summary>
        /// <param name="borderId"></param>
        /// <returns></returns>
        internal CT_border GetBorder(int borderId)
        {
            if (borderId >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.borders != null && borderId < xlsxStyles.styleSheet.borders.GetMainChildCount())
                {
                    return (CT_border)xlsxStyles.styleSheet.borders.mainNodeList[borderId];
                }
            }
            return null;
        }
        /// <summary>
        /// CT_fontを取得
        /// </summary>
        /// <param name="fontId"></param>
        /// <returns></returns>
        internal CT_font GetFont(int fontId)
        {
            if (fontId >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.fonts != null && fontId < xlsxStyles.styleSheet.fonts.GetMainChildCount())
                {
                    return (CT_font)xlsxStyles.styleSheet.fonts.mainNodeList[fontId];
                }
            }
            return null;
        }
        /// <summary>
        /// CT_fillを取得
        /// </summary>
        /// <param name="fillId"></param>
        /// <returns></returns>
        internal CT_fill GetFill(int fillId)
        {
            if (fillId >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.fills != null && fillId < xlsxStyles.styleSheet.fills.GetMainChildCount())
                {
                    return (CT_fill)xlsxStyles.styleSheet.fills.mainNodeList[fillId];
                }
            }
            return null;
        }
        /// <summary>
        /// CT_CellStyleを取得
        /// </summary>
        /// <param name="cellStyleId"></param>
        /// <returns></returns>
        internal CT_cellStyle GetCellStyle(int cellStyleId)
        {
            if (cellStyleId >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.cellStyles != null && cellStyleId < xlsxStyles.styleSheet.cellStyles.GetMainChildCount())
                {
                    return (CT_cellStyle)xlsxStyles.styleSheet.cellStyles.mainNodeList[cellStyleId];
                }
            }
            return null;
        }
        /// <summary>
        /// 共有文字列を取得
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        internal string GetSharedString(int index)
        {
            // Indexes past the parsed list fall back to sortedDictionary, where newly added
            // strings are kept as text-to-index pairs and are found by a linear scan.
            if (xlsxSharedStrings == null || xlsxSharedStrings.sst == null)
            {
                return null;
            }
            if (index < 0)
            {
                return null;
            }

            if (index >= xlsxSharedStrings.sst.GetMainChildCount())
            {
                if (index >= xlsxSharedStrings.sst.sst.tableCount)
                {
                    return null;
                }
                foreach (KeyValuePair<string, int> pair in xlsxSharedStrings.sst.sst.sortedDictionary)
                {
                    if (pair.Value == index)
                    {
                        return pair.Key;
                    }
                }
                return null;
            }

            CT_si ctSi = (CT_si)xlsxSharedStrings.sst.mainNodeList[index];
            // In order: a replacement value from vMode, then a plain t node, else the text of
            // every child named "r" (or unnamed) joined together. Example: runs "ab" and "cd" give
            // "abcd". Other children are skipped.
            if (ctSi.vMode > 0)
            { //置換処理で入った値
                return ctSi.vValue;
            }
            if (ctSi.t != null)
            {
                return ctSi.t.nodeValue;
            }
            int count = ctSi.childNodeList.Count;
            if (count == 0)
            {
                return null;
            }
            StringBuilder answer = new StringBuilder();
            for (int i = 0; i < count; i++)
            {
                XlsxBase xlsxBase = ctSi.childNodeList[i];
                if (xlsxBase != null && xlsxBase.customClass != null)
                {
                    if (xlsxBase.customClass.nodeName == null || string.Compare(xlsxBase.customClass.nodeName, "r") == 0)
                    {
                        CT_r ctR = (CT_r)xlsxBase.customClass;
                        if (ctR.t != null && ctR.t.nodeValue != null)
                        {
                            answer.Append(ctR.t.nodeValue);
                        }
                    }
                }
            }
            return answer.ToString();
        }

        /// <summary>
        /// NumFmtを取得
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        internal CT_numFmt GetNumFmt(int index)
        {
            if (index >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.numFmts != null)
                {
                    if (index < xlsxStyles.styleSheet.numFmts.GetMainChildCount())
                    {
                        return (CT_numFmt)xlsxStyles.styleSheet.numFmts.mainNodeList[index];
                    }
                    return null;
                }
            }
            return null;
        }

        /// <summary>
        /// NumFmtのnumFmtIdをもとにしたNumFmtを取得
        /// </summary>
        /// <param name="numFmtId"></param>
        /// <returns></returns>
        internal CT_numFmt GetNumFmtId(int numFmtId)
        {
            // Ids of 0 or less return null. With fewer than 10 entries a linear scan runs first,
            // and a miss there still falls through to the keyed search.
            if (numFmtId <= 0 || xlsxStyles == null || xlsxStyles.styleSheet.numFmts == null)
            {
                return null;
            }
            int maxCount = xlsxStyles.styleSheet.numFmts.GetMainChildCount();
            if (maxCount < 10)
            {   // 件数10未満だったら数値比較で探す
                for (int i = 0; i < maxCount; i++)
                {
                    CT_numFmt ctNumFmt = (CT_numFmt)xlsxStyles.styleSheet.numFmts.mainNodeList[i];
                    if (ctNumFmt.internalNumFmtId == numFmtId)
                    {
                        return ctNumFmt;
                    }
                }
            }
            NumFmtKey numFmtKey = new NumFmtKey();
            numFmtKey.numFmtId = numFmtId;
            int findNo = xlsxStyles.styleSheet.numFmts.SearchNumFmtNo(numFmtKey);
            if (findNo >= 0)
            {
                return (CT_numFmt)xlsxStyles.styleSheet.numFmts.mainNodeList[findNo];
            }
            return null;
        }
        /// <summary>
        /// DefinedNameを取得
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        internal CT_definedName GetDefinedName(int index)
        {
            // Returns null when there are no defined names or the index is out of range.
            if (index >= 0 && workbook.definedNames != null)
            {
                if (index < workbook.definedNames.GetMainChildCount())
                {
                    return (CT_definedName)workbook.definedNames.mainNodeList[index];
                }
            }
            return null;
        }

        /// <summary>
        /// 文字列で取得した値を参照の数値に変換
        /// </summary>
        /// <param name="refString"></param>
        /// <param name="refValue"></param>
        /// <returns></returns>
        internal bool GetRefValue(string refString, XlsxRefValue refValue)
        {
            // Splits at the last '!': "Data!B2:C3" gives "Data" and "B2:C3". The sheet is matched
            // case-insensitively without removing quotes, and sheetNo is the position in the
            // name-sorted searchTable, not the tab position. An unknown sheet or a missing '!'
            // leaves sheetNo at -1.
            string sheetName = refString;
            int pos = refString.LastIndexOf('!');
            string refRange = refString;
            refValue.isInvalidSheetName = false;
            refValue.sheetNo = -1;
            if (pos >= 0)
            {
                sheetName = refString.Substring(0, pos);
                refRange = refString.Substring(pos + 1);
                XlsxSheetData ref_key = new XlsxSheetData();
                ref_key.name = sheetName;
                int sheetNo = BinarySearch(ref_key, SearchMode.FindOnly, searchTable);
                if (sheetNo >= 0)
                {
                    refValue.isInvalidSheetName = false;
                    refValue.sheetNo = sheetNo;
                }
            }
            return XlsxShared.A1toXYW(refRange, ref refValue.sx, ref refValue.sy, ref refValue.ex, ref refValue.ey, ref refValue.sflg, ref refValue.eflg);
        }

        /// <summary>
        /// Palette(IndexedColors)を取得
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        internal CT_rgbColor GetPalette(int index)
        {
            if (index >= 0 && xlsxStyles != null)
            {
                if (xlsxStyles.styleSheet.colors != null)
                {
                    if (xlsxStyles.styleSheet.colors.indexedColors != null)
                    {
                        if (index < xlsxStyles.styleSheet.colors.indexedColors.GetMainChildCount())
                        {
                            return (CT_rgbColor)xlsxStyles.styleSheet.colors.indexedColors.mainNodeList[index];
                        }
                        return null;
                    }
                }
            }
            return null;
        }
        // テンプレートSortedArray用の比較関数
        internal override int ChildCompare(XlsxSheetData item1, XlsxSheetData item2)
        {
            // Culture-aware, case-insensitive comparison. It defines both the order of searchTable
            // and which names count as duplicates.
            XlsxSheetData xlsxSheetData1 = item1;
            XlsxSheetData xlsxSheetData2 = item2;
            return string.Compare(xlsxSheetData1.name, xlsxSheetData2.name, true);
        }
        /// <summary>
        /// 引数に同じスタイルを検索
        /// </summary>
        /// <param name="xfKey"></param>
        /// <returns></returns>
        internal int SearchXfNo(XFKey xfKey)
        {
            // The style search methods below delegate to the loaded styles and return -1 when the
            // needed collection is absent.
            if (xlsxStyles != null && xlsxStyles.styleSheet.cellXfs != null)
            {
                return xlsxStyles.styleSheet.cellXfs.SearchXfNo(xfKey);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じスタイルを検索
        /// </summary>
        /// <param name="xfKey"></param>
        /// <returns></returns>
        internal int SearchCellStyleXfNo(XFKey xfKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.cellStyleXfs != null)
            {
                return xlsxStyles.styleSheet.cellStyleXfs.SearchXfNo(xfKey);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じスタイルを検索
        /// </summary>
        /// <param name="borderKey"></param>
        /// <returns></returns>
        internal int SearchBorderNo(BorderKey borderKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.borders != null)
            {
                return xlsxStyles.styleSheet.borders.SearchBorderNo(borderKey);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じスタイルを検索
        /// </summary>
        /// <param name="fontKey"></param>
        /// <returns></returns>
        internal int SearchFontNo(FontKey fontKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.fonts != null)
            {
                return xlsxStyles.styleSheet.fonts.SearchFontNo(fontKey);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じスタイルを検索
        /// </summary>
        /// <param name="cellStyleKey"></param>
        /// <returns></returns>
        internal int SearchCellStyleNo(CellStyleKey cellStyleKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.cellStyles != null)
            {
                return xlsxStyles.styleSheet.cellStyles.SearchCellStyleNo(cellStyleKey);
            }
            return -1;
        }
        /// <summary>
        ///  引数に同じ塗潰しを検索
        /// </summary>
        /// <param name="fillKey"></param>
        /// <returns></returns>
        internal int SearchFillNo(FillKey fillKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.fills != null)
            {
                return xlsxStyles.styleSheet.fills.SearchFillNo(fillKey);
            }
            return -1;
        }
        /// <summary>
        ///  引数に同じ書式定義を検索
        /// </summary>
        /// <param name="numFmtKey"></param>
        /// <returns></returns>
        internal int SearchNumFmtNo(NumFmtKey numFmtKey)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet != null)
            {
                if (xlsxStyles.styleSheet.numFmts == null)
                {
                    // Unlike the other style searches, this one creates numFmts when it is
                    // missing.
                    xlsxStyles.styleSheet.numFmts = xlsxStyles.styleSheet.CreateNumFmts();
                }
                return xlsxStyles.styleSheet.numFmts.SearchNumFmtNo(numFmtKey);
            }
            return -1;
        }
        /// <summary>
        ///  引数に同じ定義名を検索
        /// </summary>
        /// <param name="definedNameKey"></param>
        /// <returns></returns>
        internal int SearchDefinedNameNo(DefinedNameKey definedNameKey)
        {
            // Creates a definedNames element on demand, so a search here can add the first name to
            // a workbook that had none.
            if (workbook.definedNames == null)
            {  // definedName領域を作成する
                workbook.definedNames = new CT_definedNames();
                workbook.definedNames.SetParent(workbook, "definedNames");
            }
            if (workbook.definedNames != null)
            {
                return workbook.definedNames.SearchDefinedNameNo(definedNameKey);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じTableStyleを検索
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        internal int SearchTableStyleNo(string s)
        {
            if (xlsxStyles != null && xlsxStyles.styleSheet.tableStyles != null)
            {
                return xlsxStyles.styleSheet.tableStyles.SearchTableStyleNo(s);
            }
            return -1;
        }
        /// <summary>
        /// 引数に同じ共有文字列を検索
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        internal int SearchStringNo(string s)
        {
            // Creates the shared strings part when it is missing.
            if (xlsxSharedStrings == null)
            {
                CreateNewSharedStrings();
            }
            if (xlsxSharedStrings != null && xlsxSharedStrings.sst != null)
            {
                if (xlsxSharedStrings.xmlsEntry.DOMParam.document != null)
                {
                    int tmp_mainNodeListCount = xlsxSharedStrings.sst.mainNodeList.Count;
                    int answer = xlsxSharedStrings.sst.SearchStringNo(s);
                    // An index at or past the old node count means the string was appended. The
                    // DOM root and document are then dropped, so later calls skip this branch.
                    // Example: with 10 strings, a new one returns 10.
                    if (answer >= tmp_mainNodeListCount)
                    {  // 新規追加書き込みである
                        DOMPARAM param = xlsxSharedStrings.xmlsEntry.DOMParam;
                        if (param.root != null)
                        {
                            param.root = null;
                        }
                        if (param.document != null)
                        {
                            param.document = null;
                        }
                    }
                    return answer;
                }
                return xlsxSharedStrings.sst.SearchStringNo(s);
            }
            return -1;
        }
        /// <summary>
        /// 引数のセル座標にある数式情報のテーブル順序を取得する
        /// </summary>
        /// <param name="sx">セルのｘ座標</param>
        /// <param name="sy">セルのｙ座標</param>
        /// <param name="sheetNo">シート番号</param>
        /// <param name="deleteMode">削除するかどうか</param>
        /// <param name="entryCell">新たに格納するCell情報</param>
        /// <returns></returns>
        internal int SearchCalcChain(int sx, int sy, int sheetNo, bool deleteMode, CT_c entryCell)
        {
            // Creates the calc chain when it is missing. Callers pass (0, 0, 0, false, null) just
            // to get a sorted searchTable. If the table was unsorted before the call,
            // InitFormulaMatrixCtrl rebinds every entry's formula cell.
            if (xlsxCalcChain == null)
            {
                CreateNewCalcChain();
            }
            int answer = -1;
            if (xlsxCalcChain != null && xlsxCalcChain.calcChain != null)
            {
                bool b_sorted = xlsxCalcChain.calcChain.sorted;
                answer = xlsxCalcChain.calcChain.SearchCalcChain(sx, sy, sheetNo, deleteMode, entryCell);
                if (!b_sorted)
                {  // 参照数式メモリを全部ソートしてしまったので、再度すべて（必要なものだけ）数式メモリを初期化する
                    InitFormulaMatrixCtrl();
                }
            }
            return answer;
        }
        /// <summary>
        /// 数式結果情報を抹消する
        /// </summary>
        /// <returns></returns>
        internal bool InitFormulaAnswer()
        {
            // Returns false without a calc chain. After making sure the table is sorted, it
            // deletes the stored result of every formula cell that has one and marks that cell
            // modified so the change is written out.
            if (xlsxCalcChain == null)
            {
                return false;
            }
            if (xlsxCalcChain.calcChain != null)
            {
                bool b_sorted = xlsxCalcChain.calcChain.sorted;
                xlsxCalcChain.calcChain.SearchCalcChain(0, 0, 0, false, null);  // searchTableを構築
                if (!b_sorted)
                {  // 参照数式メモリを全部ソートしてしまったので、再度すべて（必要なものだけ）数式メモリを初期化する
                    InitFormulaMatrixCtrl();
                }
            }

            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;

            if (cocChainCount < 1)
            {
                return true;
            }
            for (int i = 0; i < cocChainCount; i++)
            {   // 数式機能あり
                int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 src_c2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
                if (src_c2.formulaCell != null && src_c2.formulaCell.f != null && src_c2.formulaCell.v != null)
                {
                    src_c2.formulaCell.DeleteV();
                    if (!src_c2.formulaCell.modify)
                    {
                        src_c2.formulaCell.SetModify();
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Reloads each chain entry's formula cell from its worksheet at rx, ry. The sheet lookup
        /// is cached per run of equal internali, entries whose sheet is not found keep their old
        /// cell, and a missing cell is stored as null.
        /// </summary>
        private bool InitFormulaMatrixCtrl()
        {
            int cocChainCount = xlsxCalcChain.calcChain.searchTable.Count;
            if (cocChainCount < 1)
            {
                return true;
            }
            int oldSheetIndex = -1;
            XlsxSheetData srhXlsxSheetData = null;
            for (int i = 0; i < cocChainCount; i++)
            {   // 数式機能あり
                int baseNo = ((CT_c2)xlsxCalcChain.calcChain.searchTable[i]).orgTblNo;
                CT_c2 base_c2 = (CT_c2)xlsxCalcChain.calcChain.mainNodeList[baseNo];
                if (base_c2.internali != oldSheetIndex)
                {
                    srhXlsxSheetData = SelectSheetBySheetId(base_c2.internali);
                }
                if (srhXlsxSheetData != null)
                {
                    oldSheetIndex = base_c2.internali;
                    CT_c baseC = srhXlsxSheetData.worksheet.sheetData.SelectCell(base_c2.rx, base_c2.ry);
                    if (baseC != null && baseC.f != null)
                    {
                        baseC.f.LoadCtrlString();
                    }
                    base_c2.formulaCell = baseC;
                }
            }
            return true;
        }
    }
}
