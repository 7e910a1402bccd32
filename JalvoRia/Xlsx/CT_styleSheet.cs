/*
 * Root of the styles part. It reads the known sections (fonts, numFmts, fills, borders,
 * cellStyleXfs, cellXfs, cellStyles, dxfs, colors and tableStyles) into typed fields and keeps any
 * other element in the default node list. cellStyleXfs and cellXfs share the CT_cellXfs type. Root
 * attributes are not inspected here. A failed child fetch ends the loop but still returns true.
 * Only a modified sheet is rewritten, and CreateNumFmts is the only shown way to add a section.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_styleSheet : XlsxBase {
		internal CT_borders borders = null;
		internal CT_cellStyles cellStyles = null;
		internal CT_cellXfs cellStyleXfs = null;
		internal CT_cellXfs cellXfs = null;
		internal CT_colors colors = null;
		internal CT_dxfs dxfs = null;
		internal CT_fills fills = null;
		internal CT_fonts fonts = null;
		internal CT_numFmts numFmts = null;
		internal CT_tableStyles tableStyles = null;
		public CT_styleSheet() {
		}
		public CT_styleSheet( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed ) {
				if ( disposing ) {
					this.borders = null;
					this.cellStyles = null;
					this.cellStyleXfs = null;
					this.cellXfs = null;
					this.colors = null;
					this.dxfs = null;
					this.fills = null;
					this.fonts = null;
					this.numFmts = null;
					this.tableStyles = null;
				}
			}
			base.Dispose( disposing );
		}
		internal override bool GetElementData( XlsxNode node )
		{
			this.SetOriginalNodeName( node );
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			int len = nodeList.length;
			for ( int i = 0 ; i < len ; ++i ) {
				if ( ! nodeList.GetItem( i, false ) ) {
					// break rather than return false, so children read before the failure are kept
					// and the parse still reports success.
					break;
				}
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = nodeList.currentItem;
					switch ( child.sName ) {
						case "fonts":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_fonts>( ref this.fonts, child );
							continue;
						case "numFmts":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_numFmts>( ref this.numFmts, child );
							continue;
						case "fills":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_fills>( ref this.fills, child );
							continue;
						case "borders":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_borders>( ref this.borders, child );
							continue;
						case "cellStyleXfs":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cellXfs>( ref this.cellStyleXfs, child );
							continue;
						case "cellXfs":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cellXfs>( ref this.cellXfs, child );
							continue;
						case "cellStyles":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cellStyles>( ref this.cellStyles, child );
							continue;
						case "dxfs":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_dxfs>( ref this.dxfs, child );
							continue;
						case "colors":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_colors>( ref this.colors, child );
							continue;
						case "tableStyles":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tableStyles>( ref this.tableStyles, child );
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
		internal override bool SetElementData( DOMPARAM domParam, XlsxElement baseElement )
		{
			if ( ! this.modify ) {
				return true;
			}
			XlsxNodeList nodeList = new XlsxNodeList( domParam.root );
			nodeList.RemoveChild( null );
			return this.SetDefaultElementData( domParam, baseElement );
		}
		/// <summary>
		/// Returns null when a numFmts section was parsed, so callers must check the result before
		/// using it.
		/// </summary>
		internal CT_numFmts CreateNumFmts()
		{
			if ( this.numFmts != null ) {
				return null;
			}
			CT_numFmts n = new CT_numFmts();
			n.SetParent( this, "numFmts" );
			// Position 0 places the new section at index 0 of the default node list.
			this.AppendDefaultNodeList( null, n, 0 );
			this.SetModify();
			return n;
		}
	}
}
