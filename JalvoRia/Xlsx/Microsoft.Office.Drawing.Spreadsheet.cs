using System.Xml;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
	//Microsoft.Office.Drawing.Spreadsheet

	internal class CT_sp3d:XlsxBase
	{
		/// <summary>
		/// Attribute names are matched without a prefix, but child elements below are matched with
		/// the literal "a:" prefix. A child written with any other prefix falls to the default
		/// branch and is kept as an unknown element.
		/// </summary>
		internal XlsxBaseAttr contourW;
		internal XlsxBaseAttr extrusionH;
		internal XlsxBaseAttr prstMaterial;
		internal CT_bevelB bevelB;
		internal CT_bevelB bevelT;
		//
		public CT_sp3d() {
		}
		/// <summary>
		/// Sets the parent before reading so the read can see its owner. The bool result of
		/// GetElementData is not looked at here.
		/// </summary>
		public CT_sp3d(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_sp3d(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(reader);
		}
		//
		protected override void Dispose(bool disposing)
		{
			// Child references are cleared only on the first explicit dispose. base.Dispose runs
			// every time so the base class can keep its own disposed state.
			if (!this.disposed)
			{
				if (disposing) // if disposing then object is clean to reuse
				{
					this.bevelB = null;
					this.bevelT = null;
				}
			}
			base.Dispose(disposing);
		}
		//
		internal override bool GetElementData(XlsxNode node)
		{
			// The original node name is recorded before anything else so the element can be
			// written back under the same qualified name.
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				// A failed lookup stops the read at once. Attributes already stored stay set, and
				// no children are read.
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					case "contourW":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.contourW, att);
						break;
					case "extrusionH":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.extrusionH, att);
						break;
					case "prstMaterial":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.prstMaterial, att);
						break;
					default:
						// Unknown attributes are kept by name and value so they survive a round
						// trip.
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			//Element Childrens
			XlsxNodeList childnodelist = new XlsxNodeList((XmlElement)node.node);
			// attnum is reused here for the child count. Text, comment and whitespace nodes are
			// counted too and skipped in the loop.
			attnum = childnodelist.length;
			XlsxNode childnode;
			for(index = 0; index < attnum; index++)
			{
				if(!childnodelist.GetItem(index, false)) return false;
				if (childnodelist.currentItem.nodeType != XmlNodeType.Element) { continue; } // it's not an element node, go to next one
				childnode = childnodelist.currentItem;
				switch(childnode.sName)
				{
					case "a:bevelB":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.bevelB, childnode);
						break;
					case "a:bevelT":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.bevelT, childnode);
						break;
					default:
						// Unrecognised child elements are kept whole in the default list instead
						// of being dropped.
						this.AppendDefaultNodeList(childnode);
						break;
				}//end of switch(childnode.sName)
			} // end of for(index = 0; index<attnum; index++) 

			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			// The reader must be positioned on the element start tag when this is called. Its name
			// is recorded before the reader moves to the attributes.
			this.SetOriginalNodeName(reader);
			//Element Atribute 
			if(reader.HasAttributes)
			{
				int	attrCount = reader.AttributeCount;
				for(int i=0; i<attrCount; i++)
				{
					// The index order follows the reader's attribute order. Each case reads the
					// value while the reader sits on that attribute.
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "contourW":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.contourW, reader);
							break;
						case "extrusionH":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.extrusionH, reader);
							break;
						case "prstMaterial":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.prstMaterial, reader);
							break;
						default:
							this.LearnAttribute(reader.Name , reader.Value);
							break;
					}// end of switch(reader.Name)
				} // end of for(i=0; i<attrCount; i++)

				// This must run before the IsEmptyElement test. While the reader is on an
				// attribute, IsEmptyElement is false, so an empty element would go on to read its
				// siblings and the parent's end tag as if they were children.
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			
			//if the element is an empty element then there is nothing else to do
			if (reader.IsEmptyElement) return true;

			//Element Childrens
			while(reader.Read())
			{
				// The first EndElement reached at this level is this element's own end tag. This
				// holds only if each child handler consumes its child through that child's end
				// tag. Otherwise a child's end tag would stop this loop early.
				if (reader.NodeType == XmlNodeType.EndElement) break;
				else if (reader.NodeType == XmlNodeType.Element)
				{
					switch(reader.Name)
					{
						case "a:bevelB":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.bevelB, reader);
							break;
						case "a:bevelT":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.bevelT, reader);
							break;
						default:
							// This must read past the whole unknown subtree so the loop stays on
							// this element's level.
							this.AppendDefaultNodeListXml(reader);// We are not going to recognized element, get it as default
							break;
					} // end of switch(childnode.sName)
				}//end of if(reader.NodeType == XmlNodeType.Element){ and else if (reader.NodeType == XmlNodeType.EndElement)
			}  // end of while(reader.Read())
			// On return the reader is on this element's end tag, or on the start tag if the
			// element is empty.
			return true;
		}

		
	}//end CT_sp3d:XlsxBase
	
	/// <summary>
	/// Holds the scene settings: backdrop, camera, extension and light rig. None of its attributes
	/// are recognised, so every attribute is kept as an unknown one.
	/// </summary>
	internal class CT_scene3d:XlsxBase
	{
		internal CT_backdrop backdrop;
		internal CT_camera camera;
		internal CT_ext ext;
		internal CT_lightRig lightRig;
		//
		public CT_scene3d() {
		}
		public CT_scene3d(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_scene3d(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(reader);
		}
		//
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing) // if disposing then object is clean to reuse
				{
					this.backdrop = null;
					this.camera = null;
					this.ext = null;
					this.lightRig = null;
				}
			}
			base.Dispose(disposing);
		}
		//
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
						// There are no named cases, so every attribute, with or without a prefix,
						// is kept as it stands.
						default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			//Element Childrens
			XlsxNodeList childnodelist = new XlsxNodeList((XmlElement)node.node);
			attnum = childnodelist.length;
			XlsxNode childnode;
			for(index = 0; index < attnum; index++)
			{
				if(!childnodelist.GetItem(index, false)) return false;
				if (childnodelist.currentItem.nodeType != XmlNodeType.Element) { continue; } // it's not an element node, go to next one
				childnode = childnodelist.currentItem;
				switch(childnode.sName)
				{
					case "a:backdrop":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.backdrop, childnode);
						break;
					case "a:camera":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.camera, childnode);
						break;
					case "a:ext":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext, childnode);
						break;
					case "a:lightRig":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.lightRig, childnode);
						break;	
					default:
						this.AppendDefaultNodeList(childnode);
						break;
				}//end of switch(childnode.sName)
			} // end of for(index = 0; index<attnum; index++) 

			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			this.SetOriginalNodeName(reader);
			//Element Atribute 
			if(reader.HasAttributes)
			{
				int	attrCount = reader.AttributeCount;
				for(int i=0; i<attrCount; i++)
				{
					reader.MoveToAttribute(i);
					// Every attribute takes the learn path, which keeps the reader side in step
					// with the node side.
					this.LearnAttribute(reader.Name , reader.Value);
				} // end of for(i=0; i<attrCount; i++)
				// The reader returns to the element so that IsEmptyElement below reports on the
				// element and not on the last attribute.
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			
			//if the element is an empty element then there is nothing else to do
			if (reader.IsEmptyElement) return true;

			//Element Childrens
			while(reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement) break;
				else if (reader.NodeType == XmlNodeType.Element)
				{
					switch(reader.Name)
					{
						case "a:backdrop":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.backdrop, reader);
							break;
						case "a:camera":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.camera, reader);
							break;
						case "a:ext":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext, reader);
							break;
						case "a:lightRig":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.lightRig, reader);
							break;
						default:
							this.AppendDefaultNodeListXml(reader);// We are not going to recognized element, get it as default
							break;
					} // end of switch(childnode.sName)
				}//end of if(reader.NodeType == XmlNodeType.Element){ and else if (reader.NodeType == XmlNodeType.EndElement)
			}  // end of while(reader.Read())
			return true;
		}
		
	}//end CT_scene3d:XlsxBase

	/// <summary>
	/// Text body layout. Insets, rotation, columns, overflow and wrap are stored as raw attribute
	/// objects, and none of them is parsed or range-checked here.
	/// </summary>
	internal class CT_bodyPr:XlsxBase
	{
		internal XlsxBaseAttr anchor;
		internal XlsxBaseAttr anchorCtr;
		internal XlsxBaseAttr bIns;
		internal XlsxBaseAttr compatLnSpc;
		internal XlsxBaseAttr forceAA;
		internal XlsxBaseAttr fromWordArt;
		internal XlsxBaseAttr horzOverflow;
		internal XlsxBaseAttr lIns;
		internal XlsxBaseAttr numCol;
		internal XlsxBaseAttr rIns;
		internal XlsxBaseAttr rot;
		internal XlsxBaseAttr rtlCol;
		internal XlsxBaseAttr spcCol;
		internal XlsxBaseAttr spcFirstLastPara;
		internal XlsxBaseAttr tIns;
		internal XlsxBaseAttr upright;
		internal XlsxBaseAttr vert;
		internal XlsxBaseAttr vertOverflow;
		internal XlsxBaseAttr wrap;
		internal CT_sp3d sp3d;
		internal CT_scene3d scene3d;
		//
		public CT_bodyPr() {
		}
		public CT_bodyPr(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_bodyPr(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(reader);
		}
		//
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing) // if disposing then object is clean to reuse
				{
					this.sp3d = null;
					this.scene3d = null;
				}
			}
			base.Dispose(disposing);
		}
		//
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				// A failed lookup returns false and leaves any earlier attributes already
				// assigned.
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					case "anchor":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.anchor, att);
						break;
					case "anchorCtr":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.anchorCtr, att);
						break;
					case "wrap":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.wrap, att);
						break;
					case "bIns":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bIns, att);
						break;
					case "lIns":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.lIns, att);
						break;
					case "rIns":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rIns, att);
						break;
					case "tIns":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tIns, att);
						break;
					case "rtlCol":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rtlCol, att);
						break;
					case "rot":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rot, att);
						break;
					case "vert":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.vert, att);
						break;
					case "compatLnSpc":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.compatLnSpc, att);
						break;
					case "forceAA":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.forceAA, att);
						break;
					case "fromWordArt":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fromWordArt, att);
						break;
					case "horzOverflow":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.horzOverflow, att);
						break;
					case "numCol":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.numCol, att);
						break;
					case "spcCol":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.spcCol, att);
						break;
					case "spcFirstLastPara":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.spcFirstLastPara, att);
						break;
					case "upright":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.upright, att);
						break;
					case "vertOverflow":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.vertOverflow, att);
						break;
					default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			//Element Childrens
			XlsxNodeList childnodelist = new XlsxNodeList((XmlElement)node.node);
			attnum = childnodelist.length;
			XlsxNode childnode;
			for(index = 0; index < attnum; index++)
			{
				if(!childnodelist.GetItem(index, false)) return false;
				if (childnodelist.currentItem.nodeType != XmlNodeType.Element) { continue; } // it's not an element node, go to next one
				childnode = childnodelist.currentItem;
				// Only scene3d and sp3d are recognised. Any other child, including one with a
				// different prefix, is kept as unknown.
				switch(childnode.sName)
				{
					case "a:scene3d":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scene3d, childnode);
						break;
					case "a:sp3d":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.sp3d, childnode);
						break;	
					default:
						this.AppendDefaultNodeList(childnode);
						break;
				}//end of switch(childnode.sName)
			} // end of for(index = 0; index<attnum; index++) 

			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			this.SetOriginalNodeName(reader);
			//Element Atribute 
			if(reader.HasAttributes)
			{
				int	attrCount = reader.AttributeCount;
				for(int i=0; i<attrCount; i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "anchor":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.anchor, reader);
							break;
						case "anchorCtr":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.anchorCtr, reader);
							break;
						case "wrap":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.wrap, reader);
							break;
						case "bIns":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.bIns, reader);
							break;
						case "lIns":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.lIns, reader);
							break;
						case "rIns":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rIns, reader);
							break;
						case "tIns":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.tIns, reader);
							break;
						case "rtlCol":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rtlCol, reader);
							break;
						case "rot":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.rot, reader);
							break;
						case "vert":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.vert, reader);
							break;
						case "compatLnSpc":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.compatLnSpc, reader);
							break;
						case "forceAA":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.forceAA, reader);
							break;
						case "fromWordArt":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fromWordArt, reader);
							break;
						case "horzOverflow":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.horzOverflow, reader);
							break;
						case "numCol":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.numCol, reader);
							break;
						case "spcCol":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.spcCol, reader);
							break;
						case "spcFirstLastPara":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.spcFirstLastPara, reader);
							break;
						case "upright":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.upright, reader);
							break;
						case "vertOverflow":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.vertOverflow, reader);
							break;
						default:
							this.LearnAttribute(reader.Name , reader.Value);
							break;
					}// end of switch(reader.Name)
				} // end of for(i=0; i<attrCount; i++)
				// The reader must be back on the element before the empty-element test and the
				// child loop.
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			
			//if the element is an empty element then there is nothing else to do
			if (reader.IsEmptyElement) return true;

			//Element Childrens
			while(reader.Read())
			{
				// This loop depends on child handlers leaving the reader on each child's end tag.
				if (reader.NodeType == XmlNodeType.EndElement) break;
				else if (reader.NodeType == XmlNodeType.Element)
				{
					switch(reader.Name)
					{
						case "a:scene3d":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.scene3d, reader);
							break;
						case "a:sp3d":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.sp3d, reader);
							break;	
						default:
							this.AppendDefaultNodeListXml(reader);// We are not going to recognized element, get it as default
							break;
					} // end of switch(childnode.sName)
				}//end of if(reader.NodeType == XmlNodeType.Element){ and else if (reader.NodeType == XmlNodeType.EndElement)
			}  // end of while(reader.Read())
			return true;
		}
		
	}//end CT_bodyPr:XlsxBase

	/// <summary>
	/// Lock flags for a shape. Each flag is kept as a raw attribute, and a flag that is absent
	/// leaves its field null.
	/// </summary>
	internal class CT_spLocks:  XlsxBase
	{
		internal XlsxBaseAttr noAdjustHandles;
		internal XlsxBaseAttr noChangeArrowheads;
		internal XlsxBaseAttr noChangeAspect;
		internal XlsxBaseAttr noChangeShapeType;
		internal XlsxBaseAttr noEditPoints;
		internal XlsxBaseAttr noGrp;
		internal XlsxBaseAttr noMove;
		internal XlsxBaseAttr noResize;
		internal XlsxBaseAttr noRot;
		internal XlsxBaseAttr noSelect;
		internal XlsxBaseAttr noTextEdit;
		internal CT_ext ext;
		//
		public CT_spLocks()
		{

		}

		public CT_spLocks(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_spLocks(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(reader);
		}
		//
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing) // if disposing then object is clean to reuse
				{
					this.ext = null;
				}
			}
			base.Dispose(disposing);
		}
	
		//
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				// The order of attributes in the map decides the order in which fields are filled.
				// Unknown attributes are kept in that same order.
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					case "noAdjustHandles":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noAdjustHandles, att);
						break;
					case "noChangeArrowheads":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeArrowheads, att);
						break;
					case "noChangeAspect":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeAspect, att);
						break;
					case "noChangeShapeType":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeShapeType, att);
						break;
					case "noEditPoints":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noEditPoints, att);
						break;
					case "noGrp":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noGrp, att);
						break;
					case "noMove":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noMove, att);
						break;
					case "noResize":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noResize, att);
						break;
					case "noRot":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noRot, att);
						break;
					case "noSelect":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noSelect, att);
						break;
					case "noTextEdit":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noTextEdit, att);
						break;
					default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			//Element Childrens
			XlsxNodeList childnodelist = new XlsxNodeList((XmlElement)node.node);
			attnum = childnodelist.length;
			XlsxNode childnode;
			for(index = 0; index < attnum; index++)
			{
				if(!childnodelist.GetItem(index, false)) return false;
				if (childnodelist.currentItem.nodeType != XmlNodeType.Element) { continue; } // it's not an element node, go to next one
				childnode = childnodelist.currentItem;
				switch(childnode.sName)
				{
					// The ext child has no comma space, but it reads the same as the other child
					// cases.
					case "a:ext":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext,childnode);
						break;
					default:
						this.AppendDefaultNodeList(childnode);
						break;
				}//end of switch(childnode.sName)
			} // end of for(index = 0; index<attnum; index++) 

			return true;
		} //end of internal override bool GetElementData(XlsxNode node)
		internal override bool GetElementData(XmlReader reader)
		{
			this.SetOriginalNodeName(reader);
			//Element Atribute 
			if(reader.HasAttributes)
			{
				int	attrCount = reader.AttributeCount;
				for(int i=0; i<attrCount; i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "noAdjustHandles":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noAdjustHandles, reader);
							break;
						case "noChangeArrowheads":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeArrowheads, reader);
							break;
						case "noChangeAspect":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeAspect, reader);
							break;
						case "noChangeShapeType":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noChangeShapeType, reader);
							break;
						case "noEditPoints":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noEditPoints, reader);
							break;
						case "noGrp":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noGrp, reader);
							break;
						case "noMove":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noMove, reader);
							break;
						case "noResize":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noResize, reader);
							break;
						case "noRot":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noRot, reader);
							break;
						case "noSelect":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noSelect, reader);
							break;
						case "noTextEdit":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.noTextEdit, reader);
							break;
						default:
							this.LearnAttribute(reader.Name , reader.Value);
							break;
					}// end of switch(reader.Name)
				} // end of for(i=0; i<attrCount; i++)
				//return back to element, otherwise reader is at the attribute level
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			
			//if the element is an empty element then there is nothing else to do
			if (reader.IsEmptyElement) return true;

			//Element Childrens
			while(reader.Read())
			{
				// This stops at this element's end tag, given that the ext handler and the default
				// handler each consume their whole subtree.
				if (reader.NodeType == XmlNodeType.EndElement) break;
				else if (reader.NodeType == XmlNodeType.Element)
				{
					switch(reader.Name)
					{
						case "a:ext":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext,reader);
							break;
						default:
							this.AppendDefaultNodeListXml(reader);// We are not going to recognized element, get it as default
							break;
					} // end of switch(childnode.sName)
				}//end of if(reader.NodeType == XmlNodeType.Element){ and else if (reader.NodeType == XmlNodeType.EndElement)
			}  // end of while(reader.Read())
			return true;
		} // end of internal override bool GetElementData(XmlReader reader)
	} 

	/// <summary>
	/// Non-visual shape properties: the text box flag plus an optional ext child and an optional
	/// spLocks child.
	/// </summary>
	internal class CT_cNvSpPr:XlsxBase
	{
		internal XlsxBaseAttr txBox;
		internal CT_ext ext;
		internal CT_spLocks spLocks;
		//
		public CT_cNvSpPr() {
		}
		public CT_cNvSpPr(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_cNvSpPr(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			// The reader is expected to sit on the cNvSpPr start tag. Once the read is done it is
			// left on the matching end tag, or on the start tag if the element is empty.
			this.GetElementData(reader);
		}
		//
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing) // if disposing then object is clean to reuse
				{
					this.ext = null;
					this.spLocks = null;
				}
			}
			base.Dispose(disposing);
		}
		//
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					case "txBox":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.txBox, att);
						break;
					default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			//Element Childrens
			XlsxNodeList childnodelist = new XlsxNodeList((XmlElement)node.node);
			attnum = childnodelist.length;
			XlsxNode childnode;
			for(index = 0; index < attnum; index++)
			{
				if(!childnodelist.GetItem(index, false)) return false;
				if (childnodelist.currentItem.nodeType != XmlNodeType.Element) { continue; } // it's not an element node, go to next one
				childnode = childnodelist.currentItem;
				switch(childnode.sName)
				{
					case "a:ext":
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext, childnode);
						break;
					case "a:spLocks":
						// spLocks is read by its own class, which keeps its own unknown attributes
						// and children.
						this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.spLocks, childnode);
						break;
					default:
						this.AppendDefaultNodeList(childnode);
						break;
				}//end of switch(childnode.sName)
			} // end of for(index = 0; index<attnum; index++) 

			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			this.SetOriginalNodeName(reader);
			//Element Atribute 
			if(reader.HasAttributes)
			{
				int	attrCount = reader.AttributeCount;
				for(int i=0; i<attrCount; i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "txBox":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.txBox, reader);
							break;
						default:
							this.LearnAttribute(reader.Name , reader.Value);
							break;
					}// end of switch(reader.Name)
				} // end of for(i=0; i<attrCount; i++)
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			
			//if the element is an empty element then there is nothing else to do
			if (reader.IsEmptyElement) return true;

			//Element Childrens
			while(reader.Read())
			{
				// The same end tag rule applies here as for the other classes: each child must be
				// read fully before the loop continues.
				if (reader.NodeType == XmlNodeType.EndElement) break;
				else if (reader.NodeType == XmlNodeType.Element)
				{
					switch(reader.Name)
					{
						case "a:ext":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.ext,reader);
							break;
						case "a:spLocks":
							this.GET_ELEMNTDATA_MACRO_CHILD_NODE(ref this.spLocks,reader);
							break;
						default:
							this.AppendDefaultNodeListXml(reader);// We are not going to recognized element, get it as default
							break;
					} // end of switch(childnode.sName)
				}//end of if(reader.NodeType == XmlNodeType.Element){ and else if (reader.NodeType == XmlNodeType.EndElement)
			}  // end of while(reader.Read())
			return true;
		}

		
	}//end CT_cNvSpPr:XlsxBase

	/// <summary>
	/// Client data flags. Only attributes are read here, so this class holds no child fields to
	/// clear on dispose.
	/// </summary>
	internal class CT_clientData: XlsxBaseDrw
	{
		internal XlsxBaseAttr fLocksWithSheet;	//optional 
		internal XlsxBaseAttr fPrintsWithSheet; //optional 

		//
		public CT_clientData() {
		}
		public CT_clientData(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		public CT_clientData(XmlReader reader, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(reader);
		}

		/// <summary>
		/// Only attributes are read from the node; child nodes are not visited.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					case "fLocksWithSheet":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fLocksWithSheet,att);
						break;
					case "fPrintsWithSheet":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fPrintsWithSheet,att);
						break;
					default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			
			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			this.SetOriginalNodeName(reader);
			// An element with no attributes leaves both fields null.
			if(reader.HasAttributes)
			{
				//Element Atribute 
				int	attrCount = reader.AttributeCount;

				for(int i=0; i<attrCount; i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "fLocksWithSheet":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fLocksWithSheet,reader);
							break;
						case "fPrintsWithSheet":
							this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fPrintsWithSheet,reader);
							break;
						default:
							this.LearnAttribute(reader.Name , reader.Value);
							break;
					}// end of switch(reader.Name)
				} // end of for(i=0; i<attrCount; i++)
				// The reader returns to the element start tag. Nothing after the attributes is
				// read by this method.
				reader.MoveToElement();
			}// end of if(reader.HasAttributes)
			// The reader is not moved past the element here. It is left on the start tag.
			return true;
		}
	}//end CT_clientData:XlsxBaseDrw

	/// <summary>
	/// A guide formula given by name and formula text. Both are stored as raw strings and never
	/// evaluated. There is no reader constructor, so guides are built only from DOM nodes.
	/// </summary>
	internal class CT_gd:  XlsxBase
	{
		internal XlsxBaseAttr fmla;
		internal XlsxBaseAttr name;
		//
		public CT_gd()
		{
		}
		public CT_gd(XlsxNode node, XlsxBase p):
			base()
		{
			this.SetParent(p, null);
			this.GetElementData(node);
		}
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);
			XlsxAttributeNodeMap anm = new XlsxAttributeNodeMap(node.node);
			int attnum = anm.length;
			int index;
			//Element Atribute 
			for(index = 0; index < attnum; index++)
			{
				if (!anm.GetItem(index)) return false;
				XlsxAttribute att = anm.currentItem;
				switch(att.sName)
				{
					// The formula text is stored as it stands, and its operators and arguments are
					// not checked.
					case "fmla":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.fmla, att);
						break;
					case "name":
						this.GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.name, att);
						break;
					default:
						this.LearnAttribute(att.sName, att.sValue, null);
						break;
				}//end of switch(att.sName)
			}// end of for(index = 0; index<attnum; index++) 
			// A guide with no attributes still returns true, and both fields are left null.
			return true;
		} //end of internal override bool GetElementData(XlsxNode node)
	} 
}
