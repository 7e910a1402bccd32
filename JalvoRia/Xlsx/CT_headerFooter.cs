/*
 * Holds one header/footer settings element: four attributes and up to six CT_COMMON_HeaderFooter
 * child parts, read either from a parsed node or from an XmlReader. Recognized attributes and
 * children go to their own fields; other attributes go to LearnAttribute and other children to the
 * default node list. On output, when modify is set, SortTable first gives each present part a
 * fixed rank and reorders childNodeList with CT_headerFooter_compare, then the default writer
 * runs. The comparer expects every entry in childNodeList to carry a CT_COMMON_HeaderFooter as its
 * customClass.
 */
using System.Collections.Generic;
using System.Xml;

namespace JalvoRia.Xlsx
{
internal class CT_headerFooter : XlsxBase
  {
  internal XlsxBaseAttr alignWithMargins;
  internal XlsxBaseAttr differentFirst;
  internal XlsxBaseAttr differentOddEven;
  internal XlsxBaseAttr scaleWithDoc;
  internal CT_COMMON_HeaderFooter evenFooter;
  internal CT_COMMON_HeaderFooter evenHeader;
  internal CT_COMMON_HeaderFooter firstFooter;
  internal CT_COMMON_HeaderFooter firstHeader;
  internal CT_COMMON_HeaderFooter oddFooter;
  internal CT_COMMON_HeaderFooter oddHeader;

  #region "constractor, destractor"
  public CT_headerFooter() : base()
    {
    }

  public CT_headerFooter(XlsxNode node , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(node);
    }

