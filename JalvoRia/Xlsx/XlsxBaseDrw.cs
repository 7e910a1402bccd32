/*
 * XlsxBase node carrying an XlsxDrawType option, initially None.
 */
namespace JalvoRia.Xlsx
{
    class XlsxBaseDrw : XlsxBase
    {
        internal XlsxDrawType optionParam = XlsxDrawType.None;
        
        public XlsxBaseDrw()
        {
        }
    }
}
