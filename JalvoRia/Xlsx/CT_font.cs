/*
 * Holds one font entry of a spreadsheet style table. GetElementData reads each known child
 * property element into its field, passes any other element to AppendDefaultNodeList, then
 * condenses the fields into fontKey. Compare orders two fonts by fontKey alone, which lets the
 * font list's ChildCompare keep a sorted search table and spot an identical font. When no match
 * exists, SearchFontNo builds a new entry from a key and calls Create_has_val_only once per set
 * property. So parsed XML yields a key, and a key yields new XML.
 */
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// One font entry of the style table; fontKey collects the parsed properties used to find a
	/// matching font.
	/// </summary>
	class CT_font: XlsxBase
	{
		//要素
		internal CT_COMMON_has_val_only  b;
		internal CT_COMMON_has_val_only  charset;
		internal CT_color   color;
		internal CT_COMMON_has_val_only  condense;
		internal CT_COMMON_has_val_only  extend;
		internal CT_COMMON_has_val_only  family;
		internal CT_COMMON_has_val_only  i;
		internal CT_COMMON_has_val_only  name;
		internal CT_COMMON_has_val_only  outline;
		internal CT_COMMON_has_val_only  scheme;
		internal CT_COMMON_has_val_only  shadow;
		internal CT_COMMON_has_val_only  strike;
		internal CT_COMMON_has_val_only  sz;
		internal CT_COMMON_has_val_only  u;
		internal CT_COMMON_has_val_only  vertAlign;
		//独自定義
		internal int        orgTblNo=-1;
		/// <summary>
		/// Compare reads only this key, never the element fields. GetElementData fills it from
		/// parsed elements, while SearchFontNo replaces it with the caller's key. orgTblNo above
		/// stays -1 until SearchFontNo records the file index.
		/// </summary>
		internal FontKey    fontKey=new FontKey();
	
		public CT_font()
		{
		}
		/// <summary>
		/// Parses the node at once, so fontKey is ready for comparison when construction returns;
		/// the bool result of GetElementData is not checked here.
		/// </summary>
		public CT_font(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
  		protected override void Dispose(bool disposing)
  		{
  			// The disposed check makes a repeated call skip the field clearing; fontKey and
  			// orgTblNo are left as they are.
  			if(disposed==false){
				if(disposing){
					b			=null;
					charset		=null;
					color		=null;
					condense	=null;
					extend		=null;
					family		=null;
					i			=null;
					name		=null;
					outline		=null;
					scheme		=null;
					shadow		=null;
					strike		=null;
					sz			=null;
					u			=null;
					vertAlign	=null;
				}
			}
			base.Dispose(disposing);
		}
        //<CT_font> が属性を持たない場合
        internal override bool GetElementData(XlsxNode node)
		{
			//Tag名を保存しておく
			SetOriginalNodeName(node);
			
			XlsxNodeList nodeList;
            nodeList = new XlsxNodeList((XmlElement)node.node);
			//CT_font の拡張要素を取得する
			int nAttrCnt=nodeList.length;
			int nNodeIndex;
			for(nNodeIndex=0;nNodeIndex<nAttrCnt;nNodeIndex++){ 
				if(nodeList.GetItem(nNodeIndex,false)==false) return false;
				// Whitespace, comments and other non-element nodes are skipped; a failed GetItem
				// returns false before fontKey is derived.
				if(nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
				
		        XlsxNode childNode= nodeList.currentItem;
				switch(childNode.sName){
				case "name"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref name	, childNode);continue;
				case "charset"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref charset	, childNode);continue;
				case "sz"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref sz	, childNode);continue;
				case "family"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref family	, childNode);continue;
				case "color"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_color> (ref color	, childNode);continue;
				case "b"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref b	, childNode);continue;
				case "u"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref u	, childNode);continue;
				case "i"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref i	, childNode);continue;
				case "scheme"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref scheme	, childNode);continue;
				case "vertAlign"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref vertAlign	, childNode);continue;
				case "condense"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref condense	, childNode);continue;
				case "extend"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref extend	, childNode);continue;
				case "outline"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref outline	, childNode);continue;
				case "shadow"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref shadow	, childNode);continue;
				case "strike"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_val_only>(ref strike	, childNode);continue;
				}
				this.AppendDefaultNodeList(childNode, null, -1);
			}
            // The key is derived only after every child is read, so element order in the file does
            // not change it; a missing element leaves that part of the key untouched.
            if (name != null)
                fontKey.name = name.val.value;
            // int.TryParse sets its out value to 0 on failure, so a malformed charset such as
            // "abc" gives 0, and SearchFontNo writes no charset element for 0.
            if (charset != null)
                int.TryParse(charset.val.value, out fontKey.attr.charset);
            // The invariant culture makes "11.5" parse as 11.5 even where the current culture uses
            // a comma as the decimal separator.
            if (sz != null)
                double.TryParse(sz.val.value, NumberStyles.Float, CultureInfo.InvariantCulture, out fontKey.attr.sz);
            if (family != null)
                int.TryParse(family.val.value, out fontKey.attr.family);
            // Presence alone sets the flag; a value such as val="0" still counts as 1.
            if (b != null)
                fontKey.attr.b = 1;
            if (i != null)
                fontKey.attr.i = 1;
           if (condense != null)
                fontKey.attr.condense = 1;
            if (extend != null)
                fontKey.attr.extend = 1;
            if (outline != null)
                fontKey.attr.outline = 1;
            if (shadow != null)
                fontKey.attr.shadow = 1;
            if (strike != null)
                fontKey.attr.strike = 1;
           // Checks nodeValue rather than val; when set, val is assumed present.
           if (scheme != null && scheme.nodeValue != null)
                fontKey.attr.scheme = ST_FontScheme.GetIndex(scheme.val.value);
            // A u element without a valid val is stored as 1; with a val, the index comes from
            // ST_UnderlineValues.
            if (u != null)
                fontKey.attr.u = XlsxBaseAttr.IsValid(u.val) ? ST_UnderlineValues.GetIndex(u.val.value) : 1;
            // An invalid or missing val leaves vertAlign unchanged, unlike u, which still records
            // 1.
            if (vertAlign != null && XlsxBaseAttr.IsValid(vertAlign.val))
                fontKey.attr.vertAlign = ST_VerticalAlignRun.GetIndex(vertAlign.val.value);

            if (color != null)
                fontKey.attr.col = color.colorDefine;

 			return true;
		}
        /// <summary>
        /// Creates a child property element, with a val attribute only when s is not null; null
        /// gives the empty form used for flags such as b and i.
        /// </summary>
        internal CT_COMMON_has_val_only Create_has_val_only(string tagName, string s)
        {
            // The new element is parented, given its val attribute through LearnAttribute, then
            // appended, and SetModify marks the entry as changed; e.g. ("sz", "11") yields an sz
            // element with val 11.
            CT_COMMON_has_val_only newItem = new CT_COMMON_has_val_only();
            newItem.SetParent(this, tagName);
            if (s != null)
            {
                if (newItem.val == null) newItem.val = new XlsxBaseAttr();
                newItem.val.value = s;
                newItem.LearnAttribute("val", null, newItem.val);
            }
            AppendDefaultNodeList(null, newItem, -1);
            SetModify();
            return newItem;
        }
        /// <summary>
        /// Removes the scheme element from the entry.
        /// </summary>
        internal void DeleteScheme()
        {
            // Only the XML element is removed; fontKey.attr.scheme keeps its parsed value, so
            // Compare still orders by the old scheme.
            DELETE_DEFAULT_NODE_TAG<CT_COMMON_has_val_only>(scheme, "scheme");
        }
        /// <summary>
        /// Orders fonts by name, then charset, color, flags, family, scheme, size, underline and
        /// vertical alignment; the first difference decides.
        /// </summary>
        internal static int Compare(CT_font item1, CT_font item2)
        {
            int cmp = 0;
            // string.Compare uses the current culture, so name order depends on the culture in
            // effect while the search table is built and searched.
            cmp = string.Compare(item1.fontKey.name, item2.fontKey.name);
            if (cmp != 0) return cmp;
            // Integer fields are compared by subtraction: charset 128 against 0 gives 128, so only
            // the sign carries meaning for callers.
            cmp = item1.fontKey.attr.charset - item2.fontKey.attr.charset;
            if (cmp != 0) return cmp;
            cmp = ColorDefine.Compare(item1.fontKey.attr.col, item2.fontKey.attr.col);
            if (cmp != 0) return cmp;
            // Parsed flags are 0 or 1, so a bold font sorts after an otherwise equal non-bold one.
            cmp = item1.fontKey.attr.b - item2.fontKey.attr.b;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.condense - item2.fontKey.attr.condense;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.extend - item2.fontKey.attr.extend;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.family - item2.fontKey.attr.family;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.i - item2.fontKey.attr.i;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.outline - item2.fontKey.attr.outline;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.scheme - item2.fontKey.attr.scheme;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.shadow - item2.fontKey.attr.shadow;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.strike - item2.fontKey.attr.strike;
            if (cmp != 0) return cmp;
            // Size is compared by value, so the smaller size sorts first.
            cmp = item1.fontKey.attr.sz.CompareTo(item2.fontKey.attr.sz);
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.u - item2.fontKey.attr.u;
            if (cmp != 0) return cmp;
            cmp = item1.fontKey.attr.vertAlign - item2.fontKey.attr.vertAlign;
            if (cmp != 0) return cmp;
            // A result of 0 means every field matched; the font list's ChildCompare passes it
            // through, and SearchFontNo then reuses the existing index instead of adding a font.
            return cmp;
        }
    }//end class CT_font: XlsxBase
}//end namespace
