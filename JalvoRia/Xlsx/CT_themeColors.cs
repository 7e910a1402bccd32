
/*
 * A subclass of CT_indexedColors that adds no members and only forwards its constructors.
 */
namespace JalvoRia.Xlsx
{
    internal class CT_themeColors : CT_indexedColors
    {
        public CT_themeColors() { }
        public CT_themeColors(XlsxNode node, XlsxBase p) : base(node, p) { }
    }

}
