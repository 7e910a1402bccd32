namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One attribute of an element: its name and its text value.
    /// </summary>
    internal class XlsxBaseAttr
    {
        internal string name = null;
        internal string value = null;

        public XlsxBaseAttr()
        {
        }

        /// <summary>True when the attribute exists and holds a value.</summary>
        internal static bool IsValid(XlsxBaseAttr attr)
        {
            return attr != null && !string.IsNullOrEmpty(attr.value);
        }
    }
}
