/*
 * Keys for cell alignment and protection settings, held as plain int fields. Each class's Compare
 * orders two keys field by field and stops at the first difference. CopyTo writes every field into
 * an existing instance and leaves a null target untouched.
 */
namespace JalvoRia .Xlsx  
{
	//XfsRecord内部クラス
	////////////////////////////////////////////////////

	//アライメント定義
	//
	internal class AlignmentKey
	{
		//Aleignment属性
		internal int horizontal;//int,整合性取れないので
		internal int indent;
		internal int justifyLastLine;
		internal int mergeCell;
		internal int readingOrder;
		internal int relativeIndent;
		internal int shrinkToFit;
		internal int textRotation;
		internal int vertical;//int,整合性取れないので
		internal int wrapText;

		/// <summary>
		/// Returns the raw difference of the first unequal field in declaration order, not just -1
		/// or 1. For example, horizontal 2 against 5 gives -3, and later fields are not read.
		/// </summary>
		internal static int Compare(AlignmentKey item1, AlignmentKey item2)
		{
			int rsl = 0;

			if ((rsl = item1.horizontal - item2.horizontal) != 0) return rsl;
			if ((rsl = item1.indent - item2.indent) != 0) return rsl;
			if ((rsl = item1.justifyLastLine - item2.justifyLastLine) != 0) return rsl;
			if ((rsl = item1.mergeCell - item2.mergeCell) != 0) return rsl;
			if ((rsl = item1.readingOrder - item2.readingOrder) != 0) return rsl;
			if ((rsl = item1.relativeIndent - item2.relativeIndent) != 0) return rsl;
			if ((rsl = item1.shrinkToFit - item2.shrinkToFit) != 0) return rsl;
			if ((rsl = item1.textRotation - item2.textRotation) != 0) return rsl;
			if ((rsl = item1.vertical - item2.vertical) != 0) return rsl;
			if ((rsl = item1.wrapText - item2.wrapText) != 0) return rsl;

			// Reached only when every field matched, so rsl is 0 here.
			return rsl;
		}

		internal void CopyTo(ref AlignmentKey s)
		{
			if ((s == null))
			{
				return;
			}
			s.horizontal = horizontal;
			s.indent = indent;
			s.justifyLastLine = justifyLastLine;
			s.mergeCell = mergeCell;
			s.readingOrder = readingOrder;
			s.relativeIndent = relativeIndent;
			s.shrinkToFit = shrinkToFit;
			s.textRotation = textRotation;
			s.vertical = vertical;
			s.wrapText = wrapText;
		}
	}

	//プロテクト定義
	//
	internal class ProtectionKey
	{
		//Protection属性
		internal int locked;
		internal int hidden;
		internal int valid;

		/// <summary>
		/// Uses the same raw-difference ordering as AlignmentKey.Compare, checking locked, then
		/// hidden, then valid. Locked 1 against 0 returns 1 whatever the other two hold.
		/// </summary>
		internal static int Compare(ProtectionKey item1, ProtectionKey item2)
		{
			int rsl = 0;
			if ((rsl = item1.locked - item2.locked) != 0) return rsl;
			if ((rsl = item1.hidden - item2.hidden) != 0) return rsl;
			if ((rsl = item1.valid - item2.valid) != 0) return rsl;

			return rsl;
		}

		internal void CopyTo(ref ProtectionKey s)
		{
			if ((s == null))
			{
				return;
			}

			s.locked = locked;
			s.hidden = hidden;
			s.valid = valid;
		}
	}

}
