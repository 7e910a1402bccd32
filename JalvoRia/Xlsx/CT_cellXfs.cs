/*
 * Models the xf entries of cellXfs and cellStyleXfs and finds or adds an xf that matches a given
 * XFKey. CT_xf parses its attributes and its alignment and protection children, then TagToKey
 * condenses them into an XFKey. KeyToTag turns a key back into attributes for a new entry.
 * CT_cellXfs.SearchXfNo lazily fills a searchTable ordered by ChildCompare over the full key. It
 * returns the matching xf's original position, or appends a new xf built from the key and returns
 * its index. One CT_cellXfs class serves both lists, and isCellStyleXfs chooses whether new
 * entries carry an xfId.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
	///
	///	F:\Office2007-openxml\Schemas_20100530\schemas\openxmlformats.org\spreadsheetml\2006\main\documentation\CT_Stylesheet_cellXfs.html
	///	cellXfs

	///
	///	XF Style key
	///
	///	this attribute. Setting attribute here are combinations of local formatting. 
	///	The combinations (with following cell formatting elements) are:
	///		<numFmt> element  with applyNumberFormat attribute. 
	///		<font> element with the applyFont attribute
	///		<fill> element with the applyFill attribute
	///		<border> element with theapplyBorder attribute
	///		<alignment> element with the applyAlignment attribute.
	///		protection element with the applyProtection attribute
	///

	internal class XFKey
	{
		//
		//		if(applyNumberFormat) Formatting	if numFmtId==0 -> no Formatting.
		//		if(applyFont) Font					if fontID==0 -> default Font
		//		if(applyFill) Fill					if fillID==0 -> no fill
		//		if(applyBorder) Border				if borderID==0 -> no border
		//		if(applyAlignment) Alignment		if alignment==null -> no special alignment
		//		if(applyProtection) Protection		if protection==null -> no special protection
		//
		internal const int DEF_XF_applyAlignment		= 0x0001	; /* if(applyAlignment) */
		/// <summary>
		/// These are bits of ApplyFlags, one per apply attribute. For example, applyNumberFormat,
		/// applyFont and applyAlignment together give 0x10 | 0x08 | 0x01 = 0x19.
		/// </summary>
		internal const int DEF_XF_applyBorder			= 0x0002	; /* if(applyBorder) */
		internal const int DEF_XF_applyFill				= 0x0004	; /* if(applyFill) */
		internal const int DEF_XF_applyFont				= 0x0008	; /* if(applyFont) */
		internal const int DEF_XF_applyNumberFormat		= 0x0010	; /* if(applyNumberFormat) */
		internal const int DEF_XF_applyProtection		= 0x0020	; /* if(applyProtection) */

		/// <summary>
		/// The numeric ids start at 0. TagToKey overwrites one only when its attribute is present.
		/// </summary>
		internal int		numFmtId = 0;						//	if(applyNumberFormat) Formatting	if numFmtId==0 -> no Formatting.
		internal int		fontId = 0;							//	if(applyFont) Font					if fontID==0 -> default Font
		internal int		fillId = 0;							//	if(applyFill) Fill					if fillID==0 -> no fill
		internal int		borderId = 0;						//	if(applyBorder) Border				if borderID==0 -> no border
		/// <summary>
		/// SearchXfNo sets this to -1 for a cellStyleXfs entry, and KeyToTag then leaves out the
		/// xfId attribute.
		/// </summary>
		internal int		xfId = 0;
		internal int		ApplyFlags = 0;						//	if(applyAlignment) Alignment		if alignment==null -> no special alignment
																//	if(applyProtection) Protection		if protection==null -> no special protection

		internal int		pivotButton	=  0;
		internal int		quotePrefix = 0;
		/// <summary>
		/// TagToKey may replace this with the alignment child's own key object, so the child and
		/// the XFKey then share one instance.
		/// </summary>
		internal AlignmentKey	alignmentKey = new AlignmentKey();
		internal ProtectionKey	protectionKey = new ProtectionKey();

		/// <summary>
		/// Copies into an existing target and does nothing when the target is null. The sub-keys go
		/// by ref, so their own CopyTo can set or replace the target's sub-key objects.
		/// </summary>
		internal void CopyTo(ref XFKey s)
		{
		    if (s == null)
		        return;

		    if (alignmentKey != null)
		        alignmentKey.CopyTo(ref s.alignmentKey);
		    if (protectionKey != null)
		        protectionKey.CopyTo(ref s.protectionKey);
		    s.numFmtId = numFmtId;
		    s.fontId = fontId;
		    s.fillId = fillId;
		    s.borderId = borderId;
		    s.xfId = xfId;
		    s.ApplyFlags = ApplyFlags;
		    s.pivotButton = pivotButton;
		    s.quotePrefix = quotePrefix;
		}
	}


	/// <summary>
	/// One xf element. It holds the raw attributes, the optional alignment and protection children,
	/// and the XFKey derived from them, which is used for sorting and lookup.
	/// </summary>
	internal class CT_xf : XlsxBase
	{
		///
		///	要素
		///
		internal XlsxBaseAttr	applyAlignment;
		internal XlsxBaseAttr	applyBorder;
		internal XlsxBaseAttr	applyFill;
		internal XlsxBaseAttr	applyFont;
		internal XlsxBaseAttr	applyNumberFormat;
		internal XlsxBaseAttr	applyProtection;
		internal XlsxBaseAttr	borderId;
		internal XlsxBaseAttr	fillId;
		internal XlsxBaseAttr	fontId;
		internal XlsxBaseAttr	numFmtId;
		internal XlsxBaseAttr	pivotButton;
		internal XlsxBaseAttr	quotePrefix;
		internal XlsxBaseAttr	xfId;

		internal CT_alignment	alignment;
		internal CT_protection	protection;

		/// <summary>
		/// Position of this xf among the parent's children. SearchXfNo sets it, and a hit in
		/// searchTable is mapped back through it.
		/// </summary>
		internal int		orgTblNo = -1;			//	元のタグ表の位置。修正なければ、＝＝子タグ配列<xf>.添え字　になる。
														//	sortの位置	＝＝＞　元の位置
		internal XFKey	xfKey = new XFKey();

		///
		///	コンストラクタ
		///
		public CT_xf()
		{

		}

		///
		///	コンストラクタ
		///
		public CT_xf(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			// Parsing runs right after the parent is set. Because GetElementData ends by calling
			// TagToKey, a constructed CT_xf always has its key filled.
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposed == false)
			{
				if(disposing)
				{
					// Only the child references are dropped here. The base class does the rest of
					// the cleanup.
					alignment = null;
					protection = null;
				}
			}
			base.Dispose(disposing);
		}

		///
		///	属性値の取得。家系図(node)
		///
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			int n = attrs.length;
			for (int j=0 ; j<n ; j++)
			{
				if (attrs.GetItem(j) == false)
					return (false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "numFmtId":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref numFmtId, attr);			break;
					case "fontId":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fontId, attr);				break;
					case "fillId":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fillId, attr);				break;
					case "borderId":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref borderId, attr);			break;
					case "xfId":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref xfId, attr);				break;
					case "applyFont":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyFont, attr);			break;
					case "applyNumberFormat": GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyNumberFormat, attr);	break;
					case "applyFill":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyFill, attr);			break;
					case "applyBorder":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyBorder, attr);			break;
					case "applyAlignment":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyAlignment, attr);		break;
					case "applyProtection":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref applyProtection, attr);		break;
					case "pivotButton":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pivotButton, attr);			break;
					case "quotePrefix":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref quotePrefix, attr);			break;

					// An unknown attribute goes to LearnAttribute with its raw value and has no
					// part in the key.
					default:			LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

			//
			//	子タグ　(elementフェーズ)
			//
			XlsxNodeList children = new XlsxNodeList((XmlElement)(node.node));
			// Children must be read before TagToKey below, because it reads alignment and
			// protection.
			n = children.length;
			for (int j=0 ; j<n ; j++)
			{
				// Returning false here skips TagToKey, so the key keeps its defaults.
				if (children.GetItem(j, false) == false)
					return (false);
				if (children.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode child = children.currentItem;
					switch(child.sName)
					{
						// alignment and protection are single children held in fields. Any other
						// element goes to the default node list.
						case "alignment":		GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_alignment>(ref alignment, child);	break;
						case "protection":		GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_protection>(ref protection, child);	break;
						default:				AppendDefaultNodeList(child, null);					break;
					}
				}
			}

			//
			//	key情報の作成
			//
			TagToKey();

			return (true);
		}

		///
		///	alignction 情報の作成
		///	子タグも作る
		///
		internal CT_alignment CreateAlignment(bool appendDefaultList)
		{
			// Any existing alignment reference is replaced by the new child. With
			// appendDefaultList true, the child is also put in the default node list and this xf
			// is marked modified, as SearchXfNo does.
			CT_alignment child = new CT_alignment();
			child.SetParent(this, "alignment");
			this.alignment = child;

			if (appendDefaultList)
			{
				AppendDefaultNodeList(null, child);
				SetModify();
			}
			return (child);
		}

		/// <summary>
		/// An integer is on only when it equals 1, so "1" is on and "0" or "2" are off. Any other
		/// text is on only when it is "true" in any letter case, so "TRUE" is on and "false" is
		/// off.
		/// </summary>
		private static bool IsOn(string v)
		{
			int i;
			if (Int32.TryParse(v, out i))
				return i == 1;
			return string.Compare(v, "true", StringComparison.OrdinalIgnoreCase) == 0;
		}

		///
		///	タグ情報から検索用情報を取り出す(sort用）
		///
		internal void TagToKey()
		{
			// A missing attribute leaves the key's current value, and unparseable text gives 0
			// through TryParse. Flags are only ever OR-ed in here, never cleared.
			if (XlsxBaseAttr.IsValid(borderId))
				Int32.TryParse(borderId.value, out xfKey.borderId);
			if (XlsxBaseAttr.IsValid(fillId))
				Int32.TryParse(fillId.value, out xfKey.fillId);
			if (XlsxBaseAttr.IsValid(fontId))
				Int32.TryParse(fontId.value, out xfKey.fontId);
			if (XlsxBaseAttr.IsValid(numFmtId))
				Int32.TryParse(numFmtId.value, out xfKey.numFmtId);
			if (XlsxBaseAttr.IsValid(xfId))
				Int32.TryParse(xfId.value, out xfKey.xfId);

			if (XlsxBaseAttr.IsValid(pivotButton))
				Int32.TryParse(pivotButton.value, out xfKey.pivotButton);
			if (XlsxBaseAttr.IsValid(quotePrefix))
				Int32.TryParse(quotePrefix.value, out xfKey.quotePrefix);

			if (XlsxBaseAttr.IsValid(applyAlignment))
			{
				// A value of 1 or true sets the flag. Any other value leaves the
				// flag clear.
				if (IsOn(applyAlignment.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyAlignment;
			}
			if (XlsxBaseAttr.IsValid(applyBorder))
			{
				if (IsOn(applyBorder.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyBorder;
			}
			if (XlsxBaseAttr.IsValid(applyFill))
			{
				if (IsOn(applyFill.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyFill;
			}
			if (XlsxBaseAttr.IsValid(applyFont))
			{
				if (IsOn(applyFont.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyFont;
			}
			if (XlsxBaseAttr.IsValid(applyNumberFormat))
			{
				if (IsOn(applyNumberFormat.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyNumberFormat;
			}
			if (XlsxBaseAttr.IsValid(applyProtection))
			{
				if (IsOn(applyProtection.value))
					xfKey.ApplyFlags |= XFKey.DEF_XF_applyProtection;
			}

			// The alignment key is shared, not copied, and only when applyAlignment is on and the
			// child exists.
			if (  alignment != null && (xfKey.ApplyFlags & XFKey.DEF_XF_applyAlignment) != 0)
				xfKey.alignmentKey = alignment.alignmentKey;

			// valid = 1 marks protection as part of the key. locked and hidden are parsed as
			// integers, so text such as "true" yields 0.
			if ( (xfKey.ApplyFlags & XFKey.DEF_XF_applyProtection) != 0 &&  protection != null)
			{
				xfKey.protectionKey.valid = 1;
				if (XlsxBaseAttr.IsValid(protection.locked))
					Int32.TryParse(protection.locked.value, out xfKey.protectionKey.locked);
				if (XlsxBaseAttr.IsValid(protection.hidden))
					Int32.TryParse(protection.hidden.value, out xfKey.protectionKey.hidden);
			}
		}

		///
		///	aliment key情報から、タグ情報を作る
		///
		internal void KeyToTag()
		{
			// Turns xfKey back into attributes, so it is called after xfKey is set. The four ids
			// are always written and registered. The other attribute fields are created when
			// missing.
			if (borderId == null)
				borderId = new XlsxBaseAttr();
			if (fontId == null)
				fontId = new XlsxBaseAttr();
			if (fillId == null)
				fillId = new XlsxBaseAttr();
			if (numFmtId == null)
				numFmtId = new XlsxBaseAttr();
			if (pivotButton == null)
				pivotButton = new XlsxBaseAttr();
			if (quotePrefix == null)
				quotePrefix = new XlsxBaseAttr();
			this.borderId.value	 = xfKey.borderId.ToString();
			this.fontId.value	 = xfKey.fontId.ToString();
			this.fillId.value	 = xfKey.fillId.ToString();
			this.numFmtId.value	 = xfKey.numFmtId.ToString();
			// A negative xfId, as set for cellStyleXfs, means no xfId attribute is written.
			if (xfKey.xfId >= 0)
			{
				if (xfId == null)
					xfId = new XlsxBaseAttr();
				this.xfId.value		 = xfKey.xfId.ToString();
			}

			// These values are always set, but the two attributes are registered further down only
			// when they are nonzero.
			pivotButton.value	 = xfKey.pivotButton.ToString();
			quotePrefix.value	 = xfKey.quotePrefix.ToString();

			LearnAttribute("numFmtId", null, numFmtId, false);
			LearnAttribute("fontId", null, fontId, false);
			LearnAttribute("fillId", null, fillId, false);
			LearnAttribute("borderId", null, borderId, false);
			if (xfKey.xfId >= 0)
				LearnAttribute("xfId", null, xfId, false);

			// Each set bit writes "1". A clear bit neither removes nor resets an apply attribute
			// that is already there.
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyNumberFormat) != 0)
			{
				if (applyNumberFormat == null)
					applyNumberFormat = new XlsxBaseAttr();
				applyNumberFormat.value = "1";
				LearnAttribute("applyNumberFormat", null, applyNumberFormat, false);
			}
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyFont) != 0)
			{
				if (applyFont == null)
					applyFont = new XlsxBaseAttr();
				applyFont.value = "1";
				LearnAttribute("applyFont", null, applyFont, false);
			}
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyFill) != 0)
			{
				if (applyFill == null)
					applyFill = new XlsxBaseAttr();
				applyFill.value = "1";
				LearnAttribute("applyFill", null, applyFill, false);
			}
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyBorder) != 0)
			{
				if (applyBorder == null)
					applyBorder = new XlsxBaseAttr();
				applyBorder.value = "1";
				LearnAttribute("applyBorder", null, applyBorder, false);
			}
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyAlignment) != 0)
			{
				if (applyAlignment == null)
					applyAlignment = new XlsxBaseAttr();
				applyAlignment.value = "1";
				LearnAttribute("applyAlignment", null, applyAlignment, false);
			}

			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyProtection) != 0)
			{
				if (applyProtection == null)
					applyProtection = new XlsxBaseAttr();
				applyProtection.value = "1";
				LearnAttribute("applyProtection", null, applyProtection, false);
			}

			if (xfKey.pivotButton != 0)
			{
				LearnAttribute("pivotButton", null, pivotButton, false);
			}

			if (xfKey.quotePrefix != 0)
			{
				LearnAttribute("quotePrefix", null, quotePrefix, false);
			}

			// The alignment child receives the key object itself, rebuilds its own attributes from
			// it, and is marked modified.
			if ((xfKey.ApplyFlags & XFKey.DEF_XF_applyAlignment) != 0 && alignment != null)
			{
				alignment.alignmentKey = xfKey.alignmentKey;
				alignment.KeyToTag();
				alignment.SetModify();
			}
		}
	}

	/// <summary>
	/// A list of xf children, parsed from either cellXfs or cellStyleXfs. The searchTable must stay
	/// the same size as the child list, so that positions found by a search remain valid.
	/// </summary>
	internal class CT_cellXfs : XlsxBase
	{
		///
		///	できたタグ  cellStyleは、　heightはなかった
		/// 
		///	<style_sheet xmlns="http://schemas.openxmlformats.org/spreadsheetml/2006/main">
		///	        <cellXfs count="8">
		///		        <xf borderId="2" fillId="0" fontId="1" numFmtId="2" xfId="0" applyNumberFormat="1" applyFont="1" applyFill="1" applyBorder="1" applyAlignment="1">
		///		            <alignment vertical="center"/>
		///		        </xf>
		///		        <xf borderId="3" fillId="2" fontId="1" numFmtId="3" xfId="0" applyNumberFormat="1" applyFont="1" applyFill="1" applyBorder="1" applyAlignment="1">
		///		            <alignment horizontal="left" vertical="center"/>
		///		        </xf>
		///		        <xf borderId="3" fillId="0" fontId="1" numFmtId="3" xfId="0" applyNumberFormat="1" applyFont="1" applyFill="1" applyBorder="1" applyAlignment="1">
		///		            <alignment horizontal="left" vertical="center"/>
		///		        </xf>
		///		        <xf borderId="3" fillId="3" fontId="1" numFmtId="4" xfId="0" applyNumberFormat="1" applyFont="1" applyFill="1" applyBorder="1" applyAlignment="1">
		///		            <alignment horizontal="right" vertical="center"/>
		///		        </xf>
		///		        <xf applyNumberFormat="1" fontId="4" numFmtId="2" xfId="0" applyNumberFormat="1" applyFont="1" applyAlignment="1">
		///		            <alignment vertical="center"/>
		///		        </xf>
		///		        <xf applyNumberFormat="1" fontId="4" numFmtId="3" xfId="0" applyNumberFormat="1" applyFont="1" applyAlignment="1">
		///		            <alignment horizontal="left" vertical="center"/>
		///		        </xf>
		///		        <xf applyNumberFormat="1" fontId="4" numFmtId="4" xfId="0" applyNumberFormat="1" applyFont="1" applyAlignment="1">
		///		            <alignment horizontal="right" vertical="center"/>
		///		        </xf>
		///		        <xf applyNumberFormat="1" fontId="0" numFmtId="0" xfId="0" applyNumberFormat="1" applyFont="1" applyAlignment="1">
		///		            <alignment vertical="center" wrapText="1"/>
		///		        </xf>
		///	        </cellXfs>
		///	</style_sheet>

		///
		///	要素
		///
		internal XlsxBaseAttr	count;

		///
		///	インスタンス
		///
		internal List<XlsxBase> searchTable = new List<XlsxBase>();
		/// <summary>
		/// Set from the parsed node name. When true, new xf entries get no xfId attribute.
		/// </summary>
		internal	bool	isCellStyleXfs = false;

		///
		///	コンストラクタ
		///
		public CT_cellXfs()
		{

		}

		///
		///	コンストラクタ
		///
		public CT_cellXfs(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposed == false)
			{
				if(disposing)
				{
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose(disposing);
		}

		///
		///	属性値の取得。家系図(node)
		///
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			int n = attrs.length;
			for (int j=0 ; j<n ; j++)
			{
				if (attrs.GetItem(j) == false)
					return (false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "count":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, attr);		break;
					default:			LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

			//
			//	子タグ　(elementフェーズ)
			//
			XlsxNodeList children = new XlsxNodeList((XmlElement)(node.node));
			n = children.length;
			for (int j=0 ; j<n ; j++)
			{
				if (children.GetItem(j, false) == false)
					return (false);
				if (children.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode child = children.currentItem;
					switch (child.sName)
					{
						case "xf":			GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_xf>(child);	break;
						default:				AppendDefaultNodeList(child, null);	break;
					}
				}
			}

			// The exact, case-sensitive name cellStyleXfs switches this mode on. Any other name,
			// such as cellXfs, leaves it off.
			if (nodeName != null && string.Compare(nodeName, "cellStyleXfs") == 0)
				isCellStyleXfs = true;

		    return (true);
		}

		///
		///	要素データのセット
		///
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			if ( modify)
			{
				if (this.count == null)
					this.count = new XlsxBaseAttr();
				// count is brought up to date only when the list was modified, for example by an
				// add in SearchXfNo.
				this.count.value = (GetMainChildCount()).ToString();
			}

			return SetDefaultElementData(domParam, baseElement);
		}

		///
		///	新規にxf情報を作る。
		///
		internal int SearchXfNo(XFKey	xfKey)
		{
			// The table is refilled only when its size differs from the child count, and each
			// child gets its index as orgTblNo. A null key returns -1 only after this refill.
			int mainNodeListCount = GetMainChildCount();
			if (mainNodeListCount  !=  searchTable.Count)
			{
				for (int n=0 ; n<mainNodeListCount ; n++)
				{
					CT_xf xf = (CT_xf)mainNodeList[n];
					xf.orgTblNo = n;

					SortedAddChild(xf, this.searchTable);
				}
			}

			if (xfKey == null)
				return -1;

			// This is a throwaway probe carrying the caller's key. BinarySearch in FindOnly mode
			// returns a non-negative slot on a hit.
			CT_xf xfTmp = new CT_xf();
			xfTmp.xfKey = xfKey;
			int m = BinarySearch(xfTmp, XlsxBase.SearchMode.FindOnly, searchTable);
			if (m >= 0)
			{
				CT_xf  tmp = (CT_xf)searchTable[m];
				return tmp.orgTblNo;
			}

			xfTmp = new CT_xf();
			xfTmp.SetParent(this, "xf");

			// Every new xf gets an alignment child with vertical="center", whether or not the key
			// has applyAlignment set.
			xfTmp.CreateAlignment(true);
			if (xfTmp.alignment.vertical == null)
				xfTmp.alignment.vertical = new XlsxBaseAttr();
			xfTmp.alignment.vertical.value = "center";
			xfTmp.alignment.LearnAttribute("vertical", null, xfTmp.alignment.vertical, false);

			//
			//	protection情報はキー情報から持たなくなったので、ここで個別に作る
			//
			if (xfKey.protectionKey.valid != 0)
			{
				// A protection child is built only for a key marked valid. locked is always
				// written, and hidden only when it is nonzero.
				CT_protection pro = new CT_protection();
				pro.SetParent(xfTmp, "protection");
				xfTmp.protection = pro;
				xfTmp.AppendDefaultNodeList(null, pro);

				pro.SetModify();
				if (xfTmp.protection.locked == null)
					xfTmp.protection.locked = new XlsxBaseAttr();
				xfTmp.protection.locked.value = (xfKey.protectionKey.locked).ToString();
				xfTmp.protection.LearnAttribute("locked", null, xfTmp.protection.locked, false);

				if (xfKey.protectionKey.hidden != 0)
				{
					if (xfTmp.protection.hidden == null)
						xfTmp.protection.hidden = new XlsxBaseAttr();
					xfTmp.protection.hidden.value = (xfKey.protectionKey.hidden).ToString();
					xfTmp.protection.LearnAttribute("hidden", null, xfTmp.protection.hidden, false);
				}
			}

			// The new xf keeps the caller's key object, not a copy. Setting xfId to -1 for
			// cellStyleXfs therefore changes the caller's key as well.
			xfTmp.xfKey = xfKey;
			if (isCellStyleXfs)
				xfTmp.xfKey.xfId = -1;
			xfTmp.KeyToTag();			//	ここで、タグ情報を作る。
			// Example: with 8 existing children the new xf gets orgTblNo 8, and 8 is also the
			// return value.
			xfTmp.orgTblNo = mainNodeListCount;

			SetModify();
			// The new xf is added both as a child and to searchTable, which keeps the two sizes
			// equal.
			AddChild(xfTmp, -1, null);
			//
			//	常に searchTableのサイズ==子要素数　を保証しなければならないので登録する。
			//	名前、内容がソート項目
			//
			SortedAddChild(xfTmp, searchTable);

			return mainNodeListCount;
		}

		///
		/// 子関係で独自にソートしたいときは、これをoverrideする
		///
		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			// Compares in a fixed order: numFmtId, fontId, fillId, borderId, xfId, ApplyFlags,
			// pivotButton, quotePrefix. The first difference decides the result, given as the
			// difference of the two values. For example, numFmtId 2 against 3 returns -1.
			CT_xf xfA = (CT_xf)item1;
			CT_xf xfB = (CT_xf)item2;
			int ret;

			XFKey pA = xfA.xfKey;
			XFKey pB = xfB.xfKey;

			if ((ret = pA.numFmtId - pB.numFmtId) != 0)
				return ret;
			if ((ret = pA.fontId - pB.fontId) != 0)
				return ret;
			if ((ret = pA.fillId - pB.fillId) != 0)
				return ret;
			if ((ret = pA.borderId - pB.borderId) != 0)
				return ret;
			if ((ret = pA.xfId - pB.xfId) != 0)
				return ret;
			if ((ret = pA.ApplyFlags - pB.ApplyFlags) != 0)
				return ret;
			if ((ret = pA.pivotButton - pB.pivotButton) != 0)
				return ret;
			if ((ret = pA.quotePrefix - pB.quotePrefix) != 0)
				return ret;

			// When alignment applies, a difference in alignment decides; otherwise
			// protection is compared next.
			if ((pA.ApplyFlags & XFKey.DEF_XF_applyAlignment) != 0)
			{
				// ApplyFlags are already equal at this point, so checking A's alignment flag is
				// enough for both keys.
				if ((ret = AlignmentKey.Compare(pA.alignmentKey, pB.alignmentKey)) != 0)
					return ret;
			}

			if ((pA.ApplyFlags & XFKey.DEF_XF_applyProtection) != (pB.ApplyFlags & XFKey.DEF_XF_applyProtection))
			{
				return 1;
			}
			else
			{
				if ((pA.ApplyFlags & XFKey.DEF_XF_applyProtection) != 0)
					return ProtectionKey.Compare(pA.protectionKey, pB.protectionKey);
			}
			// Reaching here means every compared field matched, so ret is 0.
			return ret;
		}
	}
}
