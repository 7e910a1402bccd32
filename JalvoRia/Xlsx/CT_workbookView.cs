using System;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// bookViews_book 
	/// </summary>
	internal class CT_workbookView: XlsxBase
	{
		internal XlsxBaseAttr activeTab; // ST_SheetIndex (Index to Active Sheet) [ Optional, Default: 0 ]
		internal XlsxBaseAttr autoFilterDateGrouping; // xsd:boolean (AutoFilter Date Grouping on this Window) [ Optional, Default: true ]
		internal XlsxBaseAttr firstSheet; // ST_SheetIndex (Index of First Visible Sheet) [ Optional, Default: 0 ]
		internal XlsxBaseAttr minimized; // xsd:boolean (Minimization State of Window) [ Optional, Default: false ]
		internal XlsxBaseAttr showHorizontalScroll; // xsd:boolean (Horizontal Scroll Visible) [ Optional, Default: true ]
		internal XlsxBaseAttr showSheetTabs; // xsd:boolean (Worksheet Tab Visibility) [ Optional, Default: true ]
		internal XlsxBaseAttr showVerticalScroll; // xsd:boolean (Vertical Scroll Visible) [ Optional, Default: true ]
		internal XlsxBaseAttr tabRatio; // xsd:unsignedInt (Ratio Between Tabs and Horizontal Scroll Bar) [ Optional, Default: 600 ]
		internal XlsxBaseAttr visibility; // ST_Visibility (Visibility State for Book View) [ Optional, Default: visible ]
		internal XlsxBaseAttr windowHeight; // xsd:unsignedInt (Height of Application Window) [ Optional ]
		/// <summary>
		/// Flag with two documented states: 0 means not present, 1 means only the xWindow and
		/// yWindow attributes are written.
		/// </summary>
		internal XlsxBaseAttr different; // 差別化フラグ [ 0:記述無し、1:xWindow,yWindow属性のみ記述されている。]
		internal XlsxBaseAttr windowWidth; // xsd:unsignedInt (Width of Application Window) [ Optional ]
		internal XlsxBaseAttr xWindow; // ST_XWindow (X coordinate of Window) [ Optional ]
		internal XlsxBaseAttr yWindow; // ST_YWindow (Y coordinate of Window) [ Optional ]

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_workbookView() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base ode</param>
		/// <param name="p">parent node</param>
		public CT_workbookView( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			// The node name is recorded before the attributes are read, so the element can be
			// written back under the same name.
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			// Any attribute that fails to read aborts the whole element with false; fields already
			// set stay set.
			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				case "xWindow":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.xWindow, attr);
					break;
				case "yWindow":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.yWindow, attr);
					break;
				case "windowWidth":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.windowWidth, attr);
					break;
				case "windowHeight":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.windowHeight, attr);
					break;
				case "activeTab":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.activeTab, attr);
					break;
				case "autoFilterDateGrouping":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.autoFilterDateGrouping, attr);
					break;
				case "firstSheet":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.firstSheet, attr);
					break;
				case "minimized":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.minimized, attr);
					break;
				case "showHorizontalScroll":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.showHorizontalScroll, attr);
					break;
				case "showSheetTabs":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.showSheetTabs, attr);
					break;
				case "showVerticalScroll":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.showVerticalScroll, attr);
					break;
				case "tabRatio":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tabRatio, attr);
					break;
				case "visibility":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.visibility, attr);
					break;
				case "different":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.different, attr);
					break;
				// Attributes not mapped to a field are kept with their raw value so a save
				// reproduces them.
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}
			return true;
		}
		#endregion
	}
}
