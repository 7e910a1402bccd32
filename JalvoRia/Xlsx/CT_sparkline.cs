/*
 * Reads a sparkline element whose children are a CT_xm_f and a CT_xm_sqref. They are accepted
 * under the "xm:" prefix and, by different routes in the two paths, without it. The element has no
 * attribute fields, so every attribute goes to LearnAttribute, and other child elements go to the
 * default node list.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_sparkline : XlsxBase
  {
  internal CT_xm_f xm_f;
  internal CT_xm_sqref xm_sqref;

  #region "constractor, destractor"
  public CT_sparkline() : base()
    {
    }
  public CT_sparkline(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }

  public CT_sparkline(XmlReader reader , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(reader);
    }
  #endregion

#region "input functions"
  internal override bool GetElementData(XlsxNode node)
    {
    SetOriginalNodeName(node);
    XlsxAttributeNodeMap map = new XlsxAttributeNodeMap(node.node);
    int length = map.length;
    for (int i = 0; i < length; i++)
      {
      if (map.GetItem(i) == false)
        {
        return false;
        }

      XlsxAttribute attr = map.currentItem;
      LearnAttribute(attr.sName , attr.sValue , null , false);
      }

    XlsxNodeList childNodes = new XlsxNodeList((XmlElement)node.node);
    length = childNodes.length;
    for (int i = 0; i < length; i++)
      {
      if (childNodes.GetItem(i , true) == false)
        {
        return false;
        }

      if (childNodes.currentItem.nodeType == XmlNodeType.Element)
        {
        XlsxNode childItem = childNodes.currentItem;
        switch (childItem.sName)
          {
        case "xm:f":
          {
          // childNodes.currentItem is the same node as childItem at this point.
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_xm_f>(ref xm_f , childNodes.currentItem);
          }
          break;
        case "xm:sqref":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_xm_sqref>(ref xm_sqref , childNodes.currentItem);
          }
          break;

        default:
          {
          // For other names, the unprefixed "f" attempt through WITH_VALUE2 runs only when xm_f is
          // already non-null, and then "sqref" likewise for xm_sqref. The element goes to the
          // default node list only when each attempt is skipped or returns false.
          if(xm_f == null || GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE2<CT_xm_f>(ref xm_f , "f" , childNodes) == false)
            {

            if (xm_sqref == null || GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE2<CT_xm_sqref>(ref xm_sqref , "sqref" , childNodes) == false)
              {

              AppendDefaultNodeList(childItem);
              }

            }

          }
          break;
          }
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
        LearnAttribute(reader.Name , reader.Value , null , false);
        }
      reader.MoveToElement();
      }


    // An empty element has no end tag, so reading on would leave the element.
    if (reader.IsEmptyElement == true)
      {

      return true;
      }

    // The loop ends at the first EndElement the reader lands on, or at the end of input.
    while (reader.Read() == true)
      {
      if (reader.NodeType == XmlNodeType.EndElement)
        {
        break;
        }
      if (reader.NodeType == XmlNodeType.Element)
        {
        switch (reader.Name)
          {

        case "xm:f":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xm_f>(ref xm_f , reader);
          }
          continue;
        case "xm:sqref":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xm_sqref>(ref xm_sqref , reader);
          }
          continue;
        // The unprefixed names reach the same fields as the prefixed ones; a second matching child
        // passes the field to the macro again.
        case "f":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xm_f>(ref xm_f , reader);
          }
          continue;
        case "sqref":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_xm_sqref>(ref xm_sqref , reader);
          }
          continue;


        // Any other element is kept through AppendDefaultNodeListXml.
        default:
          {
          AppendDefaultNodeListXml(reader);
          }
          continue;
          }
        }
      }
    return true;
    }
  #endregion
  }
}
