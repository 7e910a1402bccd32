/*
 * Reads the attributes of one element into this object, from either a parsed node or a streaming
 * XmlReader. The "r:id" attribute is kept in its own field, and every other attribute is handed to
 * LearnAttribute. Neither GetElementData method reads child content.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_drawing: XlsxBase
  {
  internal XlsxBaseAttr r_id;

  #region "constractor, destractor"
  public CT_drawing() : base()
    {
    }

  public CT_drawing(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }

  public CT_drawing(XmlReader reader , XlsxBase p)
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
      // A failed fetch stops the scan and returns false, but attributes read before it stay
      // stored.
      if (map.GetItem(i) == false)
        {
        return false;
        }

      XlsxAttribute attr = map.currentItem;
      switch (attr.sName)
        {
      case "r:id":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_id , attr);
        }
        break;


      default:
        {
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
        reader.MoveToAttribute(i);
        // reader.Name is the qualified name, so only the literal "r:id" prefix matches; any other
        // prefix falls to default.
        switch (reader.Name)
          {
        case "r:id":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_id , reader);
          }
          continue;


        default:
          {

          LearnAttribute(reader.Name , reader.Value , null , false);
          } continue;
          }
        }
      // This puts the reader back on the element, not on its last attribute, before control
      // returns to the caller.
      reader.MoveToElement();
      }

    return true;
    }
  #endregion
  }
}
