/*
 * Orders CellIndexInfo entries by column rx, so that cell tables can be binary searched.
 */
using System.Collections;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
	internal class CellIndexComparer : IComparer<CellIndexInfo>
	{
		public int Compare(CellIndexInfo item1,CellIndexInfo item2)
		{
			return item1.rx - item2.rx;
		}
	}
}
