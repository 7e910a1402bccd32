/*
 * Supplies, as compile-time string constants, the XML text of each fixed part a new workbook
 * starts from: content types, package and workbook relationships, document properties, styles,
 * workbook, worksheet, shared strings, calc chain, drawing and theme. Each part is the shared
 * UTF-8 declaration followed by one root element. The styles and theme bodies sit in private
 * constants, so the plain and 2010 variants share them and differ only in the root's namespace
 * declarations and a few attribute values. Nothing is computed at run time, so changing a part
 * means editing its text and keeping the counts and references inside it consistent.
 */
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// The parts of an empty workbook (CreateXmlx, CreateNewSheet and the parts added on
    /// demand), as XML text. The 2010 variants add the 2010 compatibility namespaces.
    /// </summary>
    internal static class XlsxInitial
    {
        /// <summary>
        /// These pieces are joined at compile time, and C# lets const fields refer to one another
        /// in any order, which is why STYLES_BODY and THEME can be declared below the constants
        /// that use them.
        /// </summary>
        private const string NS_MAIN = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
        private const string NS_R = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
        private const string NS_MC = "http://schemas.openxmlformats.org/markup-compatibility/2006";
        private const string NS_X14AC = "http://schemas.microsoft.com/office/spreadsheetml/2009/9/ac";
        /// <summary>
        /// The declaration promises UTF-8, so the text must be stored as UTF-8 bytes, or the
        /// non-ASCII font and style names in STYLES_BODY and THEME would not match it.
        /// </summary>
        private const string HEAD = "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?>\r\n";

        /// <summary>Content type of printer settings parts (Default Extension="bin").</summary>
        internal const string printerSettings = "application/vnd.openxmlformats-officedocument.spreadsheetml.printerSettings";

        /// <summary>
        /// Lists only the five fixed parts. Any sheet, shared-string, calc chain or drawing part
        /// added later needs its own Override, since the xml Default would otherwise type it as
        /// plain application/xml.
        /// </summary>
        internal const string Content_Types = HEAD +
            "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\">" +
            "<Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/>" +
            "<Default Extension=\"xml\" ContentType=\"application/xml\"/>" +
            "<Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/>" +
            "<Override PartName=\"/xl/theme/theme1.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.theme+xml\"/>" +
            "<Override PartName=\"/xl/styles.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.styles+xml\"/>" +
            "<Override PartName=\"/docProps/core.xml\" ContentType=\"application/vnd.openxmlformats-package.core-properties+xml\"/>" +
            "<Override PartName=\"/docProps/app.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.extended-properties+xml\"/>" +
            "</Types>";

        /// <summary>
        /// Points the package root at the workbook, core and app parts; the three Ids must stay
        /// unique within this part.
        /// </summary>
        internal const string RootRelationships = HEAD +
            "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\">" +
            "<Relationship Id=\"rId3\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/extended-properties\" Target=\"docProps/app.xml\"/>" +
            "<Relationship Id=\"rId2\" Type=\"http://schemas.openxmlformats.org/package/2006/relationships/metadata/core-properties\" Target=\"docProps/core.xml\"/>" +
            "<Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"xl/workbook.xml\"/>" +
            "</Relationships>";

        /// <summary>An empty relationships part (workbook and sheet relationships start so).</summary>
        internal const string Relationships = HEAD +
            "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"></Relationships>";

        /// <summary>
        /// Extended properties for the plain variant; apart from AppVersion it is the same text as
        /// app2010.
        /// </summary>
        internal const string app = HEAD +
            "<Properties xmlns=\"http://schemas.openxmlformats.org/officeDocument/2006/extended-properties\" " +
            "xmlns:vt=\"http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes\">" +
            "<Application>Microsoft Excel</Application><DocSecurity>0</DocSecurity><ScaleCrop>false</ScaleCrop>" +
            "<LinksUpToDate>false</LinksUpToDate><SharedDoc>false</SharedDoc><HyperlinksChanged>false</HyperlinksChanged>" +
            "<AppVersion>12.0000</AppVersion></Properties>";

        /// <summary>
        /// Differs from app only in the AppVersion text.
        /// </summary>
        internal const string app2010 = HEAD +
            "<Properties xmlns=\"http://schemas.openxmlformats.org/officeDocument/2006/extended-properties\" " +
            "xmlns:vt=\"http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes\">" +
            "<Application>Microsoft Excel</Application><DocSecurity>0</DocSecurity><ScaleCrop>false</ScaleCrop>" +
            "<LinksUpToDate>false</LinksUpToDate><SharedDoc>false</SharedDoc><HyperlinksChanged>false</HyperlinksChanged>" +
            "<AppVersion>14.0300</AppVersion></Properties>";

        /// <summary>
        /// Starts with an empty creator and last-modified-by.
        /// </summary>
        internal const string core = HEAD +
            "<cp:coreProperties xmlns:cp=\"http://schemas.openxmlformats.org/package/2006/metadata/core-properties\" " +
            "xmlns:dc=\"http://purl.org/dc/elements/1.1/\" xmlns:dcterms=\"http://purl.org/dc/terms/\" " +
            "xmlns:dcmitype=\"http://purl.org/dc/dcmitype/\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">" +
            "<dc:creator></dc:creator><cp:lastModifiedBy></cp:lastModifiedBy>" +
            "</cp:coreProperties>";

        /// <summary>
        /// The whole body comes from STYLES_BODY, so only the root element's namespaces separate
        /// this from styles2010.
        /// </summary>
        internal const string styles = HEAD +
            "<styleSheet xmlns=\"" + NS_MAIN + "\">" + STYLES_BODY + "</styleSheet>";

        /// <summary>
        /// mc:Ignorable lets a reader that does not know the x14ac namespace skip attributes in it
        /// instead of rejecting the part.
        /// </summary>
        internal const string styles2010 = HEAD +
            "<styleSheet xmlns=\"" + NS_MAIN + "\" xmlns:mc=\"" + NS_MC + "\" mc:Ignorable=\"x14ac\" xmlns:x14ac=\"" + NS_X14AC + "\">" +
            STYLES_BODY + "</styleSheet>";

        /// <summary>
        /// Each count attribute must equal its children: 1 font, 2 fills, 1 border, 1 style xf, 1
        /// cell xf, 1 cell style. Cell xf 0 points through xfId 0 to style xf 0, which the one
        /// cellStyle names with builtinId 0, so style number 0 is the default cell format. Adding
        /// an entry without raising its count leaves the part inconsistent.
        /// </summary>
        private const string STYLES_BODY =
            "<fonts count=\"1\"><font><sz val=\"11\"/><color theme=\"1\"/><name val=\"ＭＳ Ｐゴシック\"/><family val=\"3\"/><charset val=\"128\"/><scheme val=\"minor\"/></font></fonts>" +
            "<fills count=\"2\"><fill><patternFill patternType=\"none\"/></fill><fill><patternFill patternType=\"gray125\"/></fill></fills>" +
            "<borders count=\"1\"><border><left/><right/><top/><bottom/><diagonal/></border></borders>" +
            "<cellStyleXfs count=\"1\"><xf numFmtId=\"0\" fontId=\"0\" fillId=\"0\" borderId=\"0\"><alignment vertical=\"center\"/></xf></cellStyleXfs>" +
            "<cellXfs count=\"1\"><xf numFmtId=\"0\" fontId=\"0\" fillId=\"0\" borderId=\"0\" xfId=\"0\"><alignment vertical=\"center\"/></xf></cellXfs>" +
            "<cellStyles count=\"1\"><cellStyle name=\"標準\" xfId=\"0\" builtinId=\"0\"/></cellStyles>" +
            "<dxfs count=\"0\"/><tableStyles count=\"0\" defaultTableStyle=\"TableStyleMedium9\" defaultPivotStyle=\"PivotStyleLight16\"/>";

        /// <summary>
        /// The sheets element is left empty and must get a sheet entry whose r:id names a workbook
        /// relationship, which is why the r namespace is declared here.
        /// </summary>
        internal const string workbook = HEAD +
            "<workbook xmlns=\"" + NS_MAIN + "\" xmlns:r=\"" + NS_R + "\">" +
            "<fileVersion appName=\"xl\" lastEdited=\"4\" lowestEdited=\"4\" rupBuild=\"4505\"/>" +
            "<workbookPr defaultThemeVersion=\"124226\"/>" +
            "<bookViews><workbookView xWindow=\"120\" yWindow=\"90\" windowWidth=\"23895\" windowHeight=\"14535\"/></bookViews>" +
            "<sheets></sheets><calcPr calcId=\"125725\"/></workbook>";

        /// <summary>
        /// Same elements as workbook; only the fileVersion and calcId attribute values differ.
        /// </summary>
        internal const string workbook2010 = HEAD +
            "<workbook xmlns=\"" + NS_MAIN + "\" xmlns:r=\"" + NS_R + "\">" +
            "<fileVersion appName=\"xl\" lastEdited=\"5\" lowestEdited=\"5\" rupBuild=\"9303\"/>" +
            "<workbookPr defaultThemeVersion=\"124226\"/>" +
            "<bookViews><workbookView xWindow=\"120\" yWindow=\"90\" windowWidth=\"23895\" windowHeight=\"14535\"/></bookViews>" +
            "<sheets></sheets><calcPr calcId=\"145621\"/></workbook>";

        /// <summary>
        /// An empty sheet whose dimension is A1. SpreadsheetML fixes the order of worksheet
        /// children (dimension, sheetViews, sheetFormatPr, sheetData, pageMargins), so anything
        /// inserted must keep that sequence.
        /// </summary>
        internal const string worksheet = HEAD +
            "<worksheet xmlns=\"" + NS_MAIN + "\" xmlns:r=\"" + NS_R + "\">" +
            "<dimension ref=\"A1\"/><sheetViews><sheetView workbookViewId=\"0\"/></sheetViews>" +
            "<sheetFormatPr defaultRowHeight=\"13.5\"/><sheetData></sheetData>" +
            "<pageMargins left=\"0.7\" right=\"0.7\" top=\"0.75\" bottom=\"0.75\" header=\"0.3\" footer=\"0.3\"/>" +
            "</worksheet>";

        /// <summary>
        /// Adds x14ac:dyDescent on sheetFormatPr, which is why the mc and x14ac namespaces and the
        /// Ignorable marker are declared on the root.
        /// </summary>
        internal const string worksheet2010 = HEAD +
            "<worksheet xmlns=\"" + NS_MAIN + "\" xmlns:r=\"" + NS_R + "\" xmlns:mc=\"" + NS_MC + "\" mc:Ignorable=\"x14ac\" xmlns:x14ac=\"" + NS_X14AC + "\">" +
            "<dimension ref=\"A1\"/><sheetViews><sheetView workbookViewId=\"0\"/></sheetViews>" +
            "<sheetFormatPr defaultRowHeight=\"13.5\" x14ac:dyDescent=\"0.15\"/><sheetData></sheetData>" +
            "<pageMargins left=\"0.7\" right=\"0.7\" top=\"0.75\" bottom=\"0.75\" header=\"0.3\" footer=\"0.3\"/>" +
            "</worksheet>";

        /// <summary>
        /// count is the total of string references and uniqueCount the number of si entries; both
        /// start at 0 and must grow as strings are added.
        /// </summary>
        internal const string sharedString = HEAD +
            "<sst xmlns=\"" + NS_MAIN + "\" count=\"0\" uniqueCount=\"0\"></sst>";

        internal const string calcChain = HEAD +
            "<calcChain xmlns=\"" + NS_MAIN + "\"></calcChain>";

        /// <summary>
        /// An empty drawing root; anchors are added as xdr children, with the a prefix already
        /// declared for their shape contents.
        /// </summary>
        internal const string drawing = HEAD +
            "<xdr:wsDr xmlns:xdr=\"http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing\" " +
            "xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\"></xdr:wsDr>";

        /// <summary>
        /// Both names give identical text, so picking either variant yields the same theme.
        /// </summary>
        internal const string theme = HEAD + THEME;
        internal const string theme2010 = HEAD + THEME;

        /// <summary>
        /// The colour scheme holds its twelve entries in the fixed order from dk1 to folHlink. The
        /// fill, line, effect and background lists each need at least three entries. Line widths
        /// are in EMU at 12700 per point, so 9525, 25400 and 38100 are 0.75, 2 and 3 points.
        /// </summary>
        private const string THEME =
            "<a:theme xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\" name=\"Office Theme\"><a:themeElements>" +
            "<a:clrScheme name=\"Office\">" +
            "<a:dk1><a:sysClr val=\"windowText\" lastClr=\"000000\"/></a:dk1><a:lt1><a:sysClr val=\"window\" lastClr=\"FFFFFF\"/></a:lt1>" +
            "<a:dk2><a:srgbClr val=\"1F497D\"/></a:dk2><a:lt2><a:srgbClr val=\"EEECE1\"/></a:lt2>" +
            "<a:accent1><a:srgbClr val=\"4F81BD\"/></a:accent1><a:accent2><a:srgbClr val=\"C0504D\"/></a:accent2>" +
            "<a:accent3><a:srgbClr val=\"9BBB59\"/></a:accent3><a:accent4><a:srgbClr val=\"8064A2\"/></a:accent4>" +
            "<a:accent5><a:srgbClr val=\"4BACC6\"/></a:accent5><a:accent6><a:srgbClr val=\"F79646\"/></a:accent6>" +
            "<a:hlink><a:srgbClr val=\"0000FF\"/></a:hlink><a:folHlink><a:srgbClr val=\"800080\"/></a:folHlink></a:clrScheme>" +
            "<a:fontScheme name=\"Office\">" +
            "<a:majorFont><a:latin typeface=\"Cambria\"/><a:ea typeface=\"\"/><a:cs typeface=\"\"/><a:font script=\"Jpan\" typeface=\"ＭＳ Ｐゴシック\"/></a:majorFont>" +
            "<a:minorFont><a:latin typeface=\"Calibri\"/><a:ea typeface=\"\"/><a:cs typeface=\"\"/><a:font script=\"Jpan\" typeface=\"ＭＳ Ｐゴシック\"/></a:minorFont>" +
            "</a:fontScheme>" +
            "<a:fmtScheme name=\"Office\">" +
            "<a:fillStyleLst><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill></a:fillStyleLst>" +
            "<a:lnStyleLst><a:ln w=\"9525\"><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill></a:ln><a:ln w=\"25400\"><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill></a:ln><a:ln w=\"38100\"><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill></a:ln></a:lnStyleLst>" +
            "<a:effectStyleLst><a:effectStyle><a:effectLst/></a:effectStyle><a:effectStyle><a:effectLst/></a:effectStyle><a:effectStyle><a:effectLst/></a:effectStyle></a:effectStyleLst>" +
            "<a:bgFillStyleLst><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill><a:solidFill><a:schemeClr val=\"phClr\"/></a:solidFill></a:bgFillStyleLst>" +
            "</a:fmtScheme></a:themeElements><a:objectDefaults/><a:extraClrSchemeLst/></a:theme>";
    }
}
