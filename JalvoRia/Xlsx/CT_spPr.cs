/*
 * Holds the visual properties of a drawing shape: its transform, preset geometry, fills, line, 3-D
 * scene and shape settings. The only attribute kept in its own field is bwMode. Parsing reads
 * either a DOM node or an XmlReader and routes each known child to its field. Anything else goes
 * to LearnAttribute or the default node list. The Create methods each build one child from an
 * XlsxDrawValue, set its attributes and nested parts, mark this node modified, and return the
 * child. The caller stores that child in the field. CreateLn nests CreateNoFill or CreateSolidFill
 * calls on the line node.
 */
using System.Xml;

/*
* 
* Schema: http://schemas.openxmlformats.org/drawingml/2006/main . a_CT_ShapeProperties
* 
* 図形のプロパティを表す。
* 
*/
namespace JalvoRia.Xlsx
{
    class CT_spPr:XlsxBase
    {
        /// <summary>
        /// The one attribute parsed into a field; every other attribute is kept by name through
        /// LearnAttribute.
        /// </summary>
        internal XlsxBaseAttr bwMode;
        internal CT_xfrm xfrm;
        internal CT_prstGeom prstGeom;
        internal CT_ext ext;
        internal CT_ln ln;
        internal CT_solidFill solidFill;
        /// <summary>
        /// Kept as a plain XlsxBase because the no-fill element carries no fields of its own here.
        /// </summary>
        internal XlsxBase noFill;
        internal CT_gradFill gradFill;
        internal CT_blipFill blipFill;
        internal CT_scene3d scene3d;
        internal CT_sp3d sp3d;

        /*
         * constructor
         */
        public CT_spPr()
        {

        }
        /*
         * constructor
         */
        public CT_spPr(XlsxNode node, XlsxBase p)
        {
            // The parent is linked with a null tag name before the DOM element is parsed.
            SetParent(p, null);
            this.GetElementData(node);
        }
        /*
         * constructor
         */
        public CT_spPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            this.GetElementData(reader);
        }
        /*
         * _Dispose()
         */
        protected override void Dispose(bool disposing)
        {
            // Child references are dropped only on the first disposing call; the base Dispose
            // always runs.
            if (!disposed)
            {
                if (disposing)
                {
                    xfrm = null;
                    prstGeom = null;
                    ext = null;
                    solidFill = null;
                    ln = null;
                    noFill = null;
                    gradFill = null;
                    blipFill = null;
                    scene3d = null;
                    sp3d = null;

                }
            }
            base.Dispose(disposing);
        }

