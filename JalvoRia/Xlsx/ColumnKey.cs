/*
 * Holds a column's min, max, style and width, each starting at -1, plus a delete flag.
 */
namespace JalvoRia.Xlsx
{
	///
	/// table sort の時に、sortキーを作る
	///
	internal class ColumnKey
	{
		internal	int			max = -1;
		internal bool deleteThisData = false;
		internal	int			min = -1;
		internal	int			style = -1;

		internal	double		width = -1;
	}
}
