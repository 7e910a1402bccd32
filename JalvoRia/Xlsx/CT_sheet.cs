/*
 * Reads the workbook element, its sheets list and each sheet entry into XlsxBase objects, and also
 * creates and looks up sheet entries. CT_workbook stores its name attribute and routes known child
 * elements into typed fields. CT_sheets collects its sheet children and then scans them for the
 * highest numeric sheetId. CT_sheet turns its sheetId text into internalSheetId. CreateSheet
 * builds a new entry with empty attributes, and SelectId finds an entry by its r:id value.
 */
using System;


namespace JalvoRia.Xlsx
{
	/// <summary>
	/// sheets_sheet_
	/// </summary>
	internal class CT_sheet : XlsxBase
	{
		internal XlsxBaseAttr name; // ST_Xstring (Sheet Name) [ Required ]
		internal XlsxBaseAttr sheetId; // ST_SheetId (Sheet ID) [ Required ]
		internal XlsxBaseAttr state; // ST_SheetState (Visible State) [ Optional, Default: visible ]
		internal XlsxBaseAttr type; // ST_RelationshipId (Sheet Type) [ Optional, Default: sheet ]
		internal XlsxBaseAttr r_id; // ST_RelationshipId (Relationship to Part) [ Optional ]
		/// <summary>
		/// This is -1 until GetElementData parses sheetId. It stays -1 when the text is null or
		/// empty, and also for objects built with the parameterless constructor, such as those from
		/// CreateSheet.
		/// </summary>
		internal int internalSheetId = -1;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_sheet() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_sheet( XlsxNode node, XlsxBase p ) : base()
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
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				case "name" :		GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.name, attr );	break;
				case "sheetId":		GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.sheetId, attr ); break;
				case "state" :		GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.state, attr ); break;
				case "type" :		GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.type, attr ); break;
				// The relationship attribute is matched by its prefixed name "r:id", so the same
				// attribute under a different prefix would go to LearnAttribute instead.
				case "r:id" :		GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.r_id, attr ); break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			// For example, "3" gives 3. int.Parse throws FormatException for text such as "3a" and
			// OverflowException for values above int.MaxValue.
			this.internalSheetId = (!String.IsNullOrEmpty(this.sheetId.value)) ? int.Parse(this.sheetId.value) : -1;
			return true;
		}
		#endregion
	}

	/// <summary>
	/// sheets
	/// </summary>
	internal class CT_sheets : XlsxBase
	{
		internal int maxSheetId;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_sheets() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_sheets( XlsxNode node, XlsxBase p ) : base()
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
			SetOriginalNodeName( node );

			// <sheets>内を展開するのだが属性は存在しないので<node>内を展開する
			XlsxNodeList myChildNodes = new XlsxNodeList( (System.Xml.XmlElement)node.node );
			int chidCount = myChildNodes.length;

			for ( int n=0; n<chidCount; n++ ) {
				if ( myChildNodes.GetItem( n, false ) == false ) {
					// ERROR
					return false;
				}

				if ( myChildNodes.currentItem.nodeType == System.Xml.XmlNodeType.Element ) {
					XlsxNode childNode = myChildNodes.currentItem;

					switch ( childNode.sName ) {
					case "sheet":
						// Each sheet child goes through the array form of the macro. The scan
						// below reads these entries back from mainNodeList.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sheet>( childNode );
						break;
					default:
						AppendDefaultNodeList( childNode );
						break;
					}
				}
			}

			this.maxSheetId = 0;
			// Entries counted by GetMainChildCount are cast to CT_sheet, so mainNodeList must hold
			// only CT_sheet objects, or the cast throws InvalidCastException.
			int childCount = GetMainChildCount();
			for ( int i=0; i<childCount; i++ ) {
				CT_sheet sheetPr = (CT_sheet)mainNodeList[i];
				int sheetId = 0;

				// A sheetId that fails to parse gives 0, and the maximum starts at 0, so
				// unparsable, zero and negative ids never raise it. For example, ids "1", "x" and
				// "3" give a maxSheetId of 3.
				int.TryParse( sheetPr.sheetId.value, out sheetId );

				if ( this.maxSheetId < sheetId ) {
					this.maxSheetId = sheetId;
				}
			}
			return true;
		}
		#endregion

		/// <summary>
		/// Builds a sheet entry with all five attributes present but empty. maxSheetId is not
		/// updated here, and internalSheetId stays -1.
		/// </summary>
		internal CT_sheet CreateSheet( bool appendList )
		{
			CT_sheet childNode = new CT_sheet();
			childNode.sheetId = new XlsxBaseAttr();
			childNode.name = new XlsxBaseAttr();
			childNode.state = new XlsxBaseAttr();
			childNode.type = new XlsxBaseAttr();
			childNode.r_id = new XlsxBaseAttr();

			// The parent and the element name "sheet" are set before the attributes are
			// registered.
			childNode.SetParent( this, "sheet" );

			childNode.sheetId.value = "";
			childNode.name.value = "";
			childNode.state.value = "";
			childNode.type.value = "";
			childNode.r_id.value = "";

			// Attributes are registered in this fixed order, with the field objects themselves, so
			// later changes to their values go through the same objects.
			childNode.LearnAttribute( "name", null, childNode.name, false, -1 );
			childNode.LearnAttribute( "sheetId", null, childNode.sheetId, false, -1 );
			childNode.LearnAttribute( "state", null, childNode.state, false, -1 );
			childNode.LearnAttribute( "type", null, childNode.type, false, -1 );
			childNode.LearnAttribute( "r:id", null, childNode.r_id, false, -1 );

			// When appendList is false, the entry has this object as parent but is not added to
			// its children.
			if ( appendList ) {
				AddChild( childNode, -1 );
			}

			// SetModify runs whether or not the entry was appended.
			SetModify();
			return childNode;
		}

		/// <summary>
		/// This is a linear search that returns the first entry whose r:id equals Id, with index
		/// set to its position. Null entries and entries with a null r:id value are skipped.
		/// </summary>
		internal CT_sheet SelectId( string Id, ref int index )
		{
			int childCount = GetMainChildCount();

			for ( int i=0; i<childCount; i++ ) {
				CT_sheet sheetPr = (CT_sheet)mainNodeList[i];
				if ( sheetPr != null && sheetPr.r_id.value != null ) {
					// String.Compare here is case-sensitive and uses the current culture.
					if ( String.Compare( sheetPr.r_id.value, Id ) == 0 ) {
						index = i;
						return sheetPr;
					}
				}
			}
			// When nothing matches, null is returned and index keeps the value the caller passed
			// in.
			return null;
		}
	}

	/// <summary>
	/// Workbook_
	/// </summary>
	internal class CT_workbook : XlsxBase
	{
		internal XlsxBaseAttr name;
		internal CT_bookViews bookViews; // Workbook Views
		internal CT_calcPr calcPr; // Calculation Settings
		internal CT_definedNames definedNames; // Defined Names
		internal CT_fileVersion fileVersion; // File Version Information Saved in Current Session
		internal CT_sheets sheets; // Sheets in This Workbook
		internal CT_workbookPr workbookPr; // Workbook Properties
		/// <summary>
		/// Neither this field nor xlsxBookData is assigned by GetElementData.
		/// </summary>
		internal CT_Relationships workbookRelationships;
		internal XlsxBookData xlsxBookData;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_workbook() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_workbook( XlsxNode node, XlsxBase p = null ) : base()
		{
			// p defaults to null, so a workbook can be built from a node without a parent.
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			if ( disposed == false ) {
				if ( disposing ) {
					// Dispose managed resources.
					bookViews = null;
					calcPr = null;
					definedNames = null;
					workbookPr = null;
					fileVersion = null;
					sheets = null;
					workbookRelationships = null;
				}
			}
			base.Dispose( disposing );
		}

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				case "name" :	GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.name, attr );	break;

				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			XlsxNodeList myChildNodes = new XlsxNodeList( (System.Xml.XmlElement)node.node );
			int chidCount = myChildNodes.length;

			for ( int n=0; n<chidCount; n++ ) {
				if ( myChildNodes.GetItem( n, false ) == false ) {
					// ERROR
					return false;
				}

				if ( myChildNodes.currentItem.nodeType == System.Xml.XmlNodeType.Element ) {
					XlsxNode childNode = myChildNodes.currentItem;

					// Each known child element fills its own field. Any other element goes to
					// AppendDefaultNodeList.
					switch ( childNode.sName ) {
					case "sheets":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sheets>( ref this.sheets, childNode );
						break;
					case "bookViews":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_bookViews>( ref this.bookViews, childNode );
						break;
					case "calcPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_calcPr>( ref this.calcPr, childNode );
						break;
					case "definedNames":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_definedNames>( ref this.definedNames, childNode );
						break;
					case "workbookPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_workbookPr>( ref this.workbookPr, childNode );
						break;
					case "fileVersion":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_fileVersion>( ref this.fileVersion, childNode );
						break;
					default:
						AppendDefaultNodeList( childNode );
						break;
					}
				}
			}
			return true;
		}
		#endregion
	}
}
