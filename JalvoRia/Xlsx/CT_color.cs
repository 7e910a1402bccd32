/*
 * Reads spreadsheet style XML elements for colors, fills, gradient stops, protection and a few
 * generic shapes into objects derived from XlsxBase. Each constructor that takes a node sets the
 * parent first and then calls GetElementData. That method walks the attributes, stores recognized
 * names in XlsxBaseAttr fields and hands every other name to LearnAttribute. Types that can hold
 * elements then walk their child elements, building nested objects such as CT_color or CT_stop and
 * passing unknown elements to AppendDefaultNodeList. CT_color also converts between its text
 * attributes and a ColorDefine: TagToKey runs at the end of parsing, and KeyToTag writes
 * ColorDefine back into attributes chosen by bits of validFlgs.
 */
using System;
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// color
	/// </summary>
	internal class CT_rgbColor: XlsxBase
	{
		/// <summary>
		/// Raw attribute text. It stays null when the element has no rgb attribute, because nothing
		/// in this class creates it except the rgb case in GetElementData.
		/// </summary>
		internal XlsxBaseAttr	rgb;		// RGB Color [ Required ]

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_rgbColor() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_rgbColor( XlsxNode node, XlsxBase p ) : base()
		{
			// The parent is assigned before GetElementData runs. The bool returned by
			// GetElementData is ignored here, so a failed attribute read leaves a partly filled
			// object and the caller is not told.
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			// The element name is recorded before any attribute is read, so it is kept even when
			// the attribute loop below returns false early.
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			// Attributes are visited by index. GetItem(n) makes item n available as currentItem,
			// and a false result stops parsing at once with false, keeping the attributes already
			// stored.
			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// Names are matched exactly and with case sensitivity. Every attribute other than
				// rgb, including prefixed ones, goes to LearnAttribute with its raw name and
				// value.
				switch ( attr.sName ) {
				case "rgb":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rgb, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// common
	/// </summary>
	internal class CT_COMMON_has_val_only : XlsxBase
	{
		/// <summary>
		/// Raw text of the val attribute. It stays null when the element does not carry val.
		/// </summary>
		internal XlsxBaseAttr val;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_COMMON_has_val_only() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_COMMON_has_val_only( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// This follows the same pattern as CT_rgbColor, with val as the only recognized
				// name. Everything else goes to LearnAttribute.
				switch ( attr.sName ) {
				case "val":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.val, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// common
	/// </summary>
	internal class CT_COMMON_has_int_only : XlsxBase
	{
		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_COMMON_has_int_only() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_COMMON_has_int_only( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="reader">XmlReader</param>
		/// <param name="p">parent node</param>
		public CT_COMMON_has_int_only( XmlReader reader, XlsxBase p ) : base()
		{
			// The reader overload calls only SetOriginalNodeName on the reader, so no attribute or
			// content of the element is read by this type.
			SetParent( p, null );
			GetElementData( reader );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			// No attributes or children are read, so attributes on such an element never reach
			// LearnAttribute.
			SetOriginalNodeName( node );
			return true;
		}
		#endregion
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="reader">XmlReader</param>
		/// <returns></returns>
		internal override bool GetElementData( XmlReader reader )
		{
			SetOriginalNodeName( reader );
			return true;
		}
		#endregion
	}

	/// <summary>
	/// common
	/// </summary>
	internal class CT_COMMON_HeaderFooter: XlsxBase
	{
		internal int sortOrder;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_COMMON_HeaderFooter() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_COMMON_HeaderFooter( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="reader">XmlReader</param>
		/// <param name="p">parent node</param>
		public CT_COMMON_HeaderFooter( XmlReader reader, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( reader );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// This type keeps no named attribute fields, so every attribute is handed to
				// LearnAttribute unchanged.
				LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
			}
			return true;
		}
		#endregion
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="reader">XmlReader</param>
		/// <returns></returns>
		internal override bool GetElementData( XmlReader reader )
		{
			SetOriginalNodeName( reader );

			// 属性Action
			if ( reader.HasAttributes ) {
				// Attributes are visited by index. MoveToElement afterwards returns the reader to
				// the element itself, so the IsEmptyElement and NodeType checks below refer to the
				// element and not to its last attribute.
				int attrCount = reader.AttributeCount;
				for ( int n=0; n<attrCount; n++ ) {
					reader.MoveToAttribute(n);
					LearnAttribute( reader.Name, reader.Value, null, false, -1 );
				}
				reader.MoveToElement();
			}

			// A self-closing element has no content and no end tag, so the reader is left on the
			// element and nodeValue is not touched.
			if ( reader.IsEmptyElement == true ) {
				return true;
			}

			// The first pass looks at the start element itself, which is neither EndElement nor
			// Text, and Read then advances. Each text node overwrites nodeValue, so the last text
			// before the end tag wins. The loop stops on the first EndElement and leaves the
			// reader on it, or ends when Read returns false. For example, <x>abc</x> sets
			// nodeValue to "abc" and leaves the reader on </x>.
			do {
				if ( (reader.NodeType == XmlNodeType.EndElement) ) {
					break ;
				} else if ( reader.NodeType == XmlNodeType.Text ) {
					this.nodeValue = reader.Value;
				}
			} while ( reader.Read() );
			return true;
		}
		#endregion
	}

	/// <summary>
	/// color
	/// </summary>
	internal class CT_color: XlsxBase
	{
		/// <summary>
		/// These five fields hold the raw attribute text. colorDefine holds the parsed numeric form
		/// that TagToKey produces from them.
		/// </summary>
		internal XlsxBaseAttr _auto;	// Automatic Color [ Optional, Default: false ]
		internal XlsxBaseAttr indexed;	// Indexed Color [ Optional ]
		internal XlsxBaseAttr rgb;		// RGB Color [ Optional ]
		internal XlsxBaseAttr theme;	// Theme Color [ Optional ]
		internal XlsxBaseAttr tint;		// Tint Value [ Optional, Default: 0.0 ]
		/// <summary>
		/// This object is created together with the CT_color, so TagToKey and KeyToTag can call
		/// into it without a null check.
		/// </summary>
		internal ColorDefine colorDefine = new ColorDefine();

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_color() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_color( XlsxNode node, XlsxBase p ) : base()
		{
			// As with the other types, parsing starts after the parent is set. If parsing fails,
			// the result is dropped and TagToKey may not have run.
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// The five recognized names fill their own fields. Any other attribute is passed
				// to LearnAttribute.
				switch ( attr.sName ) {
				case "auto":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this._auto, attr);
					break;
				case "indexed":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.indexed, attr);
					break;
				case "rgb":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rgb, attr);
					break;
				case "theme":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.theme, attr);
					break;
				case "tint":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tint, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			// TagToKey runs only after every attribute has been stored, and only when the loop
			// finished. An early false return skips it, and colorDefine keeps its prior state.
			TagToKey();
			return true;
		}
		#endregion

		// Tag -> Keyへの変換
		#region TagToKey
		internal void TagToKey()
		{
			// indexed and theme go through uint.Parse, so each must be a plain unsigned
			// decimal, or it throws. auto also accepts "true" or "false". rgb is read as hex,
			// for example "FF00FF00". tint uses TryParse and becomes 0.0 if it does not parse.
			if ( XlsxBaseAttr.IsValid( indexed ) == true ) {
				colorDefine.Set_indexed( uint.Parse(indexed.value) );
			}
			if ( XlsxBaseAttr.IsValid( theme ) == true ) {
				colorDefine.Set_theme( uint.Parse(theme.value) );
			}
			if ( XlsxBaseAttr.IsValid( _auto ) == true ) {
				// For example, "true" becomes 1, "false" becomes 0 and "0" becomes 0 through
				// uint.Parse. Any other word, such as "yes", throws FormatException.
				colorDefine.Set_auto( _auto.value == "true" ? 1u : ( _auto.value == "false" ? 0u : uint.Parse(_auto.value) ) );
			}
			if ( XlsxBaseAttr.IsValid( rgb ) == true ) {
				uint rgbValue = XlsxShared.hexToUint( rgb.value );
				colorDefine.Set_rgb( rgbValue );
			}
			if ( XlsxBaseAttr.IsValid( tint ) == true ) {
				double tintValue;
				// NumberStyles.Float with the invariant culture accepts a leading sign, a period
				// as the decimal point and an exponent. For example, "-0.25" and "2.5E-1" both
				// give -0.25 under any current culture.
				double.TryParse( tint.value, NumberStyles.Float, CultureInfo.InvariantCulture, out tintValue );
				colorDefine.Set_tint( tintValue );
			}
		}
		#endregion

		// Key -> Tagへの変換
		#region KeyToTag
		internal void KeyToTag()
		{
			// Bits of validFlgs choose which attributes are written: 1 for indexed, 2 for auto, 4
			// for rgb, 8 for theme and 16 for tint. Each set bit creates the field if it is null,
			// writes its text and passes the field object itself to LearnAttribute. A clear bit
			// leaves the existing attribute untouched and does not remove it.
			if ( (colorDefine.validFlgs & 1u) != 0 ) {
				if ( indexed == null ) {
					indexed = new XlsxBaseAttr();
				}
				// indexed is written as plain decimal text, which matches the uint.Parse that
				// TagToKey uses to read it back.
				indexed.value = colorDefine.indexed.ToString();
				LearnAttribute( "indexed", null, indexed, false, -1 );
			}
			if ( (colorDefine.validFlgs & 2u) != 0 ) {
				if ( _auto == null ) {
					_auto = new XlsxBaseAttr();
				}
				// The auto text is whatever colorDefine._auto.ToString() yields. It is not mapped
				// back to "true" or "false".
				_auto.value = colorDefine._auto.ToString();
				LearnAttribute( "auto", null, _auto, false, -1 );
			}
			if ( (colorDefine.validFlgs & 4u) != 0 ) {
				if ( rgb == null ) { rgb = new XlsxBaseAttr(); }
				// X8 pads to eight uppercase hex digits. For example, 0xFF00FF00 gives "FF00FF00"
				// and 255 gives "000000FF".
				rgb.value = String.Format( "{0:X8}", colorDefine.rgb );
				LearnAttribute( "rgb", null, rgb, false, -1 );
			}
			if ( (colorDefine.validFlgs & 8u) != 0 ) {
				if ( theme == null ) { theme = new XlsxBaseAttr(); }
				theme.value = colorDefine.theme.ToString();
				LearnAttribute( "theme", null, theme, false, -1 );
			}
			if ( (colorDefine.validFlgs & 16u) != 0 ) {
				if ( tint == null ) { tint = new XlsxBaseAttr(); }
				// tint is written with 17 fixed decimals so the value round-trips closely. For
				// example -0.25 becomes "-0.25000000000000000". The output always uses a period
				// as the decimal separator.
				tint.value = String.Format( CultureInfo.InvariantCulture, "{0:f17}", colorDefine.tint );
				LearnAttribute( "tint", null, tint, false, -1 );
			}
		}
		#endregion
	}

	/// <summary>
	/// fills
	/// </summary>
	internal class CT_imageFill : XlsxBase
	{
		internal XlsxBaseAttr imageId;
		internal XlsxBaseAttr texture;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_imageFill() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_imageFill( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				case "imageId":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.imageId, attr);
					break;
				case "texture":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.texture, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// fills
	/// </summary>
	internal class CT_patternFill : XlsxBase
	{
		internal XlsxBaseAttr patternType;
		internal CT_color bgColor;
		internal CT_color fgColor;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_patternFill() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_patternFill( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		/// <summary>
		/// Child color references are dropped only on the first call with disposing true.
		/// base.Dispose runs in every case.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if ( disposed == false ) {
				if ( disposing ) {
					// Dispose managed resources.
					fgColor = null;
					bgColor = null;
				}
			}
			base.Dispose( disposing );
		}

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				case "patternType":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.patternType, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			// node.node is cast to XmlElement, so a node of any other kind throws
			// InvalidCastException here.
			XlsxNodeList myChildNodes = new XlsxNodeList( (System.Xml.XmlElement)node.node );
			int chidCount = myChildNodes.length;

			for ( int n=0; n<chidCount; n++ ) {
				if ( myChildNodes.GetItem( n, false ) == false ) {
					// ERROR
					return false;
				}

				// Only element children are handled. Text, comment and whitespace nodes are
				// skipped without error.
				if ( myChildNodes.currentItem.nodeType == System.Xml.XmlNodeType.Element ) {
					XlsxNode childNode = myChildNodes.currentItem;

					// fgColor and bgColor each fill their own single field. Unknown child elements
					// go to AppendDefaultNodeList.
					switch ( childNode.sName ) {
					case "fgColor":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_color>( ref this.fgColor, childNode );
						break;
					case "bgColor":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_color>( ref this.bgColor, childNode );
						break;
					default:
						AppendDefaultNodeList( childNode );
						break;
					}
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// fills
	/// </summary>
	internal class CT_stop : XlsxBase
	{
		internal XlsxBaseAttr position;

		internal CT_color color;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_stop() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_stop( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			// The color reference is dropped only when disposing on the first call. Base disposal
			// always follows.
			if ( disposed == false ) {
				if ( disposing ) {
					// Dispose managed resources.
					color = null;
				}
			}
			base.Dispose( disposing );
		}

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				switch ( attr.sName ) {
				// position is the only attribute stored in a field. Every other attribute goes to
				// LearnAttribute.
				case "position" :	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.position, attr);	break;

				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			XlsxNodeList myChildNodes = new XlsxNodeList( (System.Xml.XmlElement)node.node );
			int chidCount = myChildNodes.length;

			for ( int n=0; n<chidCount; n++ ) {
				if ( myChildNodes.GetItem( n, false ) == false ) {
					// ERROR
					return false;
				}

				if ( myChildNodes.currentItem.nodeType == System.Xml.XmlNodeType.Element ) {
					XlsxNode childNode = myChildNodes.currentItem;

					switch ( childNode.sName ) {
					case "color":
						// Each color element is handled by the array form of the child macro, with
						// one call per element found.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_color>( childNode );
						break;
					default:
						AppendDefaultNodeList( childNode );
						break;
					}
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// fills
	/// </summary>
	internal class CT_gradientFill : XlsxBase
	{
		internal XlsxBaseAttr bottom;
		internal XlsxBaseAttr degree;
		internal XlsxBaseAttr left;
		internal XlsxBaseAttr right;
		internal XlsxBaseAttr top;
		internal XlsxBaseAttr type;

		internal CT_stop stop;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_gradientFill() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_gradientFill( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			// The stop reference is dropped only when disposing on the first call. Base disposal
			// always follows.
			if ( disposed == false ) {
				if ( disposing ) {
					// Dispose managed resources.
					stop = null;
				}
			}
			base.Dispose( disposing );
		}

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// The six recognized gradient attributes each fill their own field, whatever order
				// they appear in. Any other name goes to LearnAttribute.
				switch ( attr.sName ) {
				case "top":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.top, attr);
					break;
				case "left":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.left, attr);
					break;
				case "right":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.right, attr);
					break;
				case "bottom":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bottom, attr);
					break;
				case "type":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.type, attr);
					break;
				case "degree":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.degree, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}

			XlsxNodeList myChildNodes = new XlsxNodeList( (System.Xml.XmlElement)node.node );
			int chidCount = myChildNodes.length;

			for ( int n=0; n<chidCount; n++ ) {
				if ( myChildNodes.GetItem( n, false ) == false ) {
					// ERROR
					return false;
				}

				if ( myChildNodes.currentItem.nodeType == System.Xml.XmlNodeType.Element ) {
					XlsxNode childNode = myChildNodes.currentItem;

					switch ( childNode.sName ) {
					case "stop":
						// Each stop element is handled by the array form of the child macro, in
						// document order.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_stop>( childNode );
						break;
					default:
						AppendDefaultNodeList( childNode );
						break;
					}
				}
			}
			return true;
		}
		#endregion
	}

	/// <summary>
	/// Protection_
	/// </summary>
	internal class CT_protection : XlsxBase
	{
		internal XlsxBaseAttr hidden;
		internal XlsxBaseAttr locked;

		#region Constructors
		/// <summary>
		/// constructor
		/// </summary>
		public CT_protection() : base()
		{
		}
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="node">base node</param>
		/// <param name="p">parent node</param>
		public CT_protection( XlsxNode node, XlsxBase p ) : base()
		{
			SetParent( p, null );
			GetElementData( node );
		}
		#endregion

		// 属性の取得
		#region GetElementData
		/// <summary>
		/// node内のデータを変数に読み込みます。
		/// </summary>
		/// <param name="node">XlsxNode</param>
		/// <returns></returns>
		internal override bool GetElementData( XlsxNode node )
		{
			SetOriginalNodeName( node );

			XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap( node.node );
			int length = nodeMap.length;

			for ( int n=0; n<length; n++ ) {
				if ( nodeMap.GetItem(n) == false ) {
					// ERROR
					return false;
				}
				XlsxAttribute attr = nodeMap.currentItem;
				// hidden and locked are stored as raw text with no parsing to bool. Any other
				// attribute goes to LearnAttribute.
				switch ( attr.sName ) {
				case "hidden":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.hidden, attr);
					break;
				case "locked":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.locked, attr);
					break;
				default:
					LearnAttribute( attr.sName, attr.sValue, null, false, -1 );
					break;
				}
			}
			return true;
		}
		#endregion
	}
}
