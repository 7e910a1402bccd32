/*
 * XlsxNode is a reusable snapshot of one XmlNode: its name, its type and, on request, its text.
 * XlsxNodeList walks an element's child nodes by index and refills a single shared currentItem on
 * each GetItem call. It can also replace, remove or insert children by name. length is taken once
 * in Attach and is not updated by those edits.
 */
using System;
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Xml ノード情報
	/// </summary>
	public class XlsxNode
	{
		public string sName;
		public string sValue;
		public XmlNodeType nodeType;
		public XmlNode node;

		public XlsxNode()
		{

		}

		/// <summary>
		/// メンバ元データの解放
		/// メンバ変数の初期化
		/// </summary>
		public void Dispose()
		{
			nodeType = XmlNodeType.None;
			node = null;
		}

		/// <summary>
		/// ノードの取得
		/// </summary>
		/// <param name="n"></param>
		/// <param name="needTextValue"></param>
		/// <returns></returns>
		public bool Attach( XmlNode n, bool needTextValue )
		{
			if ( n == null )
			{
				return false;
			}
			// Dispose clears only nodeType and node, so sName is always overwritten but sValue
			// keeps its previous value unless the node is an element and text is requested.
			Dispose();

			sName = n.Name;
			nodeType = n.NodeType;

			if ( needTextValue && nodeType == XmlNodeType.Element )
			{
				// An XmlElement's Value is null, so elements get InnerText, the joined text of all
				// descendants.
				sValue = ( n.Value != null ) ? n.Value : n.InnerText;
			}

			node = n;

			return true;
		}
	}
	

	/// <summary>
	/// Xml ノードリスト情報
	/// </summary>
	public class XlsxNodeList
	{
		public XmlNodeList nodeList;					//XMLノード
		public int length;								//ドキュメント内のノード数
		public XlsxNode currentItem = new XlsxNode();
		protected XmlNode currentNode;
		protected XmlElement baseElement;

		public XlsxNodeList()
		{

		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="node"></param>
		public XlsxNodeList( XmlNode node )
		{
			Attach( node as XmlElement );
		}

		/// <summary>
		/// メンバ元データの解放
		/// メンバ変数の初期化
		/// </summary>
		public void Dispose()
		{
			length = 0;
			nodeList = null;
			currentNode = null;
			baseElement = null;
		}

		/// <summary>
		/// ノードリストの取得
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		public bool Attach( XmlElement node )
		{
			if ( node == null )
			{
				return false;
			}
			Dispose();

			nodeList = node.ChildNodes;
			length = nodeList.Count;
			baseElement = node;

			return true;
		}

		/// <summary>
		/// 指定したインデックス番号のノードを取り出す。
		/// </summary>
		/// <param name="itemNo"></param>
		/// <param name="needTestValue"></param>
		/// <returns></returns>
		public bool GetItem( int itemNo, bool needTestValue = false )
		{
			// An index equal to length passes this check, but XmlNodeList.Item returns null for
			// it, so the call still fails below.
			if ( nodeList == null || length < itemNo )
			{
				return false;
			}

			currentNode = nodeList.Item( itemNo );
			if ( currentNode == null )
			{
				return false;
			}

			if ( currentItem.Attach( currentNode, needTestValue ) == false )
			{
				return false;
			}
			currentItem.node = currentNode;

			return true;
		}

		/// <summary>
		/// 指定したノードの場所を置き換える。
		/// </summary>
		/// <param name="nodeName"></param>
		/// <param name="newElement"></param>
		/// <returns></returns>
		public bool ReplaceChild( string nodeName, XmlElement newElement )
		{
			for ( int pos = 0; pos < length; pos++ )
			{
				if ( GetItem( pos, false ) == false )
				{
					break;
				}
				// Only the first child with a matching name is replaced.
				if ( String.Compare( nodeName, currentItem.sName ) == 0 )
				{
					baseElement.ReplaceChild( newElement, currentNode );
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// 指定したノードを消去する。
		/// </summary>
		/// <param name="nodeName"></param>
		/// <returns></returns>
		public bool RemoveChild( string nodeName )
		{
			if ( nodeName != null )
			{
				for ( int pos = 0; pos < length; pos++ )
				{
					if ( GetItem( pos, false ) == false )
					{
						break;
					}
					if ( String.Compare( nodeName, currentItem.sName ) == 0 )
					{
						baseElement.RemoveChild( currentItem.node );
						return true;
					}
				}
			}
			else
			{
				// A null name removes every child, walking from the end so that the live
				// ChildNodes indices still to be visited stay valid; it returns true even if a
				// lookup fails.
				for ( int pos = length - 1; pos >= 0; pos-- )
				{
					if ( GetItem( pos, false ) == false )
					{
						break;
					}
					baseElement.RemoveChild( currentItem.node );
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// 指定したノードの後ろに、ノードを挿入する。
		/// </summary>
		/// <param name="node"></param>
		/// <param name="insertNodeName"></param>
		/// <param name="afterPos"></param>
		/// <returns></returns>
		public bool AppendChild( XmlElement node, string insertNodeName, bool afterPos )
		{
			if ( insertNodeName == null )
			{
				baseElement.AppendChild( node );
				return true;
			}

			XmlNode nextSib = null;
			for ( int pos = 0; pos < length; pos++ )
			{
				if ( GetItem( pos, false ) == false )
				{
					break;
				}
				// For children a, b, c: name "b" with afterPos inserts before c, and without
				// afterPos it inserts before b. Name "c" with afterPos finds no next sibling, so
				// nothing is inserted and false is returned.
				if ( String.Compare( insertNodeName, currentItem.sName ) == 0 )
				{
					if ( afterPos && GetItem( pos+1, false ) == false )
					{
						break;
					}

					nextSib = currentItem.node;
					break;
				}
			}

			// When no child matches, the node is not inserted at all.
			if ( nextSib == null )
			{
				return false;
			}

			baseElement.InsertBefore( node, nextSib );
			return true;
		}
	}

}
