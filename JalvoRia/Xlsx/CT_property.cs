/*
 * Models a custom-properties part: a Properties root holding property elements with fmtid, pid,
 * name and linkTarget attributes and a typed value child whose element name starts with "vt:".
 * CT_property copies the first such child's element name and text into tag and txt when parsing.
 * When the property is modified, it writes tag and txt back onto that child. SetData replaces both
 * and marks the property modified. CT_Properties puts property children into its child array and
 * keeps every other element generically.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_vt : XlsxBase {
		public CT_vt() {
		}
		public CT_vt( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
	}
	internal class CT_property : XlsxBase {
		internal XlsxBaseAttr fmtid;
		internal XlsxBaseAttr pid;
		internal XlsxBaseAttr name;
		internal XlsxBaseAttr linkTarget;
		internal CT_vt vt = null;
		/// <summary>
		/// Element name of the value child, such as "vt:lpwstr". tag and txt stay null when the
		/// first child is not a vt: element.
		/// </summary>
		internal string tag;
		internal string txt;
		public CT_property() {
		}
		public CT_property( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed ) {
				if ( disposing ) {
					this.vt = null;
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
					case "fmtid":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.fmtid, attr );
						continue;
					case "pid":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.pid, attr );
						continue;
					case "name":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.name, attr );
						continue;
					case "linkTarget":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.linkTarget, attr );
						continue;
					default:
						break;
				}
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			XlsxNodeList childNodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = childNodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! childNodeList.GetItem( i, true ) ) {
					return false;
				}
				if ( childNodeList.currentItem.nodeType == XmlNodeType.Element ) {
					this.AppendDefaultNodeList( childNodeList.currentItem, null, -1 );
				}
			}
		
			// Only the first child is examined, and only if its name begins with "vt:" under a
			// case-sensitive comparison.
			if ( ( this.childNodeList.Count > 0 ) ) {
				XlsxBase child = ( XlsxBase )( this.childNodeList[0] );
				if ( string.Compare( child.nodeName, 0, "vt:", 0, 3 ) == 0 ) {
					this.tag = child.nodeName;
					this.txt = child.nodeValue;
				}
			}
			return true;
		}
		internal override bool SetElementData( DOMPARAM domParam, XlsxElement baseElement )
		{
			// Unlike the other writers here, an unmodified property is still written through
			// SetDefaultElementData.
			if ( ! this.modify ) {
				return this.SetDefaultElementData( domParam, baseElement );
			}
			// Only an existing first child is updated. With no child, values from SetData are not
			// placed anywhere in the output.
			if ( this.childNodeList.Count > 0 ) {
				XlsxBase w = this.childNodeList[0];
				if ( w != null ) {
					w.nodeName = this.tag;
					w.nodeValue = this.txt;
				}
			}
			return this.SetDefaultElementData( domParam, baseElement );
		}
		internal bool SetData( string data, string t ) {
			string tag = "vt:lpwstr";
			// A null or empty t falls back to "vt:lpwstr".
			if ( ! string.IsNullOrEmpty( t ) ) {
				tag = t;
			}
			this.tag = tag;
			this.txt = data;
			this.SetModify();
			return true;
		}
	}
	internal class CT_Properties : XlsxBase {
		public CT_Properties() {
		}
		public CT_Properties(  XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		internal override bool GetElementData(  XlsxNode node )
		{
			this.SetOriginalNodeName( node );
			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap( node.node );
			int attrsLen = attrMap.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! attrMap.GetItem( i ) ) {
					return false;
				}
				this.LearnAttribute( attrMap.currentItem.sName, attrMap.currentItem.sValue );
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
						case "property":
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_property>( child );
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
			if ( !this.modify ) {
				return true;
			}
			XlsxNodeList nodeList = new XlsxNodeList( domParam.root );
			nodeList.RemoveChild( null );
			return this.SetDefaultElementData( domParam, baseElement );
		}
	}
}
