using System;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// The comments part of a sheet. The sheet keeps the reference; comments are copied, moved
    /// and written through the part's own elements (CT_comment, CT_commentList).
    /// </summary>
    internal class XlsxComments
    {
    }
}
