/*
 * Keeps the drawing part of one sheet: its element tree, its relationships part and a flattened
 * XlsxDrawValue for each two-cell anchor. LoadRelationships finds the relationships part that
 * belongs to xmlsEntry and links each internal relationship to its package entry. CopyRelationFile
 * gives a copied drawing fresh relationships, duplicating chart parts and pointing them at the new
 * sheet. LoadDrawTableAll walks the anchors and reads position, geometry, fill, line, style, text
 * and picture bytes. Both relationship methods need xlsxBookData and xmlsEntry set first, and
 * LoadRelationships must run before LoadDrawTableAll or pictures come back without bytes.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// The drawing part of a sheet (xl/drawings/drawingN.xml): its element tree (wsDr), its
    /// relationships (pictures, charts) and one XlsxDrawValue per anchored object, read from the
    /// tree so that the shape calls can report them.
    /// </summary>
    internal class XlsxDrawing : XlsxDisposable
    {
        /// <summary>
        /// The book that owns every package entry; all searching, creating and copying of parts
        /// goes through it, so it must be set before any relationship method runs.
        /// </summary>
        internal XlsxBookData xlsxBookData = null;
        /// <summary>
        /// The drawing's own package entry; its fullName is the only input used to derive the name
        /// of the relationships part.
        /// </summary>
        internal XmlsEntry xmlsEntry = null;
        /// <summary>
        /// The relationships part, or null when the drawing has none; SetElementData writes the
        /// relationships only when this is set.
        /// </summary>
        internal XmlsEntry relsXmlsEntry = null;
        /// <summary>
        /// Root element tree of the drawing; null after the parameterless constructor or after
        /// Dispose.
        /// </summary>
        internal CT_wsDr wsDr = null;
        /// <summary>
        /// Parsed relationships; ReadPicture resolves r:embed ids through it and returns without
        /// bytes when it is null.
        /// </summary>
        internal CT_Relationships drawingRelationships = null;
        /// <summary>
        /// Largest object id (cNvPr id) in the drawing.
        /// </summary>
        internal int maxId = 0;
        /// <summary>
        /// One entry per CT_twoCellAnchor, in document order; anchors of other kinds are skipped,
        /// so an index here counts only two-cell anchors, not all children of wsDr.
        /// </summary>
        internal List<XlsxDrawValue> drawValueList = new List<XlsxDrawValue>();

        /// <summary>
        /// Leaves wsDr null, so SetElementData and LoadDrawTableAll return false until a tree is
        /// assigned.
        /// </summary>
        public XlsxDrawing()
        {
        }

        /// <summary>
        /// Reads the drawing from its root element.
        /// </summary>
        public XlsxDrawing(XlsxNode node)
        {
            wsDr = new CT_wsDr(node, null);
        }

        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // The tree is disposed, and the list is cleared so no XlsxDrawValue still
                    // reaches a txBody element of the disposed tree through txBody_DontTouch.
                    if (wsDr != null) { wsDr.Dispose(); wsDr = null; }
                    drawingRelationships = null;
                    drawValueList.Clear();
                }
                disposed = true;
            }
        }

        /// <summary>
        /// Writes the drawing and its relationships.
        /// </summary>
        internal bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Relationships go into their own part's DOMParam and are written only when both the
            // part and its element exist.
            if (relsXmlsEntry != null && drawingRelationships != null)
            {
                drawingRelationships.SetElementData(relsXmlsEntry.DOMParam, null);
            }
            // The result reflects only the drawing tree; with no tree nothing of the drawing is
            // written and false is returned.
            return wsDr != null ? wsDr.SetElementData(domParam, baseElement) : false;
        }

        /// <summary>
        /// Loads the relationships part of the drawing, if there is one, and links each
        /// relationship to its part.
        /// </summary>
        internal bool LoadRelationships()
        {
            // Both fields are cleared first, so a drawing without a relationships part ends up
            // with none rather than keeping an earlier one.
            relsXmlsEntry = null;
            drawingRelationships = null;
            InternalFileName ifn = new InternalFileName(xmlsEntry.fullName);
            string relsName = ifn.GetRelationsipsFileName();
            XmlsEntry tempXmlsEntry = xlsxBookData.SearchEntry(null, relsName);
            if (tempXmlsEntry == null)
            {
                return false;
            }
            relsXmlsEntry = tempXmlsEntry;
            XlsxNode node = new XlsxNode();
            node.Attach(tempXmlsEntry.DOMParam.root, false);
            drawingRelationships = new CT_Relationships(node, null);
            int count = drawingRelationships.GetMainChildCount();
            for (int i = 0; i < count; i++)
            {
                CT_Relationship relationship = (CT_Relationship)drawingRelationships.mainNodeList[i];
                if (XlsxBaseAttr.IsValid(relationship.TargetMode) && string.Compare(relationship.TargetMode.value, "External") == 0)
                {
                    continue;
                }
                // Target is relative to the drawing, so it is turned into a root path before the
                // lookup; when no entry matches, xmlsEntry is left null, and ReadPicture and
                // CopyRelationFile both check for that.
                relationship.xmlsEntry = xlsxBookData.SearchEntry(null, XlsxShared.RootPathConvert(relationship.Target.value, false));
            }
            return true;
        }

        /// <summary>
        /// Makes an empty relationships part for the drawing.
        /// </summary>
        internal CT_Relationships CreateRelationFile()
        {
            InternalFileName ifn = new InternalFileName(xmlsEntry.fullName);
            string relsName = ifn.GetRelationsipsFileName();
            // AppendEntry creates the part with the initial Relationships content and replaces any
            // relsXmlsEntry held before.
            relsXmlsEntry = xlsxBookData.AppendEntry(relsName, (string)null, XlsxInitial.Relationships);
            XlsxNode node = new XlsxNode();
            node.Attach(relsXmlsEntry.DOMParam.root, false);
            CT_Relationships rel = new CT_Relationships(node, null);
            rel.SetModify();
            return rel;
        }

        /// <summary>
        /// Gives this (copied) drawing the relationships of source. Pictures and external links
        /// are shared; each chart is copied into a new part whose references into the source sheet
        /// are pointed at the new sheet.
        /// </summary>
        internal bool CopyRelationFile(XlsxDrawing source, int sourceSheetIndex, int newSheetIndex)
        {
            // Without source relationships no part is created and this drawing's relationships
            // stay as they were.
            if (source == null || source.drawingRelationships == null)
            {
                return false;
            }
            // Replaces drawingRelationships and relsXmlsEntry with a new empty part for this
            // drawing's own entry.
            drawingRelationships = CreateRelationFile();
            int count = source.drawingRelationships.GetMainChildCount();
            for (int i = 0; i < count; i++)
            {
                CT_Relationship relationship = (CT_Relationship)source.drawingRelationships.mainNodeList[i];
                uint flags = 0;
                // Only the relation type is used here; the flags filled in are ignored.
                XlsxRelationType relationType = xlsxBookData.GetRelationType(relationship.Type.value, ref flags);
                // Only a chart whose part was resolved is duplicated; pictures, external links and
                // unresolved charts are imported with their target unchanged and share the source
                // entry.
                if (relationType == XlsxRelationType.Chart && relationship.xmlsEntry != null)
                {
                    // When GetNextSerial returns 3, the target becomes "../charts/chart3.xml",
                    // relative to the drawing, and RootPathConvert turns it into the root path for
                    // the copied entry.
                    int serial = xlsxBookData.baseXlsxZip.GetNextSerial("xl/charts/chart");
                    string target = string.Format("../charts/chart{0}.xml", serial);
                    CT_Relationship newRelationship = drawingRelationships.Import(relationship, target);
                    XmlsEntry entry = xlsxBookData.CopyEntry(XlsxShared.RootPathConvert(target, false), relationship.xmlsEntry);
                    newRelationship.xmlsEntry = entry;
                    // The new chart part needs its own content type override; the leading slash
                    // makes the part name absolute.
                    xlsxBookData.contentTypes.CreateOverrideOfficedocument("/" + entry.fullName, ".drawingml.chart+xml");
                    // The sheet references are rewritten only when the copied chart has a parsed
                    // root, from sourceSheetIndex to newSheetIndex.
                    if (entry.DOMParam.root != null)
                    {
                        DirectChangeChart changeChart = new DirectChangeChart();
                        changeChart.ChangeSheet(entry.DOMParam, xlsxBookData, sourceSheetIndex, newSheetIndex);
                    }
                }
                else
                {
                    CT_Relationship newRelationship = drawingRelationships.Import(relationship, null);
                    newRelationship.xmlsEntry = relationship.xmlsEntry;
                }
            }
            return true;
        }

        /// <summary>
        /// Rebuilds drawValueList from every anchor of the drawing.
        /// </summary>
        internal bool LoadDrawTableAll()
        {
            // Cleared before the null check, so a drawing without a tree returns false with an
            // empty list.
            drawValueList.Clear();
            if (wsDr == null)
            {
                return false;
            }
            int count = wsDr.GetMainChildCount();
            for (int i = 0; i < count; i++)
            {
                XlsxBase anchor = wsDr.mainNodeList[i];
                // One-cell and absolute anchors produce no entry.
                if (anchor is CT_twoCellAnchor)
                {
                    LoadDrawTableSingle((CT_twoCellAnchor)anchor);
                }
            }
            return true;
        }

        /// <summary>
        /// Reads one anchor into a new XlsxDrawValue at the end of drawValueList.
        /// </summary>
        internal bool LoadDrawTableSingle(CT_twoCellAnchor anchor)
        {
            if (anchor == null)
            {
                return false;
            }
            XlsxDrawValue drawValue = new XlsxDrawValue();
            // When xdr:from or xdr:to is missing, the -1 defaults of XlsxDrawPos are kept.
            ReadPos(anchor.from, drawValue.from);
            ReadPos(anchor.to, drawValue.to);

            // The first child of type XlsxBaseDrw is taken as the object; any later such child is
            // ignored.
            XlsxBaseDrw child = null;
            int count = anchor.GetMainChildCount();
            for (int i = 0; i < count; i++)
            {
                child = anchor.mainNodeList[i] as XlsxBaseDrw;
                if (child != null) break;
            }
            // With no drawable child the value is still added, with DrawType None and only its
            // positions.
            if (child != null)
            {
                // When neither sp nor pic is set, only DrawType and the anchor positions are
                // filled.
                DrawParam drawParam = new DrawParam(child);
                drawValue.DrawType = child.optionParam;
                if (drawParam.sp != null)
                {
                    CT_sp sp = drawParam.sp;
                    if (sp.nvSpPr != null) ReadCNvPr(sp.nvSpPr.cNvPr, drawValue);
                    ReadSpPr(sp.spPr, drawValue);
                    ReadStyle(sp.style, drawValue);
                    if (sp.txBody != null)
                    {
                        drawValue.isTextBox = true;
                        // The element is kept beside its flattened copy so that text can later be
                        // written into it.
                        drawValue.txBody_DontTouch = sp.txBody;
                        ReadTxBody(sp.txBody, drawValue.txBody);
                    }
                }
                else if (drawParam.pic != null)
                {
                    CT_pic pic = drawParam.pic;
                    if (pic.nvPicPr != null) ReadCNvPr(pic.nvPicPr.cNvPr, drawValue);
                    ReadSpPr(pic.spPr, drawValue);
                    ReadPicture(pic.blipFill, drawValue);
                }
            }
            drawValueList.Add(drawValue);
            return true;
        }

        /// <summary>
        /// A null or unparsable string gives 0, so "12a" reads as 0, the same as a real zero; a
        /// sign and surrounding white space are accepted, so " -5 " gives -5.
        /// </summary>
        private static int ToInt(string s)
        {
            int v = 0;
            if (s != null)
            {
                int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out v);
            }
            return v;
        }

        private static int AttrInt(XlsxBaseAttr attr)
        {
            return XlsxBaseAttr.IsValid(attr) ? ToInt(attr.value) : 0;
        }

        private static bool AttrBool(XlsxBaseAttr attr)
        {
            // "1" and "true" in any case count as true; "0", "false", other text and a missing
            // attribute all give false.
            return XlsxBaseAttr.IsValid(attr) && (attr.value == "1" || string.Compare(attr.value, "true", true) == 0);
        }

        private static string AttrString(XlsxBaseAttr attr)
        {
            return XlsxBaseAttr.IsValid(attr) ? attr.value : null;
        }

        private static void ReadPos(CT_from from, XlsxDrawPos pos)
        {
            if (from == null)
            {
                return;
            }
            // Inside an existing anchor a missing piece reads as 0, not -1; only a missing from/to
            // element keeps the -1 defaults.
            pos.col = from.col != null ? ToInt(from.col.nodeValue) : 0;
            pos.colOff = from.colOff != null ? ToInt(from.colOff.nodeValue) : 0;
            pos.row = from.row != null ? ToInt(from.row.nodeValue) : 0;
            pos.rowOff = from.rowOff != null ? ToInt(from.rowOff.nodeValue) : 0;
        }

        private static void ReadCNvPr(CT_cNvPr cNvPr, XlsxDrawValue drawValue)
        {
            if (cNvPr == null)
            {
                return;
            }
            drawValue.id = AttrInt(cNvPr.id);
        }

        private static void ReadColor(CT_schemeClr clr, bool isScheme, XlsxDrawSolidFill fill)
        {
            if (clr == null)
            {
                return;
            }
            if (isScheme)
            {
                // Math.Max keeps the theme index at 0 or above, so a negative result from GetIndex
                // reads as index 0; a missing val also gives 0.
                fill.schemeClr_val = XlsxBaseAttr.IsValid(clr.val) ? Math.Max(0, ST_SchemeColorVal.GetIndex(clr.val.value)) : 0;
                if (clr.lumMod != null) fill.schemeClr_lumMod_val = AttrInt(clr.lumMod.val);
                if (clr.lumOff != null) fill.schemeClr_lumOff_val = AttrInt(clr.lumOff.val);
                if (clr.shade != null) fill.schemeClr_shade_val = AttrInt(clr.shade.val);
                if (clr.alpha != null) fill.schemeClr_alpha_val = AttrInt(clr.alpha.val);
            }
            else
            {
                fill.srgbClr_val = AttrString(clr.val);
                if (clr.alpha != null) fill.srgbClr_alpha_val = AttrInt(clr.alpha.val);
            }
        }

        private static void ReadSolidFill(CT_solidFill solidFill, XlsxDrawSolidFill fill)
        {
            if (solidFill == null)
            {
                return;
            }
            // Literal and theme colours fill separate fields of the same fill, so when both
            // elements are present both sets are filled.
            ReadColor(solidFill.srgbClr, false, fill);
            ReadColor(solidFill.schemeClr, true, fill);
        }

        private static void ReadSpPr(CT_spPr spPr, XlsxDrawValue drawValue)
        {
            if (spPr == null)
            {
                return;
            }
            if (spPr.xfrm != null)
            {
                CT_xfrm xfrm = spPr.xfrm;
                // rot is written only when present, so -1 survives for an unrotated object; the
                // flip flags are always overwritten and become false when absent.
                if (XlsxBaseAttr.IsValid(xfrm.rot)) drawValue.xfrm_rot = AttrInt(xfrm.rot);
                drawValue.isFlipH = AttrBool(xfrm.flipH);
                drawValue.isFlipV = AttrBool(xfrm.flipV);
                if (xfrm.off != null)
                {
                    drawValue.off_x = AttrInt(xfrm.off.x);
                    drawValue.off_y = AttrInt(xfrm.off.y);
                }
                if (xfrm.ext != null)
                {
                    drawValue.ext_cx = AttrInt(xfrm.ext.cx);
                    drawValue.ext_cy = AttrInt(xfrm.ext.cy);
                }
            }
            if (spPr.prstGeom != null)
            {
                if (XlsxBaseAttr.IsValid(spPr.prstGeom.prst))
                {
                    // A missing prst leaves ShapeType at 0, and Math.Max stops a negative index
                    // from GetIndex from being stored.
                    drawValue.ShapeType = Math.Max(0, ST_ShapeType.GetIndex(spPr.prstGeom.prst.value));
                }
                if (spPr.prstGeom.avLst != null)
                {
                    int count = spPr.prstGeom.avLst.GetMainChildCount();
                    for (int i = 0; i < count; i++)
                    {
                        CT_gd gd = spPr.prstGeom.avLst.mainNodeList[i] as CT_gd;
                        if (gd == null) continue;
                        XlsxDrawGd drawGd = new XlsxDrawGd();
                        drawGd.fmla = AttrString(gd.fmla);
                        // A guide without fmla still takes its place as an empty string, so the
                        // guide count and order match the avLst.
                        if (drawGd.fmla == null) drawGd.fmla = "";
                        drawValue.avLst.gd.Add(drawGd);
                    }
                }
            }
            // Only the presence of a:noFill is tested; its content is not read.
            drawValue.isNoFill = spPr.noFill != null;
            ReadSolidFill(spPr.solidFill, drawValue.solidFill);
            if (spPr.ln != null)
            {
                CT_ln ln = spPr.ln;
                drawValue.ln.w = AttrInt(ln.w);
                // cmpd stays -1 when the attribute is absent.
                if (XlsxBaseAttr.IsValid(ln.cmpd)) drawValue.ln.cmpd = ST_CompoundLine.GetIndex(ln.cmpd.value);
                drawValue.ln.isNoFill = ln.noFill != null;
                ReadSolidFill(ln.solidFill, drawValue.ln.solidFill);
                if (ln.prstDash != null) drawValue.ln.prstDash = AttrString(ln.prstDash.val);
                if (ln.headEnd != null)
                {
                    drawValue.ln.headEnd_type = AttrString(ln.headEnd.type);
                    drawValue.ln.headEnd_w = AttrString(ln.headEnd.w);
                    drawValue.ln.headEnd_len = AttrString(ln.headEnd.len);
                }
                if (ln.tailEnd != null)
                {
                    drawValue.ln.tailEnd_type = AttrString(ln.tailEnd.type);
                    drawValue.ln.tailEnd_w = AttrString(ln.tailEnd.w);
                    drawValue.ln.tailEnd_len = AttrString(ln.tailEnd.len);
                }
            }
        }

        private static void ReadStyleRef(CT_lnRef styleRef, XlsxDrawStyleRef value)
        {
            if (styleRef == null)
            {
                return;
            }
            // Only a theme colour is read from the reference; without a valid val the index stays
            // 0.
            if (styleRef.schemeClr != null && XlsxBaseAttr.IsValid(styleRef.schemeClr.val))
            {
                value.schemeClr_val = Math.Max(0, ST_SchemeColorVal.GetIndex(styleRef.schemeClr.val.value));
            }
        }

        private static void ReadStyle(CT_style style, XlsxDrawValue drawValue)
        {
            if (style == null)
            {
                return;
            }
            ReadStyleRef(style.lnRef, drawValue.style.lnRef);
            ReadStyleRef(style.fillRef, drawValue.style.fillRef);
        }

        /// <summary>
        /// body must not be null; LoadDrawTableSingle calls this only when sp.txBody exists.
        /// </summary>
        private static void ReadTxBody(CT_txBody body, XlsxDrawTxBody txBody)
        {
            if (body.bodyPr != null)
            {
                CT_bodyPr bodyPr = body.bodyPr;
                // Missing vert or anchor and negative indexes from GetIndex all give 0.
                txBody.vert = XlsxBaseAttr.IsValid(bodyPr.vert) ? Math.Max(0, ST_TextVerticalType.GetIndex(bodyPr.vert.value)) : 0;
                txBody.anchor = XlsxBaseAttr.IsValid(bodyPr.anchor) ? Math.Max(0, ST_TextAnchoringType.GetIndex(bodyPr.anchor.value)) : 0;
                txBody.anchorCtr = AttrBool(bodyPr.anchorCtr) ? 1 : 0;
                // Missing insets read as 0.
                txBody.lIns = AttrInt(bodyPr.lIns);
                txBody.tIns = AttrInt(bodyPr.tIns);
                txBody.rIns = AttrInt(bodyPr.rIns);
                txBody.bIns = AttrInt(bodyPr.bIns);
            }
            int count = body.GetMainChildCount();
            for (int i = 0; i < count; i++)
            {
                CT_p p = body.mainNodeList[i] as CT_p;
                // Only CT_p children become paragraphs and only CT_r children become runs; every
                // other child is skipped.
                if (p == null) continue;
                XlsxDrawTxBody_p drawP = new XlsxDrawTxBody_p();
                if (p.pPr != null) drawP.pPr_algn = AttrString(p.pPr.algn);
                int rCount = p.GetMainChildCount();
                for (int j = 0; j < rCount; j++)
                {
                    CT_r r = p.mainNodeList[j] as CT_r;
                    if (r == null) continue;
                    XlsxDrawTxBody_r drawR = new XlsxDrawTxBody_r();
                    // t stays null for a run without a text element.
                    drawR.t = r.t != null ? r.t.nodeValue : null;
                    if (r.rPr != null)
                    {
                        CT_rPr rPr = r.rPr;
                        drawR.sz = AttrInt(rPr.sz);
                        drawR.b = AttrBool(rPr.b) ? 1 : 0;
                        drawR.i = AttrBool(rPr.i) ? 1 : 0;
                        drawR.u = AttrString(rPr.u);
                        ReadSolidFill(rPr.solidFill, drawR.rPr_solidFill);
                        ReadFont(rPr.latin, drawR.latin);
                        ReadFont(rPr.ea, drawR.ea);
                        // A run that names only an East Asian font reports it as its latin font,
                        // so ea "Meiryo" with no latin gives latin.typeface "Meiryo"; a latin font
                        // that is present is kept.
                        if (string.IsNullOrEmpty(drawR.latin.typeface) && !string.IsNullOrEmpty(drawR.ea.typeface))
                        {
                            drawR.latin.typeface = drawR.ea.typeface;
                        }
                    }
                    drawP.rs.Add(drawR);
                }
                txBody.ps.Add(drawP);
            }
        }

        private static void ReadFont(CT_latin latin, XlsxDrawFont font)
        {
            if (latin == null)
            {
                return;
            }
            font.typeface = AttrString(latin.typeface);
            font.pitchFamily = AttrInt(latin.pitchFamily);
            font.charset = AttrInt(latin.charset);
        }

        private void ReadPicture(CT_blipFill blipFill, XlsxDrawValue drawValue)
        {
            // Bytes can only be found through loaded relationships, so without LoadRelationships a
            // picture keeps pEntry null and dwSize 0.
            if (blipFill == null || blipFill.blip == null || !XlsxBaseAttr.IsValid(blipFill.blip.r_embed) || drawingRelationships == null)
            {
                return;
            }
            int index = -1;
            // The relationship is found by its r:embed id; the index written back is not used.
            CT_Relationship relationship = drawingRelationships.SelectId(blipFill.blip.r_embed.value, ref index);
            if (relationship == null || relationship.xmlsEntry == null || relationship.xmlsEntry.fileData == null)
            {
                return;
            }
            // pEntry refers to the entry's own array rather than a copy, so changing those bytes
            // changes the package data.
            drawValue.pEntry = relationship.xmlsEntry.fileData;
            drawValue.dwSize = (int)relationship.xmlsEntry.fileDataSize;
        }
    }
}
