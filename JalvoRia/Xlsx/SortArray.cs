using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Non-generic root of the sorted arrays. It holds SearchMode so that every derived class
    /// (XlsxBase.SearchMode, XlsxBookData's SearchMode, ...) names the same enum.
    /// </summary>
    internal class SortArray : XlsxDisposable
    {
        internal enum SearchMode
        {
            /// <summary>The index of an item that compares equal, or -1.</summary>
            FindOnly,
            /// <summary>The index of the first item not less than the key, or -1 when all are less.</summary>
            FindOfStartPos,
        }
    }

    /// <summary>
    /// Keeps lists ordered by ChildCompare and searches them by halving.
    /// </summary>
    internal class SortArray<T> : SortArray where T : class
    {
        public SortArray()
        {
        }

        /// <summary>Adds child at insertPosition (appended when out of range); returns its index.</summary>
        internal virtual int AddChild(T child, int insertPosition = -1, IList<T> items = null)
        {
            if (items == null) return -1;
            if (insertPosition >= 0 && insertPosition < items.Count)
            {
                items.Insert(insertPosition, child);
                return insertPosition;
            }
            items.Add(child);
            return items.Count - 1;
        }

        /// <summary>Inserts child after the last item that is not greater; returns its index.</summary>
        internal virtual int SortedAddChild(T child, IList<T> items = null)
        {
            if (items == null) return -1;
            int lo = 0, hi = items.Count;
            while (lo < hi)
            {
                int mid = (lo + hi) >> 1;
                if (ChildCompare(items[mid], child) <= 0) lo = mid + 1;
                else hi = mid;
            }
            items.Insert(lo, child);
            return lo;
        }

        /// <summary>Order of two items; the derived lists say what it is.</summary>
        internal virtual int ChildCompare(T item1, T item2)
        {
            return 0;
        }

        internal int BinarySearch(T child, SearchMode searchMode, IList<T> items)
        {
            if (items == null) return -1;
            // lower bound: the first item not less than child
            int lo = 0, hi = items.Count;
            while (lo < hi)
            {
                int mid = (lo + hi) >> 1;
                if (ChildCompare(items[mid], child) < 0) lo = mid + 1;
                else hi = mid;
            }
            if (lo >= items.Count) return -1;
            if (searchMode == SearchMode.FindOfStartPos) return lo;
            return ChildCompare(items[lo], child) == 0 ? lo : -1;
        }
    }
}
