using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// XML 要素生成用パラメータ
	/// </summary>
	internal class DOMPARAM
	{
		internal XmlDocument document;
		internal XmlElement root;
		internal string namespaceURI;

		public DOMPARAM()
		{

		}
	}

	/// <summary>
	/// XML 要素情報
	/// </summary>
	internal class XlsxElement
	{
		public XmlElement element;

		public XlsxElement()
		{

		}

		/// <summary>
		/// メンバ元データの解放
		/// メンバ変数の初期化
		/// </summary>
		public void Dispose()
		{
			element = null;
		}

		/// <summary>
		/// XMLの形式でドキュメントを作る。
		/// </summary>
		/// <param name="domParam"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		internal bool Create( DOMPARAM domParam, string name )
		{
			return Create( domParam.document, name, domParam.namespaceURI );
		}

		/// <summary>
		/// XMLの形式でドキュメントを作る。
		/// </summary>
		/// <param name="document"></param>
		/// <param name="name"></param>
		/// <param name="namespaceURI"></param>
		/// <returns></returns>
		internal bool Create( XmlDocument document, string name, string namespaceURI )
		{
			// The old element is dropped first. A null name or a failed creation therefore leaves
			// element null rather than the previous element.
			Dispose();

			if ( name == null )
			{
				// A null name reports success but creates no element. Callers must check element
				// themselves.
				return true;
			}

			/* ---------------------------------------------------------- */
			//
			// create new element
			//     CreateNode(xmlNodeType, name, namespaceURI)
			//
			//         xmlNodeType: element       : name, namespaceuri must be valid
			//                      text          : name must be #text
			//                      cdata         : name must be #cdata-section
			//                      processing    : name must be valid
			//                      xmldeclaration: name must be xml, namespaceuri ignored
			//                      whitespace    : name must be #whitespace
			//                      significant   : name must be #significant-whitespace
			//                      entityreference: valid
			//
			if ( name.Length > 1 && name[0] == 'a' && name[1] == ':' )
			{
				namespaceURI = "http://schemas.openxmlformats.org/drawingml/2006/main";
			}
			if ( name.Length > 1 && name[0] == 'c' && name[1] == ':' )
			{
				namespaceURI = "http://schemas.openxmlformats.org/drawingml/2006/chart";
			}
			if ( name.Length > 2 && name[0] == 'v' && name[1] == 't' && name[2] == ':' )
			{
				namespaceURI = "http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes";
			}

			element = (XmlElement)document.CreateNode( XmlNodeType.Element, name, namespaceURI );
			if ( element == null )
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// 指定された属性情報を要素に追加する。
		/// </summary>
		/// <param name="attrName"></param>
		/// <param name="attrValue"></param>
		/// <returns></returns>
		internal bool AppendAttribute( string attrName, string attrValue )
		{
			// A null or empty value is not written and returns false. Use the int overload to
			// write a number such as 0.
			if ( element == null || attrName == null || string.IsNullOrEmpty( attrValue ) == true )
			{
				return false;
			}
			element.SetAttribute( attrName, attrValue );
			return true;
		}

		/// <summary>
		/// 指定された属性情報を要素に追加する。
		/// </summary>
		/// <param name="attrName"></param>
		/// <param name="iValue"></param>
		/// <returns></returns>
		internal bool AppendAttribute( string attrName, int iValue )
		{
			if ( element == null || attrName == null )
			{
				return false;
			}
			element.SetAttribute( attrName, iValue.ToString() );
			return true;
		}

		/// <summary>
		/// 指定された子要素を要素に追加する。
		/// </summary>
		/// <param name="baseElement"></param>
		/// <param name="refNode"></param>
		/// <returns></returns>
		internal bool AppendBeforeNode( XmlElement baseElement, XmlNode refNode )
		{
			if ( baseElement == null )
			{
				return false;
			}
			if ( element == null )
			{
				return false;
			}
			if ( refNode == null )
			{
				return false;
			}
			// refNode must already be a child of baseElement, or XmlNode.InsertBefore throws.
			baseElement.InsertBefore( element, refNode );
			return true;
		}

		/// <summary>
		/// 指定された子要素を要素に追加する。
		/// </summary>
		/// <param name="childElement"></param>
		/// <returns></returns>
		internal bool AppendChild( XmlElement childElement )
		{
			if ( childElement == null )
			{
				return false;
			}
			if ( element == null )
			{
				return false;
			}
			element.AppendChild( childElement );
			return true;
		}

		/// <summary>
		/// 指定された文字列情報を要素に追加する。
		/// </summary>
		/// <param name="document"></param>
		/// <param name="s"></param>
		/// <returns></returns>
		internal bool AppendText( XmlDocument document, string s )
		{
			if ( s == null )
			{
				return false;
			}
			if ( document == null )
			{
				return false;
			}
			if ( element == null )
			{
				return false;
			}

			XmlText node = null;
			node = document.CreateTextNode( s );
			if ( node == null )
			{
				return false;
			}

			element.AppendChild( node );
			return true;
		}
	}
}
