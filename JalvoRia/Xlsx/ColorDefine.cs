/*
 * Holds one colour as optional parts (palette index, auto, RGB, theme, tint) plus a bit mask of
 * which parts were set. The setters store a value and raise its bit, Compare orders colours by the
 * mask and then by value, and CopyTo overwrites an existing instance.
 */
using System;

namespace JalvoRia.Xlsx
{
	//XfsRecord内部クラス
	////////////////////////////////////////////////////

	//色関連
	//
	internal class ColorDefine
	{
		public ColorDefine()
		{
		}

		/// <summary>
		/// Bit mask of the DEF_CorderValid_* flags below; each setter raises exactly one bit.
		/// </summary>
		internal uint validFlgs;
		internal uint indexed;//uint,xlspと整合性とるためuint
		internal bool _auto;
		internal uint rgb;
		internal uint theme;//uint,xlspと整合性とるためuint
		internal double tint;

		internal const int DEF_CorderValid_indexed = (1 << 0);
		internal const int DEF_CorderValid_auto = (1 << 1);
		internal const int DEF_CorderValid_rgb = (1 << 2);
		internal const int DEF_CorderValid_theme = (1 << 3);
		internal const int DEF_CorderValid_tint = (1 << 4);

		internal void Set_indexed(uint param)
		{
			validFlgs |= DEF_CorderValid_indexed;
			indexed = param;
		}

		internal void Set_rgb(uint param)
		{
			validFlgs |= DEF_CorderValid_rgb;
			rgb = param;
		}

		internal void Set_tint(Double param)
		{
			validFlgs |= DEF_CorderValid_tint;
			tint = param;
		}

		internal void Set_theme(uint param)
		{
			validFlgs |= DEF_CorderValid_theme;
			theme = param;
		}

		internal void Set_auto(uint param)
		{
			validFlgs |= DEF_CorderValid_auto;
			// Any nonzero value counts as true, so 1 and 255 both give true.
			_auto = (param != 0) ? true : false;
		}

		/// <summary>
		/// Returns 0 for the same colour, else -1 or 1 by the first field that differs, so sorted
		/// tables searched by colour find their entries.
		/// </summary>
		internal static int Compare(ColorDefine item1, ColorDefine item2)
		{
			// The mask is compared first, so the same RGB with tint 0 also set (mask 4|16 = 20)
			// sorts after it without tint (mask 4) and never compares equal.
			if ((item1.validFlgs - item2.validFlgs) != 0)
			{
				return item1.validFlgs < item2.validFlgs ? -1 : 1;
			}
			if ((item1.indexed - item2.indexed) != 0)
			{
				return item1.indexed < item2.indexed ? -1 : 1;
			}
			if ((item1.rgb - item2.rgb) != 0)
			{
				return item1.rgb < item2.rgb ? -1 : 1;
			}
			if ((item1.theme - item2.theme) != 0)
			{
				return item1.theme < item2.theme ? -1 : 1;
			}
			if ((item1.tint - item2.tint) != 0)
			{
				return item1.tint < item2.tint ? -1 : 1;
			}
			return 0;
		}

		internal void CopyTo(ref ColorDefine s)
		{
			// A null target is left as it is rather than allocated, so the caller has to pass an
			// existing instance.
			if ((s == null))
			{
				return;
			}
			s._auto = _auto;
			s.indexed = indexed;
			s.rgb = rgb;
			s.theme = theme;
			s.tint = tint;
			s.validFlgs = validFlgs;
		}
	}
}
