/*
 * Holds one leaf element whose value is its text. The XmlReader path copies that text into
 * nodeValue. Both paths pass attributes to LearnAttribute and child elements to the default node
 * list.
 */
using JalvoRia.Xlsx;
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_xm_f : XlsxBase
  {

  #region "constractor, destractor"
  public CT_xm_f() : base()
    {
    }
  public CT_xm_f(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }
  public CT_xm_f(XmlReader reader , XlsxBase p)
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
      // Returns false at the first child that can't be fetched.
      if (childNodes.GetItem(i , true) == false)
        {
        return false;
        }

      // Only element children are kept; this path does not read text into nodeValue.
      if (childNodes.currentItem.nodeType == XmlNodeType.Element)
        {
        AppendDefaultNodeList(childNodes.currentItem);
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


    // An empty element has no text, so nodeValue keeps its prior value.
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
      // Each text node overwrites nodeValue, so when several arrive the last one wins. Whitespace
      // and comment nodes are of other types and are ignored.
      if (reader.NodeType == XmlNodeType.Text)
        {
        nodeValue = reader.Value;
        }
      else if (reader.NodeType == XmlNodeType.Element)
        {
        AppendDefaultNodeListXml(reader);
        }
      }
    return true;
    }
  #endregion

  }
}
