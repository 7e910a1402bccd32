/*
 * Reads a sheet protection element's attributes from a parsed node, storing seventeen recognized
 * names each in its own field and handing the rest to LearnAttribute. This class defines no
 * XmlReader constructor or override, and child elements are not visited.
 */
namespace JalvoRia.Xlsx
{
internal class CT_sheetProtection: XlsxBase
  {
  internal XlsxBaseAttr autoFilter;
  internal XlsxBaseAttr deleteColumns;
  internal XlsxBaseAttr deleteRows;
  internal XlsxBaseAttr formatCells;
  internal XlsxBaseAttr formatColumns;
  internal XlsxBaseAttr formatRows;
  internal XlsxBaseAttr insertColumns;
  internal XlsxBaseAttr insertHyperlinks;
  internal XlsxBaseAttr insertRows;
  internal XlsxBaseAttr objects;
  internal XlsxBaseAttr password;
  internal XlsxBaseAttr pivotTables;
  internal XlsxBaseAttr scenarios;
  internal XlsxBaseAttr selectLockedCells;
  internal XlsxBaseAttr selectUnlockedCells;
  internal XlsxBaseAttr sheet;
  internal XlsxBaseAttr sort; 

  #region "constractor, destractor"
  public CT_sheetProtection() : base()
    {
    }

  /// <summary>
  /// The parse result is ignored, so a failed fetch still leaves a constructed object with the
  /// attributes read before it.
  /// </summary>
  public CT_sheetProtection(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }
  #endregion
  #region "setting functions"
  #endregion

  #region "input functions"
  internal override bool GetElementData(XlsxNode node)
    {
    SetOriginalNodeName(node);
    XlsxAttributeNodeMap map = new XlsxAttributeNodeMap(node.node);
    int length = map.length;
    for (int i = 0; i < length; i++)
      {
      // Returns false at the first attribute that can't be fetched, keeping whatever was matched
      // earlier.
      if (map.GetItem(i) == false)
        {
        return false;
        }

      XlsxAttribute attr = map.currentItem;
      // Names are compared exactly as written, so a prefixed or differently cased name goes to the
      // default branch.
      switch (attr.sName)
        {
      case "autoFilter":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref autoFilter , attr);
        }
        break;
      case "deleteColumns":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref deleteColumns , attr);
        }
        break;
      case "deleteRows":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref deleteRows , attr);
        }
        break;
      case "formatCells":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref formatCells , attr);
        }
        break;
      case "formatColumns":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref formatColumns , attr);
        }
        break;
      case "formatRows":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref formatRows , attr);
        }
        break;
      case "insertColumns":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref insertColumns , attr);
        }
        break;
      case "insertHyperlinks":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref insertHyperlinks , attr);
        }
        break;
      case "insertRows":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref insertRows , attr);
        }
        break;
      case "objects":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref objects , attr);
        }
        break;
      case "password":
        {
        // This attribute takes the same path as every other recognized name.
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref password , attr);
        }
        break;
      case "pivotTables":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pivotTables , attr);
        }
        break;
      case "scenarios":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scenarios , attr);
        }
        break;
      case "selectLockedCells":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref selectLockedCells , attr);
        }
        break;
      case "selectUnlockedCells":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref selectUnlockedCells , attr);
        }
        break;
      case "sheet":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sheet , attr);
        }
        break;
      case "sort":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sort , attr);
        }
        break;

      default:
        {
        // Attributes with no field of their own are kept through LearnAttribute.
        LearnAttribute(attr.sName , attr.sValue , null , false);
        }
        break;
        }
      }

    // Returns true once every attribute has been fetched, whether or not any name matched.
    return true;
    }
  #endregion
  #region "output functions"
  #endregion
  #region "parse functions"
  #endregion
  }
}
