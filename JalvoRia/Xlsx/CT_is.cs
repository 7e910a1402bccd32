/*
 * Reads an element whose attributes have no fields: every attribute goes to LearnAttribute. A
 * phoneticPr child is parsed into a CT_phoneticPr field, and any other child element is kept
 * through the default node list. Dispose releases the phoneticPr reference before base disposal
 * runs.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    internal class CT_is : XlsxBase
    {
        internal CT_phoneticPr phoneticPr;

        public CT_is()
        {
        }

        public CT_is(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }
        //####################################################################################
        //                                  DISPOSE
        //####################################################################################
        #region DISPOSE
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // The reference is dropped only when disposing is true and the object is not
                    // already disposed; base.Dispose runs in every case.
                    phoneticPr = null;
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    // No attribute is matched by name here, so each one is stored only through
                    // LearnAttribute.
                    LearnAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue, null, false, -1);
                }
            }
            {
                // Only element children are handled. A failing GetItem stops the parse and returns
                // false, leaving the children read so far in place.
                XlsxNodeList nodeList = new XlsxNodeList((System.Xml.XmlElement)node.node);
                int num = nodeList.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeList.GetItem(i, false))
                    {
                        return false;
                    }
                    if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                    {
                        XlsxNode currentItem = nodeList.currentItem;
                        switch (currentItem.sName)
                        {
                            case "phoneticPr":
                                // A phoneticPr child is parsed into the phoneticPr field through
                                // the child-node helper instead of the default list.
                                GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_phoneticPr>(ref phoneticPr, currentItem);
                                break;
                            default:
                                AppendDefaultNodeList(currentItem, null, -1, false);
                                break;
                        }
                    }
                }
            }
            return true;
        }
    }
}
