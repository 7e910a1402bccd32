/*
 * Holds one shared-string entry (si), parsed either from a DOM node or from an XmlReader. Both
 * parse paths record its attributes. They put a t or phoneticPr child into its field, put r and
 * rPh children into the default child list and also into deleteTable, and put any other element
 * only into the default list. The XmlReader path can also reduce a plain entry to the v fields and
 * drop its children. CreateValue and CreatePhoneticPr build the two children when a new entry is
 * made.
 */
using System;
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// sst/si
	/// </summary>
	internal class CT_si : XlsxBase
	{
		/// <summary>sst/si/t</summary>
		internal CT_t t;
		/// <summary>sst/si/phoneticPr</summary>
		internal CT_phoneticPr phoneticPr;
		/// <summary>sst/si/r</summary>
		/// <summary>sst/si/rPh</summary>
		internal XlsxDeleteTable deleteTable;

		/* Original number of sst element table. */
		internal int orgTblNo = -1;

		/// <summary>
		/// Set by the XmlReader path to 1 when the reduced t had no attributes, or to 2 when it
		/// carried only xml:space="preserve". It stays 0 when no reduction happened, and
		/// CT_sst.SearchStringNo reads vValue instead of t only when this is above 0.
		/// </summary>
		internal byte vMode;
		/// <summary>
		/// Text of the reduced t, kept after t itself is set to null.
		/// </summary>
		internal string vValue;
		/// <summary>
		/// fontId of the reduced phoneticPr, parsed as an integer; a value that does not parse
		/// leaves 0.
		/// </summary>
		internal int vParam;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public CT_si()
		{

		}

		/// <summary>
		/// XlsxNode 型のデータを呼び出し、CT_si 型の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="node"></param>
		/// <param name="p"></param>
		public CT_si( XlsxNode node, XlsxBase p )
		{
			// The parent is attached before parsing starts.
			SetParent( p, null );
			GetElementData( node );
		}

		/// <summary>
		/// XmlReader 型のデータを呼び出し、CT_si 型の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="reader"></param>
		/// <param name="p"></param>
		public CT_si( XmlReader reader, XlsxBase p )
		{
			SetParent( p, null );
			GetElementData( reader );
		}

		protected override void Dispose( bool disposing )
		{
			if ( !disposed )
			{
				if ( disposing )
				{
					phoneticPr = null;
					t = null;

					// deleteTable holds the r and rPh children collected during parsing; only it
					// is disposed here, while t and phoneticPr are just dropped.
					if ( deleteTable != null ) { deleteTable.Dispose(); }
					deleteTable = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Duplicate the XML node elements to the destination table.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap( node.node );
			int length = attrs.length;
			int i;
			for ( i = 0; i < length; i++ )
			{
				if ( !attrs.GetItem( i ) )
				{
					return false;
				}
				LearnAttribute( attrs.currentItem.sName, attrs.currentItem.sValue, null, false, -1 );
			}


			/* ----------------------------------------------- */
			XlsxNodeList nodeList = new XlsxNodeList( (XmlElement)node.node );
			length = nodeList.length;
			for ( int pos = 0; pos < length; pos++ )
			{
				// Passing true makes XlsxNode.Attach fill sValue with the element's text.
				if ( !nodeList.GetItem( pos, true ) )
				{
					return false;
				}

				if ( nodeList.currentItem.nodeType == XmlNodeType.Element )
				{
					XlsxNode xmlNode = nodeList.currentItem;
					switch ( xmlNode.sName )
					{
						case "t":
							GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_t>( ref t, xmlNode );
							break;
						case "phoneticPr":
							GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_phoneticPr>( ref phoneticPr, xmlNode );
							break;
						default:
							if ( String.Compare( xmlNode.sName, "r" ) == 0 )
							{
								// The table is created lazily, so an entry with no r or rPh child
								// keeps deleteTable null.
								if ( deleteTable == null ) { deleteTable = new XlsxDeleteTable(); }

								CT_r d = new CT_r( xmlNode, this );
								AppendDefaultNodeList( xmlNode, d, -1, false );
								// The run stays in the default child list, but its own nodeValue
								// is blanked.
								d.nodeValue = "";
								deleteTable.Add( d );
							}
							else if ( String.Compare( xmlNode.sName, "rPh" ) == 0 )
							{
								if ( deleteTable == null ) { deleteTable = new XlsxDeleteTable(); }

								CT_rPh d = new CT_rPh( xmlNode, this );
								AppendDefaultNodeList( xmlNode, d, -1, false );
								d.nodeValue = "";
								deleteTable.Add( d );
							}
							else
							{
								AppendDefaultNodeList( xmlNode, null, -1, false );
							}
							break;
					}
				}
			}

			return true;
		}

		internal override bool GetElementData( XmlReader reader )
		{
			SetOriginalNodeName( reader );
			int count;
			int i;

			if ( reader.HasAttributes )
			{
				count = reader.AttributeCount;
				for ( i = 0; i < count; i++ )
				{
					reader.MoveToAttribute( i );
					LearnAttribute( reader.Name, reader.Value, null, false, -1 );
				}

				reader.MoveToElement();
			}

			if ( reader.IsEmptyElement )
			{
				return true;
			}

			for ( ; ; )
			{
				if ( !reader.Read() ) { break; }
				// The loop ends at end of input or at the first EndElement the reader lands on.
				if ( reader.NodeType == XmlNodeType.EndElement ) { break; }

				if ( reader.NodeType == XmlNodeType.Element )
				{
					switch ( reader.Name )
					{
						case "t":
							GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_t>( ref t, reader );
							break;
						case "phoneticPr":
							GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_phoneticPr>( ref phoneticPr, reader );
							break;
						default:
							if ( String.Compare( reader.Name, "r" ) == 0 )
							{
								if ( deleteTable == null ) { deleteTable = new XlsxDeleteTable(); }

								CT_r d = new CT_r( reader, this );
								AppendDefaultNodeListXml( reader, d, -1, false );
								d.nodeValue = "";
								deleteTable.Add( d );
							}
							else if ( String.Compare( reader.Name, "rPh" ) == 0 )
							{
								if ( deleteTable == null ) { deleteTable = new XlsxDeleteTable(); }

								CT_rPh d = new CT_rPh( reader, this );
								AppendDefaultNodeListXml( reader, d, -1, false );
								d.nodeValue = "";
								deleteTable.Add( d );
							}
							else
							{
								AppendDefaultNodeListXml( reader, null, -1, false );
							}
							break;
					}
				}
			}

			//
			// superscript or subscript check
			//
			if ( childNodeList.Count != 2 ) { return true; }
			// Only an entry whose two children are exactly one t and one phoneticPr gets past this
			// point.
			if ( t == null || phoneticPr == null ) { return true; }

			if ( phoneticPr.childNodeList.Count != 0 ) { return true; }
			if ( phoneticPr.attributeList.Count != 1 ) { return true; }
			if ( XlsxBaseAttr.IsValid( phoneticPr.fontId ) == false ) { return true; }
			// The single attribute must be a valid fontId with a non-empty value, for example
			// fontId="1".
			if ( phoneticPr.fontId.value.Length < 1 ) { return true; }

			count = t.attributeList.Count;
			// t with two or more attributes, or with one attribute other than
			// xml:space="preserve", keeps the full form.
			if ( count > 1 ) { return true; }
			if ( count == 1 )
			{
				XlsxBaseAttr attr = t.attributeList[0];
				if ( attr.name == null || attr.value == null ) { return true; }
				if ( String.Compare( attr.name, "xml:space" ) != 0 ) { return true; }
				if ( String.Compare( attr.value, "preserve" ) != 0 ) { return true; }
				vMode = 2;
			}
			else
			{
				vMode = 1;
			}

			// For <si><t>abc</t><phoneticPr fontId="1"/></si> this gives vMode 1, vValue "abc" and
			// vParam 1, after which the entry has no children and t and phoneticPr are null.
			vValue = t.nodeValue;
			Int32.TryParse( phoneticPr.fontId.value, out vParam );
			childNodeList.Clear();
			t = null;
			phoneticPr = null;

			return true;
		}

		/// <summary>
		/// Create a t element.
		/// </summary>
		/// <param name="appendDefaultList"></param>
		internal CT_t CreateValue( bool appendDefaultList )
		{
			// With appendDefaultList false the new t is only linked as the t field and parent;
			// with true it also joins the default child list and the entry is marked modified.
			CT_t n = new CT_t();
			n.SetParent( this, "t" );
			t = n;

			if ( appendDefaultList )
			{
				AppendDefaultNodeList( null, n, -1, false );
				SetModify();
			}
			return n;
		}

		internal CT_phoneticPr CreatePhoneticPr()
		{
			CT_phoneticPr n = new CT_phoneticPr();
			// The fontId attribute object is created empty and registered with a null value;
			// CT_sst.SearchStringNo sets its value to "2" afterwards.
			n.fontId = new XlsxBaseAttr();

			n.SetParent( this, "phoneticPr" );
			phoneticPr = n;

			AppendDefaultNodeList( null, n, -1, false );

			n.LearnAttribute( "fontId", null, n.fontId, false, -1 );

			SetModify();
			return n;
		}
	}
}
