/*
 * Reads a sparklines container, from a parsed node or an XmlReader, passing its repeated sparkline
 * children to the array macros. The element's own attributes all go to LearnAttribute and any
 * other children to the default node list.
 */
using JalvoRia.ExcelCreator;
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_sparklines : XlsxBase
  {
  /// <summary>
  /// This field is passed by ref only in the parsed-node fallback for unprefixed "sparkline"
  /// children; the reader path never touches it.
  /// </summary>
  internal CT_sparkline sparkline;
  
  #region "constractor, destractor"
  public CT_sparklines() : base()
    {
    }
  
  public CT_sparklines(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }
  
  public CT_sparklines(XmlReader reader , XlsxBase p)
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
      // Unlike the other parsers in these classes, items here are fetched with false as the second
      // argument.
      if (childNodes.GetItem(i , false) == false)
        {
        return false;
        }

      if (childNodes.currentItem.nodeType == XmlNodeType.Element)
        {
        XlsxNode childNode = childNodes.currentItem;
        switch (childNode.sName)
          {
        case "x14:sparkline":
          {
          // Prefixed children go straight to the array macro, with no field passed.
          GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparkline>(childNode);
          } 
          break;

      default:
          {
          // The unprefixed fallback is tried for every unmatched element; only when it returns
          // false is the node kept in the default list.
          if(
          GET_ELEMNTDATA_MACRO_CHILD_ARRAY2<CT_sparkline>(ref sparkline , "sparkline" , childNodes) == false)
          {

          AppendDefaultNodeList(childNode);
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


    // An empty element has no end tag, so this returns before Read can move past it.
    if (reader.IsEmptyElement == true)
      {

      return true;
      }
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
        case "x14:sparkline":
          {
            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparkline>(reader);
          }
          continue;
        // Both the prefixed and the unprefixed name take the same array path.
        case "sparkline":
          {
            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparkline>(reader);
          }
          continue;

        default:
          // Elements matching neither name are kept through AppendDefaultNodeListXml.
          AppendDefaultNodeListXml(reader);
          continue;
          }
        }
      }
    return true;
    }
  #endregion


}
}
