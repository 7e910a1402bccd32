/*
 * Reads a page setup element's attributes into seventeen fields, one per recognized name, from
 * either a parsed node or an XmlReader; any other attribute is passed to LearnAttribute. Both
 * methods look only at attributes and never at child content, and the output, parse and tool
 * regions here are empty.
 */
using JalvoRia.ExcelCreator;
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_pageSetup : XlsxBase
  {
  /// <summary>
  /// This class's parsing sets each field only when an attribute of the matching name is present;
  /// otherwise the field keeps its prior value.
  /// </summary>
  internal XlsxBaseAttr blackAndWhite;
  internal XlsxBaseAttr cellComments;
  internal XlsxBaseAttr copies;
  internal XlsxBaseAttr draft;
  internal XlsxBaseAttr errors;
  internal XlsxBaseAttr firstPageNumber;
  internal XlsxBaseAttr fitToHeight;
  internal XlsxBaseAttr fitToWidth;
  internal XlsxBaseAttr horizontalDpi;
  internal XlsxBaseAttr orientation;
  internal XlsxBaseAttr pageOrder;
  internal XlsxBaseAttr paperSize;
  internal XlsxBaseAttr printDriver;
  internal XlsxBaseAttr scale;
  internal XlsxBaseAttr useFirstPageNumber;
  internal XlsxBaseAttr verticalDpi;
  /// <summary>
  /// This field is filled from the "r:id" attribute, matched by its full prefixed name.
  /// </summary>
  internal XlsxBaseAttr r_id;

  #region "constractor, destractor"
  public CT_pageSetup() : base()
    {
    }
  /// <summary>
  /// Sets the parent, then parses at once. The parse result is not checked, so a failed read still
  /// yields an object holding whatever attributes came before the failure.
  /// </summary>
  public CT_pageSetup(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }
  public CT_pageSetup(XmlReader reader , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(reader);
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
      // Returns false at the first attribute that can't be fetched; attributes already matched
      // stay stored.
      if (map.GetItem(i) == false)
        {
        return false;
        }

      XlsxAttribute attr = map.currentItem;
      // The case order differs from the field order but has no effect, since each name maps to
      // exactly one field.
      switch (attr.sName)
        {
      case "paperSize":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref paperSize , attr);
        }
        break;
      case "orientation":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref orientation , attr);
        }
        break;
      case "scale":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scale , attr);
        }
        break;
      case "verticalDpi":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref verticalDpi , attr);
        }
        break;
      case "blackAndWhite":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref blackAndWhite , attr);
        }
        break;
      case "cellComments":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cellComments , attr);
        }
        break;
      case "r:id":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_id , attr);
        }
        break;
      case "copies":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref copies , attr);
        }
        break;
      case "draft":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref draft , attr);
        }
        break;
      case "errors":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref errors , attr);
        }
        break;
      case "firstPageNumber":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref firstPageNumber , attr);
        }
        break;
      case "fitToHeight":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fitToHeight , attr);
        }
        break;
      case "fitToWidth":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fitToWidth , attr);
        }
        break;
      case "horizontalDpi":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref horizontalDpi , attr);
        }
        break;
      case "pageOrder":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pageOrder , attr);
        }
        break;
      case "printDriver":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref printDriver , attr);
        }
        break;
      case "useFirstPageNumber":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref useFirstPageNumber , attr);
        }
        break;

      default:
        {
        // Unrecognized names, including "id" under any prefix other than "r", are passed on here
        // instead of being dropped.
        LearnAttribute(attr.sName , attr.sValue , null , false);
        }
        break;
        }
      }

    return true;
    }
  internal override bool GetElementData(XmlReader reader)
    {
    SetOriginalNodeName(reader);
    if (reader.HasAttributes)
      {
      int count = reader.AttributeCount;
      for (int i = 0; i < count; i++)
        {
        // Each attribute is visited by index; continue in the switch just moves on to the next
        // index.
        reader.MoveToAttribute(i);
        switch (reader.Name)
          {
        case "paperSize":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref paperSize , reader);
          }
          continue;
        case "orientation":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref orientation , reader);
          }
          continue;
        case "scale":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scale , reader);
          }
          continue;
        case "verticalDpi":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref verticalDpi , reader);
          }
          continue;
        case "blackAndWhite":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref blackAndWhite , reader);
          }
          continue;
        case "cellComments":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cellComments , reader);
          }
          continue;
        case "r:id":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_id , reader);
          }
          continue;
        case "copies":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref copies , reader);
          }
          continue;
        case "draft":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref draft , reader);
          }
          continue;
        case "errors":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref errors , reader);
          }
          continue;
        case "firstPageNumber":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref firstPageNumber , reader);
          }
          continue;
        case "fitToHeight":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fitToHeight , reader);
          }
          continue;
        case "fitToWidth":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fitToWidth , reader);
          }
          continue;
        case "horizontalDpi":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref horizontalDpi , reader);
          }
          continue;
        case "pageOrder":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pageOrder , reader);
          }
          continue;
        case "printDriver":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref printDriver , reader);
          }
          continue;
        case "useFirstPageNumber":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref useFirstPageNumber , reader);
          }
          continue;


        default:
          {

          LearnAttribute(reader.Name , reader.Value , null , false);
          } continue;
          }
        }
      // This returns the reader from the last attribute to the element so the caller finds it on
      // the start tag.
      reader.MoveToElement();
      }

    // Returns true in every case. The reader is not advanced past the start tag, so the element's
    // content is left to the caller.
    return true;
    }
  #endregion
  #region "output functions"
  #endregion
  #region "parse functions"
  #endregion
  #region "tool functions"
  #endregion
  }
}
