/*
 * Holds plain data for border, font and fill style definitions, each carrying one or more
 * ColorDefine values. Each type has a CopyTo that copies field by field into an existing target
 * and returns without doing anything when the target is null. Nested parts are copied by calling
 * their own CopyTo with the target's matching field. BorderDefine can also be built from a packed
 * line-style number.
 */
using System;


namespace JalvoRia.Xlsx
{
	/// <summary>
	/// 罫線定義管理
	/// </summary>
	internal class BorderDefine
	{
		internal int		styleNo;// 罫線ナンバー
		internal ColorDefine col = new ColorDefine();

		/// <summary>
		/// The low four bits give the line style and bits 8 to 15 give the color index. For
		/// example, 0x0302 gives style 2 and color index 3.
		/// </summary>
		internal static BorderDefine ConvertOldLineStyle( uint lineStyle )
		{
			BorderDefine border = new BorderDefine();

			uint lineMode = lineStyle & 0x0f;
			uint colIndex = lineStyle >> 8;
			colIndex &= 0xff;

			// A style of 0 is raised to 1. For example, 0x0000 gives style 1 with color index 64.
			if ( lineMode <= 0 ) {
				lineMode = 1;
			}

			// A color index of 0 or above 64 is replaced by 64. For example, 0x4105 has color
			// index 65, which becomes 64.
			if ( colIndex <= 0 || colIndex > 64 ) {
				colIndex = 64;
			}

			border.styleNo = (int)lineMode;
			border.col.Set_indexed( colIndex );

			return border;
		}

		/// <summary>
		/// The target is filled in place and never replaced, and a null target is left as it is.
		/// </summary>
		internal void CopyTo( ref BorderDefine s )
		{
			if ( s == null ) {
				return ;
			}

			col.CopyTo( ref s.col );
			s.styleNo = styleNo;
		}
	}

	/// <summary>
	/// 罫線定義情報キー
	/// </summary>
	internal class BorderKey
	{
		internal const int DEF_BorderIndex_left			= 0;
		internal const int DEF_BorderIndex_right			= 1;
		internal const int DEF_BorderIndex_top			= 2;
		internal const int DEF_BorderIndex_bottom		= 3;
		internal const int DEF_BorderIndex_diagonal		= 4;
		internal const int DEF_BorderIndex_vertical		= 5;
		internal const int DEF_BorderIndex_horizontal	= 6;
		internal const int DEF_BorderIndex_Count			= 7;
		internal uint	diagonal;	// 斜線
		/// <summary>
		/// Slots are addressed by the DEF_BorderIndex constants above, 0 for left through 6 for
		/// horizontal.
		/// </summary>
		internal BorderDefine[] pos = new BorderDefine[DEF_BorderIndex_Count];

		public BorderKey()
		{
			// Every slot is filled so that CopyTo can call pos[i] without checking for null.
			for ( int i=0; i<DEF_BorderIndex_Count; i++ ) {
				pos[i] = new BorderDefine();
			}
		}

		internal void CopyTo( ref BorderKey s )
		{
			if ( s == null ) {
				return ;
			}

			s.diagonal = diagonal;
			for ( int i=0; i<DEF_BorderIndex_Count; i++ ) {
				// A null slot in the target stays null, because BorderDefine.CopyTo returns early
				// for a null target.
				pos[i].CopyTo(ref s.pos[i]);
			}
		}
	}

	/// <summary>
	/// 基本フォント定義情報
	/// </summary>
	internal class FontDefine
	{
		internal int b; // "1"
		internal int charset; // "1"
		internal int condense; // "0"
		internal int extend; // "0"
		internal int family; // "2"
		internal int i; // "1"
		internal int outline; // "0"
		internal int scheme; // "none"
		internal int shadow; // "0"
		internal int strike; // "0"
		internal double sz; // "11"
		internal int u; // "none"
		internal int vertAlign; // "subscript"

		internal ColorDefine	col = new ColorDefine();

		internal void CopyTo( ref FontDefine s )
		{
			if ( s == null ) {
				return ;
			}

			s.b = b;
			s.charset = charset;
			s.condense = condense;
			s.extend = extend;
			s.family = family;
			s.i = i;
			s.outline = outline;
			s.scheme = scheme;
			s.shadow = shadow;
			s.strike = strike;
			s.sz = sz;
			s.u = u;
			s.vertAlign = vertAlign;

			// The target's ColorDefine instance is filled through ColorDefine.CopyTo.
			col.CopyTo( ref s.col );
		}
	}

	/// <summary>
	/// フォント
	/// </summary>
	internal class FontKey
	{
		internal string name; // "Calibri"

		internal FontDefine attr = new FontDefine();

		internal void CopyTo( ref FontKey s )
		{
			if ( s == null ) {
				return ;
			}

			// The font attributes are copied through FontDefine.CopyTo, and the name reference is
			// then assigned.
			attr.CopyTo( ref s.attr );
			s.name = name;
		}
	}

	/// <summary>
	/// 塗りつぶし定義情報
	/// </summary>
	internal class FillDefine
	{
		internal int patternType; // ST_PatternType (Pattern Type) [ Optional,
		internal int gradientFillType; // グラデーションタイプ
		internal int imageId;


		internal ColorDefine	fgcol = new ColorDefine(); // 前景色
		internal ColorDefine	bgcol = new ColorDefine(); // 背景色

		internal int texture;
		internal double	left;
		internal double	right;
		internal double	top;
		internal double	bottom;
		internal double	degree;

		internal void CopyTo( ref FillDefine s )
		{
			if ( s == null ) {
				return ;
			}

			// Both colors are copied into the target's own instances.
			bgcol.CopyTo( ref s.bgcol );
			s.bottom = bottom;
			s.degree = degree;
			fgcol.CopyTo( ref s.fgcol );
			s.gradientFillType = gradientFillType;
			s.imageId = imageId;
			s.left = left;
			s.patternType = patternType;
			s.right = right;
			s.texture = texture;
			s.top = top;
		}
	}

	/// <summary>
	/// Fill定義情報キー
	/// </summary>
	internal class FillKey
	{
		internal FillDefine attr = new FillDefine();

		internal void CopyTo( ref FillKey s )
		{
			if ( s == null ) {
				return ;
			}

			// All fill data lives in attr, so copying attr copies the whole key.
			attr.CopyTo( ref s.attr );
		}
	}
}
