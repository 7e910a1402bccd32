/*
 * Models the calculation chain, a list of c entries that each name a cell by A1 reference and a
 * sheet number i, where an entry without i takes the previous entry's number. CT_calcChain parses
 * the entries into its main child list. The first SearchCalcChain call fills in the inherited
 * sheet numbers, tags each entry with its list position and builds searchTable, kept sorted by
 * sheet, row and column through ChildCompare. Lookups then find, mark deleted or append entries.
 * SetElementData drops deleted entries, refills the main list in sorted order and writes i only
 * where the sheet number changes.
 */
using System.Xml;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
	internal class CT_c2 : XlsxBase {
		internal XlsxBaseAttr a;
		internal XlsxBaseAttr i;
		internal XlsxBaseAttr l;
		internal XlsxBaseAttr r;
		internal XlsxBaseAttr s;
		internal XlsxBaseAttr t;

		/// <summary>
		/// Set by SearchCalcChain in delete mode. The entry stays in the main list until
		/// SetElementData removes it.
		/// </summary>
		internal bool deleted = false;
		internal CT_c formulaCell = null;
		/// <summary>
		/// ry and rx are filled from r by A1toXY during parsing, or set directly for search keys.
		/// </summary>
		internal int ry;
		internal int rx;
		/// <summary>
		/// Holds 0 when i is absent or fails to parse. The first SearchCalcChain call overwrites a
		/// 0 with the preceding entry's sheet number.
		/// </summary>
		internal int internali;

		/// <summary>
		/// Stays -1 until SearchCalcChain numbers the entry, and is reset to -1 when the entry is
		/// deleted.
		/// </summary>
		internal int orgTblNo = -1;

		public CT_c2() {
		}
		public CT_c2( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
	
		internal override bool GetElementData( XlsxNode node )
		{
			this.SetOriginalNodeName( node );
			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap( node.node );
			int attrsLen = attrMap.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! attrMap.GetItem( i ) ) {
					return false;
				}
				XlsxAttribute attr = attrMap.currentItem;
				switch ( attr.sName ) {
					case "r":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref r, attr );
						continue;
					case "s":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref s, attr );
						continue;
					case "a":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref a, attr );
						continue;
					case "i":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.i, attr );
						continue;
					case "l":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref l, attr );
						continue;
					case "t":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref t, attr );
						continue;
					default:
						break;
				}
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			// tNo receives a third result from A1toXY that is not kept.
			int tNo = 0;
			if ( XlsxBaseAttr.IsValid( this.r ) ) {
				XlsxShared.A1toXY( r.value, ref rx, ref ry, ref tNo );
			}
			if ( XlsxBaseAttr.IsValid( this.i ) ) {
				int.TryParse( i.value, out internali );
			}
			return true;
		}
	}
	internal class CT_calcChain : XlsxBase {
		/// <summary>
		/// Stays false until the first SearchCalcChain call builds searchTable. Nothing shown sets
		/// it back to false.
		/// </summary>
		internal bool sorted = false;
		internal List<XlsxBase> searchTable = new List<XlsxBase>();
		public CT_calcChain() {
		}
		public CT_calcChain( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed ) {
				if ( disposing ) {
					this.searchTable.Clear();
					this.searchTable = null;
				}
			}
			base.Dispose( disposing );
		}

		internal override bool GetElementData( XlsxNode node )
		{
			this.SetOriginalNodeName( node );
			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap( node.node );
			int attrsLen = attrMap.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! attrMap.GetItem( i ) ) {
					return false;
				}
				XlsxAttribute attr = attrMap.currentItem;
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			XlsxNodeList childNodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = childNodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! childNodeList.GetItem( i , false) ) {
					return false;
				}
				if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = childNodeList.currentItem;
					switch ( child.sName ) {
						case "c":
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_c2>( child );
							continue;
						default:
							break;
						}
					this.AppendDefaultNodeList( child, null, -1 );
					continue;
				}
			}
			return true;
		}

		internal override bool SetElementData(  DOMPARAM domParam, XlsxElement baseElement )
		{
			if ( ! this.modify ) {
				return true;
			}
			XlsxNodeList nodeList = new XlsxNodeList( domParam.root );
			nodeList.RemoveChild( null );
			// Removing at i and then decrementing both i and len revisits the same index, so the
			// entry that shifted into it is also checked.
			int len = GetMainChildCount( );
			for ( int i = 0 ; i < len ; ++i ) {
				CT_c2 c = ( CT_c2 )( this.mainNodeList[i] );
				if ( c.deleted ) {
					c = null;
					this.mainNodeList.RemoveAt( i );
					--i;
					--len;
					continue;
				}
			}
			// Requires searchTable to have been built by SearchCalcChain and to hold exactly the
			// len surviving entries, since searchTable[i] is read for each i below len.
			int pInternali = 0;
			for ( int i = 0 ; i < len ; ++i ) {
				CT_c2 c = ( CT_c2 )( this.searchTable[i] );
				this.mainNodeList[i] = c;
				bool findN = c.i != null;
				// For sheets 1, 1, 2, pInternali starts at 0. The first entry is written with
				// i="1", the second has its i emptied because it repeats 1, and the third gets
				// i="2".
				if ( pInternali != c.internali ) {
					if ( c.i == null ) {
						c.i = new XlsxBaseAttr();
					}
					c.i.value = c.internali.ToString();
					if ( ! findN )
						c.LearnAttribute( "i", null, c.i );
				} else {
					if ( findN )
						c.i.value = "";
				}
				pInternali = c.internali;
				// Every entry with a valid s has that value emptied before writing.
				if ( XlsxBaseAttr.IsValid( c.s ) ) {
					c.s.value = "";
				}
			}
			return this.SetDefaultElementData( domParam, baseElement );
		}
		/// <summary>
		/// Returns the original list position of the matching entry, -1 when sheetIndex is below 1,
		/// or the new entry's position len after appending. In delete mode the returned value is
		/// -1, because orgTblNo is reset before it is returned.
		/// </summary>
		internal int SearchCalcChain( int sx, int sy, int sheetIndex, bool deleteMode, CT_c entryCell )
		{
			int len = GetMainChildCount( );
			if ( ! sorted ) {
				int pInternali = 0;
				// Inheritance example: entries with i of 3, none, none and 4 end up with sheet
				// numbers 3, 3, 3 and 4. Leading entries without i keep 0.
				for ( int i = 0 ; i < len ; ++i ) {
					CT_c2 c = ( CT_c2 )( this.mainNodeList[i] );
					c.orgTblNo = i;	// マークしていないと、挿入と削除をしたときにどこが削除したか分からない
					if ( c.internali != 0 ) {
						pInternali = c.internali;
					} else {
						c.internali = pInternali;
					}
					SortedAddChild( c, this.searchTable );
				}
				sorted = true;
			}
			// The sheet check comes after sorting, so even a rejected call builds searchTable.
			if ( sheetIndex < 1 ) {
				return ( -1 );
			}
			CT_c2 key = new CT_c2();
			key.rx = sx;
			key.ry = sy;
			key.internali = sheetIndex;
			int insertPosition = BinarySearch( key, XlsxBase.SearchMode.FindOnly, this.searchTable );
			if ( insertPosition >= 0 ) {
				CT_c2 c = ( CT_c2 )( this.searchTable[insertPosition] );
				if ( deleteMode ) {
					c.deleted = true;
					c.orgTblNo = -1;
					// Only searchTable loses the entry here. The orgTblNo values of later entries
					// are not shifted.
					this.searchTable.RemoveAt( insertPosition );
					this.SetModify();
				}
				if ( entryCell != null ) {
					c.formulaCell = entryCell;
				}
				return ( c.orgTblNo );
			}
			
			// No match was found, so a new entry is appended with r built from the coordinates and
			// i always written explicitly.
			key = new CT_c2();
			key.r = new XlsxBaseAttr();
			key.i = new XlsxBaseAttr();
			key.SetParent( this, "c" );
			key.rx = sx;
			key.ry = sy;
			key.internali = sheetIndex;
			key.r.value = new XlsxShared.Cells( key.rx, key.ry ).GetName( );
			key.i.value = sheetIndex.ToString();
			key.orgTblNo = len;
			key.LearnAttribute( "r", null, key.r );
			key.LearnAttribute( "i", null, key.i );
			if ( entryCell != null ) {
				key.formulaCell = entryCell;
			}
			this.SetModify();
			this.AddChild( key, -1 );
			SortedAddChild( key, this.searchTable );
			return ( len );
		}
		/// <summary>
		/// Orders entries by sheet number first, then row, then column, which is the order
		/// BinarySearch and SortedAddChild rely on.
		/// </summary>
		internal override int ChildCompare( XlsxBase item1, XlsxBase item2 )
		{
			CT_c2 c1 = (CT_c2)item1;
			CT_c2 c2 = ( CT_c2 )item2;
			int v = c1.internali - c2.internali;
			if ( v != 0 ) {
				return ( v );
			}
			v = c1.ry - c2.ry;
			if ( v != 0 ) {
				return ( v );
			}
			return ( c1.rx - c2.rx );
		}
	}
}