        /* 
         * _GetElementData()
         * 
         * XMLの要素データを展開し、内部形式にする。
         * 
         */
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            var im = new XlsxAttributeNodeMap(node.node);
            int length = im.length;
            int si;
            for (si = 0; si < length; si++)
            {
                // A failed attribute read returns false at once; anything already learned is left
                // in place.
                if (!im.GetItem(si)) return false;

                XlsxAttribute attr = im.currentItem;

                // bwMode is routed to its field; all other attributes are recorded generically.
                switch (attr.sName)
                {
                    case "bwMode": this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bwMode, attr); break;
                    default: LearnAttribute(attr.sName, attr.sValue); break;
                }
            }

            XlsxNodeList nl = new XlsxNodeList((System.Xml.XmlElement)node.node);
            length = nl.length;
            for (si = 0; si < length; si++)
            {
                if (!nl.GetItem(si)) return false;
                // Non-element children such as text or comments are ignored.
                if (nl.currentItem.nodeType != System.Xml.XmlNodeType.Element) continue;

                XlsxNode nd = nl.currentItem;

                // The DOM path matches the full names with the a: prefix.
                switch (nd.sName)
                {
                    case "a:xfrm": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xfrm>(ref this.xfrm, nd); break;
                    case "a:prstGeom": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_prstGeom>(ref this.prstGeom, nd); break;
                    case "a:ext": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ext>(ref this.ext, nd); break;
                    case "a:solidFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref this.solidFill, nd); break;
                    case "a:ln": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ln>(ref this.ln, nd); break;
                    case "a:noFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref this.noFill, nd); break;
                    case "a:gradFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref this.gradFill, nd); break;
                    case "a:scene3d": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_scene3d>(ref this.scene3d, nd); break;
                    case "a:blipFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_blipFill>(ref this.blipFill, nd); break;
                    case "a:sp3d": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sp3d>(ref this.sp3d, nd); break;
                    default: AppendDefaultNodeList(nd); break;
                }
            }
            return true;
        }

        /*
         * _GetElementData()
         * 
         * XMLリーダーを利用してXMLの要素データを展開し、内部形式にする。
         * 
         */
        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            
            if (reader.HasAttributes)
            {
                int nlength = reader.AttributeCount;
                for (int si = 0; si < nlength; si++)
                {
                    reader.MoveToAttribute(si);
                    switch (reader.Name)
                    {
                        case "bwMode": this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bwMode, reader); break;
                        default: LearnAttribute(reader.Name, reader.Value); break;
                    }
                }
                //要素に復帰する
                reader.MoveToElement();
            }
            // After the attribute walk the reader sits on the element again. A self-closed element
            // has no end tag, so the method returns here instead of reading into the parent's
            // content.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The loop breaks at the first end tag. This holds only if each child handler
                // moves the reader past its own child's end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // The reader path matches the local name, so a child under any prefix reaches
                    // its field. The DOM path needs the a: prefix.
                    switch (reader.LocalName)
                    {
                        case "xfrm": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xfrm>(ref this.xfrm, reader); break;
                        case "prstGeom": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_prstGeom>(ref this.prstGeom, reader); break;
                        case "ext": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ext>(ref this.ext, reader); break;
                        case "solidFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref this.solidFill, reader); break;
                        case "ln": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ln>(ref this.ln, reader); break;
                        case "noFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref this.noFill, reader); break;
                        case "gradFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref this.gradFill, reader); break;
                        case "scene3d": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_scene3d>(ref this.scene3d, reader); break;
                        case "blipFill": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_blipFill>(ref this.blipFill, reader); break;
                        case "sp3d": this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sp3d>(ref this.sp3d, reader); break;
                        default: AppendDefaultNodeListXml(reader); break;
                    }
                }
            }
            return true;
        }



        /*
         * 図形の位置・サイズ・回転の作成
         */
        internal CT_xfrm CreateXfrm(string tagName, XlsxDrawValue drawValue)
        {
            // The transform node is attached and listed first. Its attributes are then added only
            // when drawValue asks for them.
            CT_xfrm node = new CT_xfrm();

            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            //XlsxBaseAttr
            if (drawValue.xfrm_rot != -1)
            {
                // This runs only when xfrm_rot is not -1, the value that means no rotation. For
                // example, 5400000 gives rot="5400000".
                node.rot = new XlsxBaseAttr();
                node.rot.value = drawValue.xfrm_rot.ToString();
                node.LearnAttribute("rot", null, node.rot);
            }

            //XlsxBaseAttr
            if (drawValue.isFlipH)
            {
                node.flipH = new XlsxBaseAttr();
                // This block runs only when isFlipH is true, so the value is always "1". A false
                // flag leaves the attribute out.
                node.flipH.value = drawValue.isFlipH ? "1" : "0";
                node.LearnAttribute("flipH", null, node.flipH);
            }

            //XlsxBaseAttr
            if (drawValue.isFlipV)
            {
                node.flipV = new XlsxBaseAttr();
                // As with flipH, this runs only for a true flag, so flipV is written as "1" or not
                // at all.
                node.flipV.value = drawValue.isFlipV ? "1" : "0";
                node.LearnAttribute("flipV", null, node.flipV);
            }

            // CT_Point2D
            node.off = node.CreateOff("a:off", drawValue);

            // CT_PositiveSize2D
            node.ext = node.CreateExt("a:ext", drawValue);


            // Marked modified after the offset and extent children have been built under the
            // transform.
            this.SetModify();

            return node;
        }

        /*
         * 図形の形状の作成
         */
        internal CT_prstGeom CreatePrstGeom(string tagName, XlsxDrawValue drawValue)
        {
            // The prst attribute object exists before the node is attached; its value is filled
            // afterwards.
            CT_prstGeom node = new CT_prstGeom();

            //XlsxBaseAttr
            node.prst = new XlsxBaseAttr();


            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            //XlsxBaseAttr
            node.prst.value = ST_ShapeType.GetName(drawValue.ShapeType);
            // The preset name comes from ST_ShapeType.GetName of drawValue.ShapeType. It is
            // registered before the adjust-value list is created under the node.
            node.LearnAttribute("prst", null, node.prst);

            //図形定義
            node.avLst = node.CreateAvLst("a:avLst", drawValue);

            this.SetModify();

            return node;
        }

        /*
         * 塗りつぶしの作成
         */
        internal CT_solidFill CreateSolidFill(string tagName, XlsxDrawValue drawValue)
        {
            // A non-empty srgbClr_val gives an RGB colour; otherwise a scheme colour is built from
            // drawValue. drawValue.solidFill is read in both cases, so it must not be null.
            CT_solidFill node = new CT_solidFill();

            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            // http://schemas.openxmlformats.org/drawingml/2006/main . ST_HexBinary
            if (!string.IsNullOrEmpty(drawValue.solidFill.srgbClr_val))
            {
                //RGBカラーの指定
                node.srgbClr = node.CreateSrgbClr("a:srgbClr", drawValue.solidFill.srgbClr_val);
            }
            else
            {
                //基準色から作成する。
                node.schemeClr = node.CreateSchemeClr("a:schemeClr", drawValue);
            }

            this.SetModify();

            return node;
        }

        /*
         * 塗りつぶしなしの作成
         */
        internal XlsxBase CreateNoFill(string tagName, XlsxDrawValue drawValue)
        {
            // A bare element with no attributes or children of its own; its presence alone is the
            // content.
            XlsxBase node = new XlsxBase();
            node.SetParent(this, tagName);
            AppendDefaultNodeList(null, node);

            this.SetModify();

            return node;
        }

        /*
         * 線のプロパティ作成
         */
        internal CT_ln CreateLn(string tagname, XlsxDrawValue pDrawValue)
        {
            // The width and compound attribute objects are made before the node is attached, then
            // filled once it is listed under this node.
            CT_ln node = new CT_ln();

            //XlsxBaseAttr
            node.w = new XlsxBaseAttr();

            //XlsxBaseAttr
            node.cmpd = new XlsxBaseAttr();

            node.SetParent(this, tagname);
            node.SetParent(this, tagname);
            AppendDefaultNodeList(null, node);

            //線幅
            node.w.value = ( pDrawValue.ln.w <= 0 ? 9525 : pDrawValue.ln.w ).ToString();

            {
                // A width at or below zero falls back to 9525, so w=0 gives "9525" and w=12700
                // stays "12700". A compound value at or below zero gives "sng"; otherwise
                // ST_CompoundLine.GetName names it.
                node.cmpd.value = ( pDrawValue.ln.cmpd <= 0 ? "sng" : ST_CompoundLine.GetName( pDrawValue.ln.cmpd ) );

            }
            // Both attributes are registered only after their values are set.
            node.LearnAttribute("w", null, node.w);
            node.LearnAttribute("cmpd", null, node.cmpd);

            // isNoFill and a coloured line are exclusive: exactly one of noFill or solidFill is
            // built on the line.
            if (pDrawValue.ln.isNoFill)
            {
                //線を引かない
                node.noFill = node.CreateNoFill("a:noFill", pDrawValue);

            }
            else
            {
                //線の色
                node.solidFill = node.CreateSolidFill("a:solidFill", pDrawValue);

                // A shade is added only when the fill used a scheme colour, that is, when
                // srgbClr_val was empty.
                if ( node.solidFill.schemeClr != null )
                {
                    node.solidFill.schemeClr.shade = node.solidFill.schemeClr.CreateShade( "a:shade" );
                    // CreateShade may return a shade without a val, so one is created first to
                    // keep the assignment below off null.
                    if ( node.solidFill.schemeClr.shade.val == null )
                        node.solidFill.schemeClr.shade.val = new XlsxBaseAttr();
                    // The shade value is fixed at "50000" regardless of drawValue.
                    node.solidFill.schemeClr.shade.val.value = "50000";
                }
            }

            //See: ST_PresetLineDashVal ( http://schemas.openxmlformats.org/drawingml/2006/main .ST_PresetLineDashVal )
            if (!string.IsNullOrEmpty(pDrawValue.ln.prstDash))
            {
                //Prst Dashタイプの作成
                node.prstDash = node.CreatePrstDash("a:prstDash", pDrawValue);
            }

            //矢印パーツの作成
            if (!string.IsNullOrEmpty(pDrawValue.ln.headEnd_type))
            {
                // The head and tail ends are independent; each is built only when its own type
                // string is non-empty.
                node.headEnd = node.CreateHeadEnd("a:headEnd", pDrawValue);

            }

            if (!string.IsNullOrEmpty(pDrawValue.ln.tailEnd_type))
            {
                node.tailEnd = node.CreateTailEnd("a:tailEnd", pDrawValue);

            }

            // Set last, after every optional child of the line exists.
            this.SetModify();

            return node;
        }
    }
}
