/*
 * Parses a table definition part into objects. CT_table stores its named attributes in fields and
 * passes its autoFilter and tableColumns children to their own classes, and CT_tableColumns builds
 * one CT_tableColumn for each tableColumn child. Each GetElementData runs in two passes: first
 * every attribute is either stored in a named XlsxBaseAttr field or recorded through
 * LearnAttribute, then each element child is either parsed into a typed object or appended
 * unparsed to the default node list. The node constructors call SetParent before GetElementData,
 * so the parent link exists before any child is parsed. When a GetItem call fails, parsing stops
 * with false and keeps whatever was already read.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// An autoFilter element. ref is kept in reference; every other attribute and child element is
	/// kept so it can be written back.
	/// </summary>
	internal class CT_autoFilter : XlsxBase {
		internal XlsxBaseAttr reference;

		public CT_autoFilter() {
		}
		public CT_autoFilter( XlsxNode node, XlsxBase p )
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
				// ref goes to the macro and every other attribute goes to LearnAttribute. This
				// switch uses break where the sibling classes use continue, but the effect is the
				// same because LearnAttribute runs only in the default branch.
				switch ( attr.sName ) {
					case "ref":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.reference, attr );
						break;
					default:
						this.LearnAttribute( attr.sName, attr.sValue );
						break;
				}
			}
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = nodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! nodeList.GetItem( i , false ) ) {
					return false;
				}
				// Only element children are kept. Text and other node types between them are
				// skipped, so they are not among the children this object holds.
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					this.AppendDefaultNodeList( nodeList.currentItem, null, -1 );
					continue;
				}
			}
			return true;
		}
	}
	/// <summary>
	/// One table column, keeping id and name; other attributes and child elements are preserved.
	/// </summary>
	internal class CT_tableColumn : XlsxBase {
		internal XlsxBaseAttr id;
		internal XlsxBaseAttr name;
		public CT_tableColumn() {
		}
		public CT_tableColumn( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		/// <summary>
		/// This override clears nothing of its own: id and name stay set, and only the base Dispose
		/// runs.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed ) {
				if ( disposing ) {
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
				switch ( attr.sName ) {
					case "id":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref id, attr );
						continue;
					case "name":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref name, attr );
						continue;
					default:
						break;
				}
				// Only attributes other than id and name reach this line, because the two named
				// cases end with continue.
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = nodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! nodeList.GetItem( i , false ) ) {
					return false;
				}
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = nodeList.currentItem;
					this.AppendDefaultNodeList( child, null, -1 );
					continue;
				}
			}
			return true;
		}
	}
	/// <summary>
	/// The tableColumns element. Its count is read as text and is not checked against the number of
	/// tableColumn children.
	/// </summary>
	internal class CT_tableColumns : XlsxBase {
		internal XlsxBaseAttr count;
		public CT_tableColumns() {
		}
		public CT_tableColumns( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed ) {
				if ( disposing ) {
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
				switch ( attr.sName ) {
					case "count":
						// count is stored as the attribute's text, the same way as the named
						// fields in the other classes, and is not parsed into a number here.
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.count, attr );
						break;
					default:
						this.LearnAttribute( attr.sName, attr.sValue );
						break;
				}
			}
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = nodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! nodeList.GetItem( i, false ) ) {
					return false;
				}
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = nodeList.currentItem;
					switch ( child.sName ) {
						// Each tableColumn child becomes a CT_tableColumn through the array macro,
						// with this object as its parent. Any other element falls through to the
						// append below and is kept unparsed.
						case "tableColumn":
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_tableColumn>( child );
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
	}

	/// <summary>
	/// A table definition part: id, names, the ref range, header and totals settings, and its
	/// autoFilter and tableColumns children.
	/// </summary>
	internal class CT_table : XlsxBase {
		internal XlsxBaseAttr id;
		internal XlsxBaseAttr name;
		internal XlsxBaseAttr displayName;
		internal XlsxBaseAttr reference;
		internal XlsxBaseAttr totalsRowShown;
		internal XlsxBaseAttr headerRowCount;
		internal XlsxBaseAttr totalsRowCount;
		/// <summary>
		/// Each of these two fields is filled by GET_ELEMNTDATA_MACRO_CHILD_NODE when its element
		/// is read. It stays null if the part has no such child.
		/// </summary>
		internal CT_autoFilter autoFilter = null;
		internal CT_tableColumns tableColumns = null;

		public CT_table() {
		}
		/// <summary>
		/// p defaults to null, so a table part can be built from its node with no parent object.
		/// </summary>
		public CT_table( XlsxNode node, XlsxBase p = null )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		protected override void Dispose( bool disposing )
		{
			// Only the two child references are dropped here. The attribute fields are left as
			// they are for the base Dispose.
			if ( ! this.disposed ) {
				if ( disposing ) {
					this.autoFilter = null;
					this.tableColumns = null;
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
				// Seven attributes go to named fields. totalsRowShown, headerRowCount and
				// totalsRowCount are kept as text, not parsed into numbers or booleans, so any
				// checks on their values must be done by the code that reads them.
				switch ( attr.sName ) {
					case "id" :
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.id, attr );
						continue;
					case "name":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.name, attr );
						continue;
					case "displayName":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.displayName, attr );
						continue;
					case "ref":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.reference, attr );
						continue;
					case "totalsRowShown":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref totalsRowShown, attr );
						continue;
					case "headerRowCount":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref headerRowCount, attr );
						continue;
					case "totalsRowCount":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref totalsRowCount, attr );
						continue;
					default:
						break;
				}
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = nodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! nodeList.GetItem( i, false ) ) {
					return false;
				}
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = nodeList.currentItem;
					switch ( child.sName ) {
						case "autoFilter":
							// These cases end with continue, so the append after the switch
							// does not run for these children.
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_autoFilter>( ref this.autoFilter, child );
							continue;
						case "tableColumns":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tableColumns>( ref this.tableColumns, child );
							continue;
						default:
							// Unknown elements are appended once, just after the switch.
							break;
						}
					this.AppendDefaultNodeList( child, null, -1 );
					continue;
				}
			}
			return true;
		}
	}
}
