/*
 * Parses and edits the content-types part of a package. That part is a Types root holding Default
 * children keyed by file extension and Override children keyed by part name, each with a content
 * type. CT_Types walks its element children. Override elements go into the main child array,
 * Default elements become CT_Default entries in the default node list and are also recorded in
 * deleteTable, and any other element is kept as a plain default-list entry. Recognised attributes
 * land in typed fields; all others are kept through LearnAttribute so they survive a rewrite. The
 * Create methods add entries and mark the tree modified, and only a modified tree is written back
 * by SetElementData.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// One Default entry. Extension and ContentType go into typed fields, and every other attribute
	/// is learned generically.
	/// </summary>
	internal class CT_Default : XlsxBase {
		internal XlsxBaseAttr extension;
		internal XlsxBaseAttr contentType;
		public CT_Default() {
		}
		public CT_Default( XlsxNode node, XlsxBase p )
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
				// A failed fetch aborts the parse with false, leaving any attributes read so far
				// in place.
				if ( ! attrMap.GetItem( i ) ) {
					return false;
				}
				XlsxAttribute attr = attrMap.currentItem;
				switch ( attr.sName ) {
					case "Extension":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref extension, attr );
						// continue skips the LearnAttribute call below, so a recognised attribute
						// is not stored a second time as a generic one.
						continue;
					case "ContentType":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref contentType, attr );
						continue;
					default:
						break;
				}
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			return true;
		}
	}
	/// <summary>
	/// One Override entry, parsed the same way as CT_Default but keyed by PartName instead of
	/// Extension.
	/// </summary>
	internal class CT_Override : XlsxBase {
		internal XlsxBaseAttr partName;
		internal XlsxBaseAttr contentType;
		public CT_Override() {
		}
		public CT_Override( XlsxNode node, XlsxBase p )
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
					case "PartName":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref partName, attr );
						continue;
					case "ContentType":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref contentType, attr );
						continue;
					default:
						break;
				}
				this.LearnAttribute( attr.sName, attr.sValue );
			}
			return true;
		}
	}
	internal class CT_Types : XlsxBase {
		/// <summary>
		/// Receives every CT_Default built here, both the parsed ones and those made by
		/// CreateDefault.
		/// </summary>
		internal XlsxDeleteTable deleteTable = new XlsxDeleteTable();
		public CT_Types() {
		}
		public CT_Types( XlsxNode node, XlsxBase p = null )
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
				this.LearnAttribute( attrMap.currentItem.sName, attrMap.currentItem.sValue );
			}
			// attrsLen is reused here to hold the child count.
			XlsxNodeList nodeList = new XlsxNodeList( (System.Xml.XmlElement)( node.node ) );
			attrsLen = nodeList.length;
			for ( int i = 0 ; i < attrsLen ; ++i ) {
				if ( ! nodeList.GetItem( i, false ) ) {
					return false;
				}
				if ( nodeList.currentItem.nodeType == XmlNodeType.Element ) {
					XlsxNode child = nodeList.currentItem;
					CT_Default tok;
					switch ( child.sName ) {
						case "Override":
							// SearchOverrideName casts every main-list entry to CT_Override, so
							// only Override elements may go into the main child array.
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_Override>( child );
							break;
						case "Default" :
							tok = new CT_Default( child, this );
							this.AppendDefaultNodeList( child, tok, -1);
							this.deleteTable.Add( tok );
							break;
						default:
							// Unrecognised elements are kept with no typed object, so the as-cast
							// in CreateDefault skips them.
							this.AppendDefaultNodeList( child, null, -1 );
							break;
						}
					continue;
				}
			}
			return true;
		}
		internal override bool SetElementData( DOMPARAM domParam, XlsxElement baseElement )
		{
			// An unmodified tree is left as it was read. The same rule holds in the other
			// SetElementData overrides in this document except CT_property's.
			if ( ! this.modify ) {
				return true;
			}
			XlsxNodeList nodeList = new XlsxNodeList( domParam.root );
			nodeList.RemoveChild( null );
			return this.SetDefaultElementData( domParam, baseElement );
		}
		/// <summary>
		/// Creates a new Override every time. No existing entry with the same part name is looked
		/// up, so two calls add two entries.
		/// </summary>
		internal CT_Override CreateOverride( string partName, string contentType )
		{
			CT_Override tok = new CT_Override();
			tok.SetParent( this, "Override" );
			tok.partName = new XlsxBaseAttr();
			tok.contentType = new XlsxBaseAttr();
			tok.partName.value = partName;
			tok.contentType.value = contentType;
			// The attributes are registered together with their typed fields, so later changes to
			// value are what gets written.
			tok.LearnAttribute( "PartName", null, tok.partName, true );
			tok.LearnAttribute( "ContentType", null, tok.contentType, true );
			AddChild( tok, -1 );
			SetModify();
			return ( tok );
		}
		internal CT_Override CreateOverrideOfficedocument( string partName, string contentType )
		{
			// For example, the suffix ".spreadsheetml.sheet+xml" yields
			// "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet+xml", so callers
			// must pass the leading separator themselves.
			return ( this.CreateOverride( partName, string.Format( "application/vnd.openxmlformats-officedocument{0}", contentType ) ) );
		}
		internal CT_Default CreateDefault( string extension, string contentType, bool replaceMode )
		{
			// In replace mode, the first Default whose extension matches exactly (case-sensitive)
			// gets its content type overwritten and is returned. Otherwise, and always when
			// replaceMode is false, a new Default is appended even if the extension already
			// exists.
			if ( replaceMode ) {
				// Walks every child in the default node list. An item that is not a Default, or
				// has no extension, is skipped.
				int len = childNodeList.Count;
				for ( int i = 0 ; i < len ; ++i ) {
					XlsxBase tok = childNodeList[i];
					// When an entry carries a customClass, that object is the one tested as a
					// CT_Default.
					if ( tok != null && tok.customClass != null )
						tok = tok.customClass;
					CT_Default d = tok as CT_Default;
					if ( d == null || ! XlsxBaseAttr.IsValid( d.extension ) )
						continue;
					if ( string.Compare( d.extension.value, extension ) == 0 ) {
						d.contentType.value = contentType;
						d.SetModify();
						return d;
					}
				}
			}
			CT_Default r = new CT_Default();
			r.extension = new XlsxBaseAttr();
			r.contentType = new XlsxBaseAttr();
			r.SetParent( this, "Default" );
			r.extension.value = extension;
			r.contentType.value = contentType;
			// Written as "Extension", the same name that parsing recognises.
			r.LearnAttribute( "Extension", null, r.extension, true );
			r.LearnAttribute( "ContentType", null, r.contentType, true );
			AppendDefaultNodeList( null, r, -1 );
			this.deleteTable.Add( r );
			r.SetModify();
			return r;
		}
		/// <summary>
		/// partName must not be empty, since its first character is read. index is written only on
		/// a match and is left unchanged when null is returned.
		/// </summary>
		internal CT_Override SearchOverrideName( string partName, ref int index )
		{
			// This lets a name without the leading slash match a stored one that has it. For a
			// stored "/xl/workbook.xml" and a query "xl/workbook.xml", currentPart is 1 and the
			// stored value is compared from index 1 over 15 characters, which gives 0.
			int currentPart = ( partName[0] == '/' ) ? 0 : 1;
			int mainLen = GetMainChildCount( );
			for ( int i = 0 ; i < mainLen ; ++i ) {
				CT_Override operands = ( CT_Override )mainNodeList[i];
				if ( operands != null && XlsxBaseAttr.IsValid( operands.partName ) ) {
					if ( string.Compare( operands.partName.value, currentPart, partName, 0, operands.partName.value.Length - currentPart ) == 0 ) {
						index = i;
						return ( operands );
					}
				}
			}
			return ( null );
		}
	}
}
