/*
 * Takes the first a:clrScheme of a theme DOM and maps each child element's local name through
 * ST_SchemeColorVal.GetIndex to a slot in bookData.themeSchemeColorVal. Each slot is filled from
 * the first child of that element that yields a parsable hex value. dk1, lt1, dk2 and lt2 are
 * copied again into their alias slots. The table must already be allocated, since it is only
 * written into.
 */
using System;
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Reads the colour scheme of the theme part directly from its DOM into the book's theme
    /// colour table (0xRRGGBB by ST_SchemeColorVal index).
    /// </summary>
    internal class DirectImportTheme
    {
        private const string DrawingNamespace = "http://schemas.openxmlformats.org/drawingml/2006/main";

        public DirectImportTheme()
        {
        }

        /// <summary>
        /// Sets bookData.themeSchemeColorVal from a:clrScheme: each colour from its a:srgbClr val
        /// or a:sysClr lastClr. tx1, bg1, tx2 and bg2 follow dk1, lt1, dk2 and lt2. Colours the
        /// theme does not give keep their values.
        /// </summary>
        internal bool ImportTheme(DOMPARAM domParam, XlsxBookData bookData)
        {
            if (domParam == null || domParam.root == null || bookData == null || bookData.themeSchemeColorVal == null)
            {
                return false;
            }
            XmlNodeList schemes = domParam.root.GetElementsByTagName("clrScheme", DrawingNamespace);
            if (schemes.Count == 0)
            {
                return false;
            }
            // Only the first scheme is read; any later one is ignored.
            XmlElement scheme = (XmlElement)schemes[0];
            foreach (XmlNode node in scheme.ChildNodes)
            {
                XmlElement colorElement = node as XmlElement;
                if (colorElement == null)
                {
                    continue;
                }
                int index = ST_SchemeColorVal.GetIndex(colorElement.LocalName);
                // Names that GetIndex does not map into 1..Length-1 are skipped, so slot 0 is
                // never written here.
                if (index <= 0 || index >= bookData.themeSchemeColorVal.Length)
                {
                    continue;
                }
                // -1 marks "no usable value yet"; parsed values are masked to be non-negative, so
                // -1 cannot be mistaken for a colour.
                int color = -1;
                foreach (XmlNode valueNode in colorElement.ChildNodes)
                {
                    XmlElement valueElement = valueNode as XmlElement;
                    if (valueElement == null)
                    {
                        continue;
                    }
                    string hex = null;
                    if (valueElement.LocalName == "srgbClr")
                    {
                        hex = valueElement.GetAttribute("val");
                    }
                    else if (valueElement.LocalName == "sysClr")
                    {
                        hex = valueElement.GetAttribute("lastClr");
                    }
                    int value;
                    // Children other than srgbClr or sysClr leave hex null and are passed over, as
                    // are empty or unparsable values, so the next child is tried.
                    if (!string.IsNullOrEmpty(hex) && int.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out value))
                    {
                        // An 8-digit value such as "FF4472C4" parses to a negative int; the mask
                        // turns it into 0x4472C4.
                        color = value & 0xFFFFFF;
                        break;
                    }
                }
                if (color < 0)
                {
                    // A colour with no usable child leaves both its own slot and its alias slot
                    // unchanged.
                    continue;
                }
                bookData.themeSchemeColorVal[index] = color;
                string alias = null;
                switch (colorElement.LocalName)
                {
                    case "dk1": alias = "tx1"; break;
                    case "lt1": alias = "bg1"; break;
                    case "dk2": alias = "tx2"; break;
                    case "lt2": alias = "bg2"; break;
                }
                if (alias != null)
                {
                    int aliasIndex = ST_SchemeColorVal.GetIndex(alias);
                    // The alias index gets the same bounds check as the main index.
                    if (aliasIndex > 0 && aliasIndex < bookData.themeSchemeColorVal.Length)
                    {
                        bookData.themeSchemeColorVal[aliasIndex] = color;
                    }
                }
            }
            // True once a scheme was found, even when none of its colours could be written.
            return true;
        }
    }
}