  public CT_headerFooter(XmlReader reader , XlsxBase p)
    {
    SetParent(p , null);
    GetElementData(reader);
    }
  /// <summary>
  /// This drops the references to the six child parts only on the first call made with disposing
  /// true; base.Dispose runs in every case.
  /// </summary>
  protected override void Dispose(bool disposing)
    {
    if (disposed == false)
      {
      if (disposing == true)
        {
        evenFooter = null;
        evenHeader = null;
        firstFooter = null;
        firstHeader = null;
        oddFooter = null;
        oddHeader = null;
        }
      }
    base.Dispose(disposing);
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
      // Returns false at the first attribute that can't be fetched, so no children are read in
      // that case.
      if (map.GetItem(i) == false)
        {
        return false;
        }

      XlsxAttribute attr = map.currentItem;
      switch (attr.sName)
        {
      case "alignWithMargins":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref alignWithMargins , attr);
        }
        break;
      case "differentFirst":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref differentFirst , attr);
        }
        break;
      case "differentOddEven":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref differentOddEven , attr);
        }
        break;
      case "scaleWithDoc":
        {
        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scaleWithDoc , attr);
        }
        break;

      default:
        {
        LearnAttribute(attr.sName , attr.sValue , null , false);
        }
        break;
        }
      }

    XlsxNodeList childNodes = new XlsxNodeList((XmlElement)node.node);
    length = childNodes.length;
    for (int i = 0; i < length; i++)
      {
      // A failed fetch returns false with the attributes and any earlier children already stored.
      if (childNodes.GetItem(i , true) == false)
        {
        return false;
        }

      // Only element children are matched; other node kinds in the list are passed over.
      if (childNodes.currentItem.nodeType == XmlNodeType.Element)
        {
        XlsxNode childItem = childNodes.currentItem;
        switch (childItem.sName)
          {
        case "oddHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref oddHeader , childItem);
          }
          break;
        case "oddFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref oddFooter , childItem);
          }
          break;
        case "evenHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref evenHeader , childItem);
          }
          break;
        case "evenFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref evenFooter , childItem);
          }
          break;
        case "firstHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref firstHeader , childItem);
          }
          break;
        case "firstFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_HeaderFooter>(ref firstFooter , childItem);
          }
          break;

        default:
          {
          // Any element whose name matched no case above is appended to the default node list.
          AppendDefaultNodeList(childItem);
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
        switch (reader.Name)
          {
        case "alignWithMargins":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref alignWithMargins , reader);
          }
          continue;
        case "differentFirst":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref differentFirst , reader);
          }
          continue;
        case "differentOddEven":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref differentOddEven , reader);
          }
          continue;
        case "scaleWithDoc":
          {
          GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scaleWithDoc , reader);
          }
          continue;


        default:
          {

          LearnAttribute(reader.Name , reader.Value , null , false);
          } continue;
          }
        }
      // XmlReader.IsEmptyElement is false while the reader sits on an attribute, so without this
      // step an empty element with attributes would enter the Read loop below.
      reader.MoveToElement();
      }

    // An empty element has no end tag, so calling Read here would move past it into the parent's
    // content.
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
        case "oddHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref oddHeader , reader);
          }
          // continue skips the AppendDefaultNodeListXml call below, so only names not listed here
          // fall through to it.
          continue;
        case "oddFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref oddFooter , reader);
          }
          continue;
        case "evenHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref evenHeader , reader);
          }
          continue;
        case "evenFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref evenFooter , reader);
          }
          continue;
        case "firstHeader":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref firstHeader , reader);
          }
          continue;
        case "firstFooter":
          {
          GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_HeaderFooter>(ref firstFooter , reader);
          }
          continue;
          }

        // This is reached only by elements whose name matched no case, since the switch has no
        // default.
        AppendDefaultNodeListXml(reader);
        }
      }

    return true;
    }
  #endregion
  #region "output functions"
    internal override bool SetElementData(DOMPARAM domParam , XlsxElement baseElement)
    {
    // Children are reordered only when modify is set; otherwise childNodeList keeps the order it
    // was read in.
    if (modify == true)
      {
      SortTable();
      }

    // With no target document nothing is written and success is still reported, although the sort
    // above has already run.
    if (domParam.document == null)
      {
      return true;
      }
    return SetDefaultElementData(domParam , baseElement);
    }

  internal override bool SetElementData(XlsxXml xml , string namespaceURI)
    {
    if (modify == true)
      {
      SortTable();
      }
    return SetDefaultElementData(xml , namespaceURI);
    }
  #endregion
  #region "parse functions"
  /// <summary>
  /// An empty childNodeList returns at once, before any rank is set. The ranks are oddHeader 1,
  /// oddFooter 2, evenHeader 3, evenFooter 4, firstHeader 5 and firstFooter 6, and a null part is
  /// skipped.
  /// </summary>
  internal void SortTable()
    {
    int count = childNodeList.Count;
    if (count < 1)
      {
      return;
      }
    if (oddHeader != null)
      {
      oddHeader.sortOrder = 1;
      }
    if (oddFooter != null)
      {
      oddFooter.sortOrder = 2;
      }
    if (evenHeader != null)
      {
      evenHeader.sortOrder = 3;
      }
    if (evenFooter != null)
      {
      evenFooter.sortOrder = 4;
      }
    if (firstHeader != null)
      {
      firstHeader.sortOrder = 5;
      }
    if (firstFooter != null)
      {
      firstFooter.sortOrder = 6;
      }

    // For example, with evenHeader (3) and oddFooter (2) present, the comparer returns 3 - 2 = 1,
    // so oddFooter is placed first.
    childNodeList.Sort(0 , count , new CT_headerFooter_compare<XlsxBase>());
    }
  #endregion
  #region "tool functions"
  #endregion
  }

/// <summary>
/// Orders two child entries by the sortOrder of their customClass, cast to CT_COMMON_HeaderFooter;
/// a negative result puts item1 first. An entry whose customClass is another type makes the cast
/// throw InvalidCastException.
/// </summary>
internal class CT_headerFooter_compare<T> : IComparer<T> where T : XlsxBase
  {
  public int Compare(T item1 , T item2)
    {
    CT_COMMON_HeaderFooter left = (CT_COMMON_HeaderFooter)item1.customClass;
    CT_COMMON_HeaderFooter right = (CT_COMMON_HeaderFooter)item2.customClass;
    // Ranks set by SortTable run from 1 to 6, so this difference stays between -5 and 5.
    return left.sortOrder - right.sortOrder;
    }
  }
}
