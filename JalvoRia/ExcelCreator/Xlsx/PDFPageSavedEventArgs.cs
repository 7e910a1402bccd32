using System;

namespace JalvoRia.ExcelCreator.Xlsx
{
	/// <summary>
	/// Provides data for the PDFPageSaved event.
	/// </summary>
	public class PDFPageSavedEventArgs : EventArgs
	{
		/// <summary>
		/// Both counts are stored exactly as passed, with no range check against each other.
		/// </summary>
		private readonly int pageNumber;
		private readonly int totalPage;
		/// <summary>
		/// Only this field is mutable, so the event's receiver can set it to true and the raiser
		/// can read it after the handler returns; nothing here resets it once set.
		/// </summary>
		private bool stop;

		/// <summary>
		/// Initializes a new instance of the PDFPageSavedEventArgs class.
		/// </summary>
		/// <param name="_pageNumber">The current Page number.</param>
		/// <param name="_totalPage">The total pages of pdf document.</param>
		public PDFPageSavedEventArgs(int _pageNumber, int _totalPage)
		{
			pageNumber = _pageNumber;
			totalPage = _totalPage;
		}

		/// <summary>
		/// Gets the current Page number.
		/// </summary>
		public int PageNumber
		{
			get { return pageNumber; }
		}

		/// <summary>
		/// Gets the total pages of pdf document.
		/// </summary>
		public int TotalPage
		{
			get { return totalPage; }
		}

		/// <summary>
		/// Gets or sets the stop processing the PDF document. 
		/// </summary>
		public bool Stop
		{
			get { return stop; }
			set { stop = value; }
		}
	}
}
