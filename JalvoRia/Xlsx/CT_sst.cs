using System;
using System.Collections.Generic;
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// 
	/// </summary>
	internal class XlsxStr
	{
		/// <summary>
		/// One shared string together with the table index assigned to it.
		/// </summary>
		internal string s;
		internal uint orgTblNo;

		public XlsxStr()
		{
		}
	}

	/// <summary>
	/// Maps each string to its table index. mainNodeList is built from the map in index order for
	/// output.
	/// </summary>
	internal class CS_sst : SortArray<XlsxStr>
	{
		internal bool isValid;
		internal List<XlsxStr> mainNodeList = new List<XlsxStr>( 16 * 1024 );
		internal SortedDictionary<string, int> sortedDictionary = new SortedDictionary<string, int>();
		/// <summary>
		/// Indices given out so far: the loaded entries, duplicates and entries without text
		/// included, then the added strings.
		/// </summary>
		internal int tableCount;

		public CS_sst() :  base()
		{
		}

		protected override void Dispose( bool disposing )
		{
			if ( !disposed )
			{
				if ( disposing )
				{
					sortedDictionary.Clear();
					sortedDictionary = null;

					mainNodeList.Clear();
					mainNodeList = null;
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// A null string returns -1. A known string returns its stored index. A new string gets the
		/// next table index, so "a", "b", "a" yields 0, 1, 0.
		/// </summary>
		internal int SearchNo( string s )
		{
			if ( s == null )
			{
				return -1;
			}

			int count = sortedDictionary.Count;
			if ( sortedDictionary.ContainsKey( s ) )
			{
				return sortedDictionary[s];
			}

			count = tableCount++;
			sortedDictionary.Add( s, count );

			return count;
		}

		/// <summary>
		/// The dictionary enumerates in string order, so the list is re-sorted by index. For
		/// example {"a":1, "b":0} becomes b, a.
		/// </summary>
		internal void SetMainNodeList()
		{
			// Built anew on every write, so a part written more than once lists each string once.
			mainNodeList.Clear();
			foreach ( KeyValuePair<string, int> pair in sortedDictionary )
			{
				XlsxStr item = new XlsxStr();
				item.s = pair.Key;
				item.orgTblNo = (uint)pair.Value;
				mainNodeList.Add( item );
			}

			XlsStrComparer comparer = new XlsStrComparer();
			mainNodeList.Sort( comparer );
		}
	}

	internal class XlsStrComparer : IComparer<XlsxStr>
	{
		public int Compare( XlsxStr item1, XlsxStr item2 )
		{
			// The unsigned difference wraps, and the cast restores the sign while indices stay
			// below 2^31. For example 1 - 3 wraps to 4294967294, which casts to -2.
			return (int)( item1.orgTblNo - item2.orgTblNo );
		}
	}


	/// <summary>
	/// sst
	/// </summary>
	internal class CT_sst : XlsxBase
	{
		 /// <summary>sst/@count</summary>
		 internal XlsxBaseAttr count;
		  /// <summary>sst/@uniqueCount</summary>
		 internal XlsxBaseAttr uniqueCount;
		//
		//  appendix
		//
		internal int uniqueCount_difference;
		/// <summary>
		/// Positions in mainNodeList ordered by CT_si_Comparer, that is by text length and then by
		/// CompareTo.
		/// </summary>
		internal List<int> sortedIndex = new List<int>();
		internal CS_sst sst = new CS_sst();


		/// <summary>
		/// コンストラクタ
		/// </summary>
		public CT_sst()
		{
		}

		/// <summary>
		/// XlsxNode 型のデータを呼び出し、CT_sst 型の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="node"></param>
		/// <param name="p"></param>
		public CT_sst( XlsxNode node, XlsxBase p )
		{
			mainNodeList.Capacity = 1024;
			sortedIndex.Capacity = 1024;

			SetParent( p, null );
			GetElementData( node );
		}

		/// <summary>
		/// XmlReader 型のデータを呼び出し、CT_sst 型の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="reader"></param>
		/// <param name="p"></param>
		public CT_sst( XmlReader reader, XlsxBase p )
		{
			mainNodeList.Capacity = 1024;

			SetParent( p, null );
			GetElementData( reader );
		}

		protected override void Dispose( bool disposing )
		{
			if ( !disposed )
			{
				if ( disposing )
				{
					sst.Dispose();
					sst = null;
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
			XlsxAttribute attr;
			for ( i = 0; i < length; i++ )
			{
				if ( !attrs.GetItem( i ) )
				{
					return false;
				}
				attr = attrs.currentItem;
				switch ( attr.sName )
				{
					case "count":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref count, attr );
						break;
					case "uniqueCount":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref uniqueCount, attr );
						break;
					default:
						LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
						break;
				}
			}

			/* ----------------------------------------------- */
			XlsxNodeList nodeList = new XlsxNodeList( (XmlElement)node.node );
			length = nodeList.length;
			int pos;
			for ( pos = 0; pos < length; pos++ )
			{
				if ( !nodeList.GetItem( pos, false ) )
				{
					return false;
				}

				if ( nodeList.currentItem.nodeType == XmlNodeType.Element )
				{
					XlsxNode xmlNode = nodeList.currentItem;
					switch ( xmlNode.sName )
					{
						case "si":
							GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_si>( xmlNode );
							break;
						default:
							AppendDefaultNodeList( xmlNode, null, -1, false );
							break;
					}
				}
			}

			// A missing or non-numeric value parses as 0.
			int _count = 0;
			Int32.TryParse( XlsxBaseAttr.IsValid( count ) ? count.value : null, out _count );
			int _uniqueCount = 0;
			Int32.TryParse( XlsxBaseAttr.IsValid( uniqueCount ) ? uniqueCount.value : null, out _uniqueCount );
			uniqueCount_difference = _count - _uniqueCount;
			if ( uniqueCount_difference < 0 ) { uniqueCount_difference = 0; }

			CreateSortedIndex();

			return true;
		}

		/// <summary>
		/// xml から読み出し
		/// </summary>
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
					switch ( reader.Name )
					{
						case "count":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref this.count, reader );
							break;
						case "uniqueCount":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES( ref uniqueCount, reader );
							break;
						default:
							LearnAttribute( reader.Name, reader.Value, null, false, -1 );
							break;
					}
				}

				reader.MoveToElement();
			}

			if ( reader.IsEmptyElement )
			{
				return true;
			}

			for ( ; ; )
			{
				// This loop runs to the end of the stream, with no EndElement check. The reader is
				// then closed, so the caller cannot keep reading from it.
				if ( !reader.Read() ) { break; }

				if ( reader.NodeType == XmlNodeType.Element )
				{
					switch ( reader.Name )
					{
						case "si":
							GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_si>( reader );
							break;
						default:
							AppendDefaultNodeListXml( reader, null, -1, false );
							break;
					}
				}
			}

			int _count = 0;
			Int32.TryParse( XlsxBaseAttr.IsValid( this.count ) ? this.count.value : null, out _count );
			int _uniqueCount = 0;
			Int32.TryParse( XlsxBaseAttr.IsValid( uniqueCount ) ? uniqueCount.value : null, out _uniqueCount );
			uniqueCount_difference = _count - _uniqueCount;
			if ( uniqueCount_difference < 0 ) { uniqueCount_difference = 0; }

			CreateSortedIndex();

			reader.Close();

			return true;
		}

		/// <summary>
		/// Output the data of the current table to the XML element.
		/// </summary>
		/// <param name="domParam"></param>
		/// <param name="baseElement"></param>
		/// <returns></returns>
		internal override bool SetElementData( DOMPARAM domParam, XlsxElement baseElement )
		{
			// An unmodified table writes nothing, and the loaded DOM is left as it is.
			if ( !modify )
			{
				return true;
			}

			// Strings may live either as child entries or only in the dictionary, depending on the
			// mode, so the larger count is written.
			int number = Math.Max( GetMainChildCount(), sst.tableCount );
			if ( XlsxBaseAttr.IsValid( uniqueCount ) == false )
			{
				uniqueCount = new XlsxBaseAttr();
			}
			uniqueCount.value = number.ToString();
			if ( XlsxBaseAttr.IsValid( count ) == false )
			{
				count = new XlsxBaseAttr();
			}
			count.value = ( number + uniqueCount_difference ).ToString();

			XlsxNodeList oldNode = new XlsxNodeList( domParam.root );
			// All existing children of the root are removed before the tree is regenerated.
			oldNode.RemoveChild( null );

			//
			// Creating a sorted dictionary
			//
			sst.SetMainNodeList();

			//
			// DOM tree generation
			//
			return SetDefaultElementData( domParam, baseElement );
		}

		/// <summary>
		/// Output the data of the current table to the XML element.
		/// </summary>
		/// <param name="entry"></param>
		/// <param name="xml"></param>
		/// <param name="namespaceURI"></param>
		/// <returns></returns>
		internal bool SetElementData( XmlsEntry entry, XlsxXml xml, string namespaceURI )
		{
			if ( !modify )
			{
				return true;
			}

			int number = Math.Max( GetMainChildCount(), sst.tableCount );

			// Missing attributes are created so that both counts are always written.
			if ( XlsxBaseAttr.IsValid( uniqueCount ) == false )
			{
				uniqueCount = new XlsxBaseAttr();
			}
			uniqueCount.value = number.ToString();

			if ( XlsxBaseAttr.IsValid( count ) == false )
			{
				count = new XlsxBaseAttr();
			}
			count.value = ( number + uniqueCount_difference ).ToString();

			//
			// Creating a sorted dictionary
			//
			sst.SetMainNodeList();

			//
			// DOM tree generation
			//
			return SetDefaultElementData( entry, xml, namespaceURI );
		}

		/// <summary>
		/// Return the position of the specified character string
		/// </summary>
		/// <param name="s"></param>
		/// <returns></returns>
		internal int SearchStringNo( string s )
		{
			int count = GetMainChildCount();
			int i;
			CT_si node;
			string key;

			//
			// In the case of no-sort mode (data sort is not required when outputting)
			//
			if ( sst.isValid )
			{
				// The dictionary is filled lazily from the loaded entries. Collapsed entries use
				// vValue. A duplicate text keeps the first index it was seen at.
				if ( sst.tableCount < count )
				{
					for ( i = 0; i < count; i++ )
					{
						node = (CT_si)mainNodeList[i];

						key = null;
						if ( node != null )
						{
							if ( node.vMode > 0 )
							{
								key = node.vValue;
							}
							else if ( node.t != null && node.t.nodeValue != null )
							{
								key = node.t.nodeValue;
							}
						}

						if ( key != null && !sst.sortedDictionary.ContainsKey( key ) )
						{
							sst.sortedDictionary.Add( key, i );
						}
					}
					sst.tableCount = count;
				}

				return sst.SearchNo( s );
			}


			//
			// In the case of the standard mode (sorting should be done at the time of output)
			//
			CT_si si = new CT_si();
			si.t = new CT_t();
			si.t.nodeValue = s;
			int ret = BinarySearch( si );

			/* --------------------------------- */
			/* The specified character string exists.     */
			/* --------------------------------- */
			if ( ret >= 0 )
			{
				CT_si tmp = (CT_si)mainNodeList[ret];
				si = null;
				// The match found is a position in mainNodeList, but the caller receives that
				// entry's own table number.
				return tmp.orgTblNo;
			}

			/* --------------------------------- */
			/* The specified character string does not exist. */
			/* --------------------------------- */
			si.SetParent( this, "si" );
			si.t = si.CreateValue( true );
			si.phoneticPr = si.CreatePhoneticPr();
			si.t.nodeValue = s;

			// Leading or trailing characters from 1 to 32 (such as " ab" or "ab\t") need
			// xml:space="preserve". An empty string has size -1 and skips the check.
			int size = si.t.nodeValue.Length - 1;
			if ( size >= 0 )
			{
				if ( ( s[0] > '\0' && s[0] <= ' ' ) ||
					( s[size] > '\0' && s[size] <= ' ' ) )
				{
					si.t.LearnAttribute( "xml:space", "preserve", null, false, -1 );
				}
			}

			si.phoneticPr.fontId.value = "2";
			// The new entry's number is the child count before it is added.
			si.orgTblNo = count;
			AddChild( si, -1, null );

			return count;
		}

		//------------------------------------------
		//------------------------------------------
		//------------------------------------------
		// base class
		//------------------------------------------
		internal override int ChildCompare( XlsxBase item1, XlsxBase item2 )
		{
			CT_si si1 = (CT_si)item1;
			CT_si si2 = (CT_si)item2;

			if ( si1.t == null || si1.t.nodeValue == null ) { return 1; }
			if ( si2.t == null || si2.t.nodeValue == null ) { return -1; }
			return String.Compare( si1.t.nodeValue, si2.t.nodeValue );
		}

		/// <summary>
		/// Creating Index for Binary Search: the loaded entries' indices, sorted by their text.
		/// </summary>
		private void CreateSortedIndex()
		{
			if ( mainNodeList.Count > 0 )
			{
				for ( int i = 0; i < mainNodeList.Count; i++ )
				{
					sortedIndex.Add( i );
				}
				sortedIndex.Sort( new CT_si_Comparer( mainNodeList, "" ) );
			}
		}

		/// <summary>
		/// Search for the specified string with binary search.
		/// </summary>
		/// <param name="si"></param>
		/// <returns></returns>
		private int BinarySearch( CT_si si )
		{
			int baseCount = sortedIndex.Count;

			// baseCount is passed as the search value. The comparer reads any index at or beyond
			// the list count as the probe text. On a miss, baseCount is inserted at the sorted
			// position, which matches the entry about to be appended only while sortedIndex.Count
			// equals the list count.
			int ret = sortedIndex.BinarySearch( baseCount, new CT_si_Comparer( mainNodeList, si.t.nodeValue ) );
			if ( ret >= 0 )
			{
				return sortedIndex[ret];
			}

			/* --------------------------------- */
			/* If there is no specified value         */
			/* the position to insert is returned. */
			/* --------------------------------- */
			ret = ~ret;
			sortedIndex.Insert( ret, baseCount );
			return -1;
		}
	}

	/// <summary>
	/// Indices inside the list compare that entry's text, with null read as empty. Any other index
	/// stands for the probe text. Shorter strings sort first, so "b" comes before "aa".
	/// </summary>
	internal class CT_si_Comparer : IComparer<int>
	{
		private List<XlsxBase> si;
		private string text;

		internal CT_si_Comparer( List<XlsxBase> items, string s )
		{
			si = items;
			text = s;
		}

		public int Compare( int x, int y )
		{
			int count = si.Count;

			string s1 = text;
			string s2 = text;
			CT_si si2;

			if ( x < count )
			{
				si2 = (CT_si)si[x];
				s1 = ( si2.t != null && si2.t.nodeValue != null ) ? si2.t.nodeValue : string.Empty;
			}

			if ( y < count )
			{
				si2 = (CT_si)si[y];
				s2 = ( si2.t != null && si2.t.nodeValue != null ) ? si2.t.nodeValue : string.Empty;
			}

			int len1 = s1.Length;
			int len2 = s2.Length;

			if ( len1 != len2 )
			{
				return len1 - len2;
			}

			return s1.CompareTo( s2 );
		}
	}
}
