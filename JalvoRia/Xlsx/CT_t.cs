/*
 * A text element that can be built either from a DOM node or from a streaming XmlReader. The node
 * path reads only attributes. The reader path also consumes the element's content and stores its
 * text in nodeValue.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_t : XlsxBase {
		public CT_t() {
		}
		public CT_t( XlsxNode node, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( node );
		}
		public CT_t( XmlReader reader, XlsxBase p )
		{
			this.SetParent( p );
			this.GetElementData( reader );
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
			return true;
		}
		/// <summary>
		/// The reader must be positioned on the start element. On return it rests on the first end
		/// element it meets, or still on the element itself when that element is empty.
		/// </summary>
		internal override bool GetElementData( XmlReader reader )
		{
			this.SetOriginalNodeName( reader );
			if ( reader.HasAttributes ) {
				int attrsLen = reader.AttributeCount;
				for ( int i = 0 ; i < attrsLen ; ++i ) {
					reader.MoveToAttribute( i );
					this.LearnAttribute( reader.Name, reader.Value );
				}
				// Moving back to the element is needed so that IsEmptyElement below refers to the
				// element and not to its last attribute.
				reader.MoveToElement();
			}
			// An empty element has no end tag, so reading on would consume nodes that belong to
			// the siblings.
			if ( reader.IsEmptyElement )
				return true;
			while ( reader.Read() ) {
				if ( reader.NodeType == XmlNodeType.EndElement ) {
					break;
				}
				// Only Text nodes are stored, and each one overwrites the previous one, so the
				// last text run is kept. Other node types are skipped.
				if ( reader.NodeType == XmlNodeType.Text ) {
					this.nodeValue = reader.Value;
					continue;
				}
			}
			return true;
		}
	}
}
