using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Xml アトリビュート情報
	/// </summary>
	public class XlsxAttribute
	{
		public XmlNode node;
		public string sName;
		public string sValue;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public XlsxAttribute()
		{

		}

		/// <summary>
		/// メンバ元データの解放
		/// メンバ変数の初期化
		/// </summary>
		public void Dispose()
		{
			node = null;
		}

		/// <summary>
		/// アトリビュートの取得
		/// </summary>
		/// <param name="n"></param>
		/// <returns></returns>
		public bool Attach( XmlNode n )
		{
			if ( n == null )
			{
				return false;
			}
			Dispose();

			// A node without a name is rejected, leaving node null.
			sName = n.Name;
			if ( sName == null )
			{
				return false;
			}

			sValue = n.Value;
			node = n;

			return true;
		}
	}
	

	/// <summary>
	/// Xml アトリビュートリスト情報
	/// </summary>
	public class XlsxAttributeNodeMap
	{
		public XmlNamedNodeMap nodeMap;					//アトリビュート
		public int length;								//ドキュメント内のノード数
		public XlsxAttribute currentItem = new XlsxAttribute();
		protected XmlNode currentNode;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public XlsxAttributeNodeMap()
		{
		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public XlsxAttributeNodeMap( XmlNode node )
		{
			Attach( node );
		}

		/// <summary>
		/// メンバ元データの解放
		/// メンバ変数の初期化
		/// </summary>
		public void Dispose()
		{
			length = 0;
			nodeMap = null;
			currentNode = null;
		}

		/// <summary>
		/// アトリビュートリストの取得
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		public bool Attach( XmlNode node )
		{
			if ( node == null )
			{
				return false;
			}
			Dispose();

			// Attributes is null for nodes that are not elements. Attach then returns false with
			// length 0, so loops over the map do nothing.
			nodeMap = node.Attributes;
			if ( nodeMap == null )
			{
				return false;
			}
			length = nodeMap.Count;

			return true;
		}

		/// <summary>
		/// 指定したインデックス番号のノードを取り出す。
		/// </summary>
		/// <param name="itemNo"></param>
		/// <returns></returns>
		public bool GetItem( int itemNo )
		{
			// An itemNo equal to length passes this check. Item then returns null, which is
			// rejected below.
			if ( nodeMap == null || length < itemNo )
			{
				return false;
			}

			currentNode = nodeMap.Item( itemNo );
			if ( currentNode == null )
			{
				return false;
			}

			if ( currentItem.Attach( currentNode ) == false )
			{
				return false;
			}
			currentItem.node = currentNode;

			return true;
		}
	}
}
