/*
 * Models the drawing and comment parts of a spreadsheet package as objects that mirror their XML
 * elements. Each class reads one element from either an XlsxNode tree or a forward-only XmlReader.
 * Recognised attributes and children go into typed fields or child arrays, and anything else is
 * kept through LearnAttribute and the default node lists. CT_wsDr holds drawing anchors and can
 * build a new two-cell anchor with its position markers, picture or shape, and client data.
 * CT_comments, CT_commentList and CT_comment carry cell comments and shift or drop their cell
 * references when rows or columns change. The builders and address changes call SetModify, and
 * both SetElementData overrides write only when that flag is set.
 */
using System;
using System.Xml;

namespace JalvoRia.Xlsx
{
	//--------------------------------------------------------
	// CT_graphicFrame
	//--------------------------------------------------------
	internal class CT_graphicFrame : XlsxBaseDrw
	{
		/// <summary>
		/// Stays null unless the element carries a macro attribute, because that case is the only
		/// place either parser assigns it.
		/// </summary>
		internal XlsxBaseAttr macro;                            // optional	ST_MacroName

		/// <summary>
		/// graphic, nvGraphicFramePr and xfrm are each assigned only when their own child element
		/// is met, so a frame whose XML lacks one of them leaves that field null.
		/// </summary>
		internal CT_graphic graphic;                        // 1-1	CT_graphic
		internal CT_nvGraphicFramePr nvGraphicFramePr;      // 1-1	non visual frame properties

		internal CT_xfrm xfrm;                              // 1-1	transformed position location

		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_graphicFrame() : base()
		{
			// Every constructor tags the object with its draw kind first, so an empty frame built
			// in code is marked GraphicFrame just like a parsed one.
			this.optionParam = XlsxDrawType.GraphicFrame;
		}
		public CT_graphicFrame(XlsxNode node, XlsxBase p) : base()
		{
			this.optionParam = XlsxDrawType.GraphicFrame;
			// The parent link is set before parsing begins, so it is already in place while the
			// child helpers run.
			this.SetParent(p, null);
			GetElementData(node);
		}
		public CT_graphicFrame(XmlReader reader, XlsxBase p) : base()
		{
			this.optionParam = XlsxDrawType.GraphicFrame;
			this.SetParent(p, null);
			GetElementData(reader);
		}

		/// <summary>
		/// References are dropped only on an explicit dispose that has not already run;
		/// base.Dispose is called in every case so the base class can finish its own cleanup.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					graphic = null;
					nvGraphicFramePr = null;
					xfrm = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			// The source element's name is recorded before any attribute or child is read.
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				// A failed fetch aborts the whole parse with false; attributes handled before the
				// failure stay assigned.
				if (attrMap.GetItem(i) == false) return false;
				XlsxAttribute xmlAttr = attrMap.currentItem;
				switch (xmlAttr.sName)
				{
					case "macro":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, xmlAttr);
						break;
					default:
						// Unrecognised attributes are handed to LearnAttribute with their name and
						// value instead of being dropped.
						LearnAttribute(xmlAttr.sName, xmlAttr.sValue, null, false);
						break;
				}
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			// count is reused for the child list after it has served the attribute loop.
			count = list.length;
			for (int j = 0; j < count; j++)
			{
				if (list.GetItem(j, false) == false) return false;
				// Text, whitespace and other non-element nodes are skipped; only elements are
				// matched by name.
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "a:graphic":
						// The field is passed by ref so the helper can assign the parsed child
						// object to it.
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref graphic, child);
						break;
					case "xdr:nvGraphicFramePr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvGraphicFramePr, child);
						break;
					case "xdr:xfrm":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref xfrm, child);
						break;
					default:
						// Unknown child elements are passed to AppendDefaultNodeList rather than
						// discarded.
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			// This is the streaming counterpart of the node-based parser and matches the same
			// names, but it reads attributes and children straight off the XmlReader.
			SetOriginalNodeName(reader);

			// node所属属性
			if (reader.HasAttributes)
			{
				int count = reader.AttributeCount;
				for (int i = 0; i < count; i++)
				{
					// Attributes are visited by index, which moves the reader off the element onto
					// each attribute in turn.
					reader.MoveToAttribute(i);
					switch (reader.Name)
					{
						case "macro":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, reader);
							break;
						default:
							LearnAttribute(reader.Name, reader.Value, null, false);
							break;
					}
				}
				// The reader must return to the element node; IsEmptyElement and the Read loop
				// below rely on it being positioned there.
				reader.MoveToElement();
			}
			// A self-closing element has no EndElement, so reading on would consume the siblings
			// that follow it.
			if (reader.IsEmptyElement) return true;

			// node report
			while (reader.Read())
			{
				// The loop stops at the first EndElement it meets, so each child helper has to
				// leave the reader at the end of its own child; otherwise a child's end tag would
				// end this element early.
				if (reader.NodeType == XmlNodeType.EndElement) break;
				if (reader.NodeType != XmlNodeType.Element) continue;

				switch (reader.Name)
				{
					case "a:graphic":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref graphic, reader);
						break;
					case "xdr:nvGraphicFramePr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvGraphicFramePr, reader);
						break;
					case "xdr:xfrm":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref xfrm, reader);
						break;
					default:
						// Unknown children are kept through AppendDefaultNodeListXml, the
						// reader-side counterpart of AppendDefaultNodeList.
						AppendDefaultNodeListXml(reader, null);
						break;
				}
			}
			return true;
		}
	}

	//--------------------------------------------------------
	// CT_grpSp
	//--------------------------------------------------------
	internal class CT_grpSp : XlsxBaseDrw
	{
		/// <summary>
		/// Only the group's own property blocks get fields; its member shapes are collected as
		/// child arrays by the parsers.
		/// </summary>
		internal CT_grpSpPr grpSpPr;                        // 1-1	Group Shape Properties
		internal CT_nvGrpSpPr nvGrpSpPr;                    // 1-1	Non-Visual Properties for a Group Shape
		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_grpSp() : base()
		{
			// Marks this object as a Group draw item in every constructor.
			this.optionParam = XlsxDrawType.Group;
		}
		public CT_grpSp(XlsxNode node, XlsxBase p) : base()
		{
			this.optionParam = XlsxDrawType.Group;
			this.SetParent(p, null);
			GetElementData(node);
		}
		public CT_grpSp(XmlReader reader, XlsxBase p) : base()
		{
			this.optionParam = XlsxDrawType.Group;
			this.SetParent(p, null);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					grpSpPr = null;
					nvGrpSpPr = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				// Groups have no typed attributes, so every attribute goes to LearnAttribute.
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "xdr:grpSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref grpSpPr, child);
						break;
					case "xdr:nvGrpSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvGrpSpPr, child);
						break;
					case "xdr:graphicFrame":
						// Member drawing objects can repeat, so each is added to a child array
						// instead of a single field.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicFrame>(child);
						break;
					case "xdr:grpSp":
						// A nested xdr:grpSp is parsed by a new CT_grpSp, so groups inside groups
						// recurse to whatever depth the XML has.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_grpSp>(child);
						break;
					case "xdr:pic":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_pic>(child);
						break;
					case "xdr:sp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sp>(child);
						break;
					case "xdr:cxnSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_cxnSp>(child);
						break;
					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);

			// node所属属性
			if (reader.HasAttributes)
			{
				int count = reader.AttributeCount;
				for (int i = 0; i < count; i++)
				{
					reader.MoveToAttribute(i);
					// Every attribute is passed through LearnAttribute here as well, matching the
					// node-based path.
					LearnAttribute(reader.Name, reader.Value, null, false);
				}
				reader.MoveToElement();
			}
			if (reader.IsEmptyElement) return true;

			// node report
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement) break;
				if (reader.NodeType != XmlNodeType.Element) continue;

				switch (reader.Name)
				{
					case "xdr:grpSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref grpSpPr, reader);
						break;
					case "xdr:nvGrpSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvGrpSpPr, reader);
						break;
					case "xdr:graphicFrame":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicFrame>(reader);
						break;
					case "xdr:grpSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_grpSp>(reader);
						break;
					case "xdr:pic":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_pic>(reader);
						break;
					case "xdr:sp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sp>(reader);
						break;
					case "xdr:cxnSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_cxnSp>(reader);
						break;
					default:
						AppendDefaultNodeListXml(reader, null);
						break;
				}
			}
			return true;
		}
	}

	//--------------------------------------------------------
	// CT_twoCellAnchor
	//--------------------------------------------------------
	internal class CT_twoCellAnchor : XlsxBase
	{
		/// <summary>
		/// Filled from the editAs attribute when parsing, or created directly by
		/// CT_wsDr.CreateTwoCellAnchor for new anchors.
		/// </summary>
		internal XlsxBaseAttr editAs;                           // optional	ST_EditAs

		// 7.3.6.1 Anchors
		internal CT_clientData clientData;                  // 1-1	Client Data

		// <xsd:group ref="EG_Position" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="from" type="CT_Marker" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="to" type="CT_Marker" maxOccurs="1" minOccurs="1"/>
		internal CT_from from;      // 位置
		/// <summary>
		/// Both markers use CT_from, so CreateFrom builds either one and only the tag name passed
		/// in tells them apart.
		/// </summary>
		internal CT_from to;        // 位置

		// <xsd:group ref="EG_ObjectChoices" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="graphicFrame" type="CT_GraphicalObjectFrame" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="grpSp" type="CT_GroupShape" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="sp" type="CT_Shape" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="pic" type="CT_Picture" maxOccurs="1" minOccurs="1"/>
		//	元：<xsd:element name="cxnSp" type="CT_Connector" maxOccurs="1" minOccurs="1"/>

		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_twoCellAnchor() : base() { }
		/// <summary>
		/// Unlike the drawing classes, the anchor sets no optionParam; it derives straight from
		/// XlsxBase.
		/// </summary>
		public CT_twoCellAnchor(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}
		public CT_twoCellAnchor(XmlReader reader, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					// Only the three typed fields are cleared here; drawing objects kept in child
					// arrays are left to the base class.
					clientData = null;
					from = null;
					to = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				XlsxAttribute xmlAttr = attrMap.currentItem;

				switch (xmlAttr.sName)
				{
					case "editAs":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref editAs, xmlAttr);
						break;
					default:
						LearnAttribute(xmlAttr.sName, xmlAttr.sValue, null, false);
						break;
				}
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int j = 0; j < count; j++)
			{
				if (list.GetItem(j, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "xdr:from":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref from, child);
						break;
					case "xdr:to":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref to, child);
						break;
					case "xdr:graphicFrame":
						// Each of the five drawing object kinds is collected into a child array
						// rather than a typed field.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicFrame>(child);
						break;
					case "xdr:grpSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_grpSp>(child);
						break;
					case "xdr:pic":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_pic>(child);
						break;
					case "xdr:sp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sp>(child);
						break;
					case "xdr:cxnSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_cxnSp>(child);
						break;
					case "xdr:clientData":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_clientData>(child);
						break;
					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);

			// node所属属性
			if (reader.HasAttributes)
			{
				int count = reader.AttributeCount;
				for (int i = 0; i < count; i++)
				{
					reader.MoveToAttribute(i);
					switch (reader.Name)
					{
						case "editAs":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref editAs, reader);
							break;
						default:
							LearnAttribute(reader.Name, reader.Value, null, false);
							break;
					}
				}
				reader.MoveToElement();
			}
			// An anchor written as a self-closing element keeps only its attributes.
			if (reader.IsEmptyElement) return true;

			// node report
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement) break;
				if (reader.NodeType != XmlNodeType.Element) continue;

				switch (reader.Name)
				{
					case "xdr:from":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref from, reader);
						break;
					case "xdr:to":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref to, reader);
						break;
					case "xdr:graphicFrame":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicFrame>(reader);
						break;
					case "xdr:grpSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_grpSp>(reader);
						break;
					case "xdr:pic":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_pic>(reader);
						break;
					case "xdr:sp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sp>(reader);
						break;
					case "xdr:cxnSp":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_cxnSp>(reader);
						break;
					case "xdr:clientData":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_clientData>(reader);
						break;
					default:
						AppendDefaultNodeListXml(reader, null);
						break;
				}
			}
			return true;
		}

		//----------------------------------------------------
		// create child element
		//	children
		//		element anchorをCreate
		//	locked
		//----------------------------------------------------
		internal CT_from CreateFrom(string tagName, XlsxDrawPos drawPos)
		{
			CT_from from = new CT_from();
			from.SetParent(this, tagName);
			// The marker is attached through AppendDefaultNodeList, not AddChild, so it does not
			// join the child array that holds drawing objects.
			AppendDefaultNodeList(null, from);

			// col
			from.col = from.CreateChild("xdr:col");
			from.colOff = from.CreateChild("xdr:colOff");
			from.row = from.CreateChild("xdr:row");
			from.rowOff = from.CreateChild("xdr:rowOff");

			from.col.nodeValue = drawPos.col.ToString();
			from.colOff.nodeValue = drawPos.colOff.ToString();
			from.row.nodeValue = drawPos.row.ToString();
			from.rowOff.nodeValue = drawPos.rowOff.ToString();
			// Marks the anchor as changed so the drawing part is written back.
			SetModify();
			return from;
		}

		// pic ------------------------------------
		internal CT_pic CreatePic(string tagName, XlsxDrawValue drawValue)
		{
			CT_pic pic = new CT_pic();
			pic.SetParent(this, tagName);
			// The picture is added as a child before its parts are created, so it is already part
			// of the anchor when CreateNvPicPr and the other builders run.
			AddChild(pic, -1, null);

			pic.nvPicPr = pic.CreateNvPicPr("xdr:nvPicPr", drawValue);
			pic.blipFill = pic.CreateBlipFill("xdr:blipFill", drawValue);
			pic.spPr = pic.CreateSpPr("xdr:spPr", drawValue);
			SetModify();
			return pic;
		}

		// sp ------------------------------------
		internal CT_sp CreateSp(string tagName, XlsxDrawValue drawValue)
		{
			CT_sp sp = new CT_sp();
			sp.SetParent(this, tagName);
			AddChild(sp, -1, null);

			sp.nvSpPr = sp.CreateNvSpPr("xdr:nvSpPr", drawValue);
			sp.spPr = sp.CreateSpPr("xdr:spPr", drawValue);
			sp.style = sp.CreateStyle("xdr:style", drawValue);
			// Without isTextBox the shape gets no txBody, so it carries no text.
			if (drawValue.isTextBox)
			{
				sp.txBody = sp.CreateTxBody("xdr:txBody", drawValue);
			}
			SetModify();
			return sp;
		}

		// clientData ------------------------------------
		internal CT_clientData CreateClientData(string tagName, XlsxDrawValue drawValue)
		{
			CT_clientData clientData = new CT_clientData();
			clientData.SetParent(this, tagName);
			AddChild(clientData, -1, null);
			SetModify();
			return clientData;
		}
	}

	//--------------------------------------------------------
	// cls secion
	//--------------------------------------------------------
	internal class CT_wsDr : XlsxBase
	{
		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_wsDr() : base() { }
		/// <summary>
		/// Only a node-based constructor exists here, so the drawing root cannot be read from an
		/// XmlReader.
		/// </summary>
		public CT_wsDr(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					// Each anchor becomes a CT_twoCellAnchor in the child array.
					case "xdr:twoCellAnchor":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(child);
						break;

					case "xdr:oneCellAnchor":
						// One-cell anchors are parsed with the same class as two-cell anchors.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_twoCellAnchor>(child);       // 7.6.2.3 CT_twoCellAnchor
						break;

					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}

		//----------------------------------------------------
		// put xml node data
		//	children
		//		element anchorをCreate
		//	locked
		//----------------------------------------------------
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			if (!this.modify) return true;
			XlsxNodeList list = new XlsxNodeList(domParam.root);
			list.RemoveChild(null);
			return base.SetDefaultElementData(domParam, baseElement);
		}

		// twoCellAnchor ------------------------------------
		internal CT_twoCellAnchor CreateTwoCellAnchor(string tagName, string editAs, XlsxDrawValue drawValue)
		{
			//------ create xdr:twoCellAnchor ------------------------
			CT_twoCellAnchor twoCellAnchor = new CT_twoCellAnchor();
			// The attribute object must exist before its value is set and before LearnAttribute
			// receives it.
			twoCellAnchor.editAs = new XlsxBaseAttr();
			twoCellAnchor.SetParent(this, tagName);
			twoCellAnchor.editAs.value = editAs;

			// The attribute is registered as an object with a null string value; its text lives in
			// editAs.value.
			twoCellAnchor.LearnAttribute("editAs", null, twoCellAnchor.editAs, false);
			// The anchor is added to this root before its children are built, so each child
			// builder runs on an anchor that already has its parent.
			AddChild(twoCellAnchor, -1, null);

			// from 基準となるセル
			twoCellAnchor.from = twoCellAnchor.CreateFrom("xdr:from", drawValue.from);
			twoCellAnchor.to = twoCellAnchor.CreateFrom("xdr:to", drawValue.to);

			// Only Picture and Shape create a drawing object; for Connect, Group and GraphicFrame
			// the anchor gets only its markers and clientData.
			switch (drawValue.DrawType)
			{
				case XlsxDrawType.Picture:
					twoCellAnchor.CreatePic("xdr:pic", drawValue);
					break;
				case XlsxDrawType.Shape:
					twoCellAnchor.CreateSp("xdr:sp", drawValue);
					break;
				case XlsxDrawType.Connect:
					break;
				case XlsxDrawType.Group:
					break;
				case XlsxDrawType.GraphicFrame:
					break;
			}
			twoCellAnchor.CreateClientData("xdr:clientData", drawValue);
			// SetModify is called on the root as well as inside each builder, so SetElementData
			// writes the new anchor out.
			SetModify();
			return twoCellAnchor;
		}
	}

	//--------------------------------------------------------
	// CT_text
	//--------------------------------------------------------
	internal class CT_text : XlsxBase
	{
		/// <summary>
		/// Set from a single t child; r children go into the child array instead.
		/// </summary>
		internal CT_t t;                            // optional	Text

		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_text() : base() { }
		public CT_text(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					t = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					// Rich text runs can repeat, so each r element is added to the child array.
					case "r":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_r>(child);
						break;
					case "t":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref t, child);
						break;
					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}
	}

	//--------------------------------------------------------
	// CT_comment
	//--------------------------------------------------------
	internal class CT_comment : XlsxBase
	{
		/// <summary>
		/// Holds the comment's cell address from the ref attribute; SetRef and ChangeAddress parse
		/// and rewrite it.
		/// </summary>
		internal XlsxBaseAttr reference;                            // optional	Reference
		internal CT_text text;                                  // 1-1	
		//---------------------------------------------
		// fake element
		internal int ry;        // (row*unitV) + rowOff
		/// <summary>
		/// Set by SetRef together with ry; SetRef sets it back to -1 whenever the parse fails.
		/// </summary>
		internal int rx;        // (col*unitH) + colOff

		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_comment() : base() { }
		public CT_comment(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					text = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				XlsxAttribute xmlAttr = attrMap.currentItem;

				switch (xmlAttr.sName)
				{
					case "ref":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, xmlAttr);
						break;
					default:
						LearnAttribute(xmlAttr.sName, xmlAttr.sValue, null, false);
						break;
				}
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "text":
						// Text children go into the child array; the text field itself is not
						// assigned by this parser.
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_text>(child);
						break;

					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}

			// 元リンク用属性値の確保
			SetRef();
			return true;
		}

		//----------------------------------------------------
		// 元リンク用属性値の確保
		//----------------------------------------------------
		internal void SetRef()
		{
			// Both start at -1, so a failed parse still leaves a defined value.
			this.rx = this.ry = -1;
			int sheetNo = 0;
			// On failure only rx is forced back to -1, so rx is the value to test.
			if (XlsxShared.A1toXY(this.reference.value, ref rx, ref ry, ref sheetNo) == false) rx = -1;
		}

		//----------------------------------------------------
		// ChangeAddress
		//	■Index Specification
		//	base ---- baseX, baseY
		//	move --- from orgX, orgY to newX, newY. and (moveXCount, moveYCount) = (newX-orgX, newY-orgY)
		//	delete -- (orgX, orgY) to (endX, endY). and (deleteXCount, deleteYCount) = (endX-orgX+1, endY-orgY+1)
		//
		//	delete time - delete rangeにかかる場合は、それぞれIndex値がdeleteXCount, deleteYCountに変更される
		//	move time   - move時のbase index は削除される
		//	-1は、変化せず！
		// change  0 - no effect
		//         1 - address change
		//         2 - erase
		//---------------------------------------------
		internal int ChangeAddress(
			int baseX,	int baseY,
			int deleteXCount, int deleteYCount, 
			int moveXCount, int moveYCount
			)
		{
			// A comment without a valid ref attribute is left alone and reported as unaffected.
			if (XlsxBaseAttr.IsValid(this.reference) == false) return 0;

			int orgX = -1;
			int orgY = -1;
			int endX = -1;
			int endY = -1;
			int sheetNo = 0;
			// An address that A1toXY cannot parse is also reported as unaffected.
			if (XlsxShared.A1toXY(this.reference.value, ref orgX, ref orgY, ref sheetNo) == false) return 0;
			// The end point equals the start, so the call treats the comment as a one-cell range.
			endX = orgX;
			endY = orgY;
			int status = FormulaCtrl.ChangeAddressXYW(
				baseX, baseY,
				deleteXCount, deleteYCount,
				moveXCount, moveYCount,
				ref orgX, ref orgY, 3,
				ref endX, ref endY, 3, false
			);
			// Statuses 0 and 2 return before the address is rewritten; for 2 the caller removes
			// the comment.
			if ((status == 0) || (status == 2)) return status;
			//-------------------------------
			XlsxShared.Cells cell = new XlsxShared.Cells();
			// The shifted indexes are turned back into a cell name and stored as the new ref
			// value.
			cell.SetXY(orgX, orgY);
			this.reference.value = cell.GetName();
			//---------------------
			SetModify();
			return status;
		}
	}

	//--------------------------------------------------------
	// CT_commentList
	//--------------------------------------------------------
	internal class CT_commentList : XlsxBase
	{
		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_commentList() : base() { }
		public CT_commentList(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}
		
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "comment":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_comment>(child);
						break;

					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}

		//----------------------------------------------------
		// ChangeAddress
		//	■Index Specification
		//	base ---- baseX, baseY
		//	move --- from orgX, orgY to newX, newY. and (moveXCount, moveYCount) = (newX-orgX, newY-orgY)
		//	delete -- (orgX, orgY) to (endX, endY). and (deleteXCount, deleteYCount) = (endX-orgX+1, endY-orgY+1)
		//
		//	delete time - delete rangeにかかる場合は、それぞれIndex値がdeleteXCount, deleteYCountに変更される
		//	move time   - move時のbase index は削除される
		//	-1は、変化せず！
		//---------------------------------------------
		internal bool ChangeAddress(
			int baseX,	int baseY,
			int deleteXCount, int deleteYCount, 
			int moveXCount, int moveYCount
			)
		{
			// count is read once and then reduced by hand as entries are removed, so it stays
			// equal to the list length.
			int count = GetMainChildCount();
			for (int i = 0; i < count; i++)
			{
				// The cast requires every entry in mainNodeList to be a CT_comment.
				CT_comment comment = (CT_comment)mainNodeList[i];
				if (comment != null)
				{
					int ret = comment.ChangeAddress(baseX, baseY, deleteXCount,deleteYCount, moveXCount,moveYCount);
					// Status 2 means the comment's cell was deleted, so the entry is removed from
					// the list.
					if (ret == 2)
					{ // 削除
						comment = null;
						mainNodeList.RemoveAt(i);
						// Stepping i back re-checks the slot the removal just filled. For example,
						// with three comments where the one at index 1 returns 2, it is removed, i
						// goes back to 0 and then up to 1 and count becomes 2, so the former third
						// comment, now at index 1, is still processed.
						i--;count--;
					}
				}
			}
			return true;
		}
	}

	//--------------------------------------------------------
	// CT_comments
	//--------------------------------------------------------
	internal class CT_comments : XlsxBase
	{
		internal CT_commentList commentList;                // 1-1	CT_CommentList
		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_comments() : base() { }
		public CT_comments(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					commentList = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, false) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "commentList":
						// commentList is a single field; a second commentList element would be
						// passed to the helper with the same field.
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref commentList, child);
						break;

					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}

		//----------------------------------------------------
		// put xml node data
		//----------------------------------------------------
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			if (!this.modify) return true;
			XlsxNodeList list = new XlsxNodeList(domParam.root);
			list.RemoveChild(null);
			return base.SetDefaultElementData(domParam, baseElement);
		}

		//----------------------------------------------------
		// ChangeAddress
		//	■Index Specification
		//	base ---- baseX, baseY
		//	move --- from orgX, orgY to newX, newY. and (moveXCount, moveYCount) = (newX-orgX, newY-orgY)
		//	delete -- (orgX, orgY) to (endX, endY). and (deleteXCount, deleteYCount) = (endX-orgX+1, endY-orgY+1)
		//
		//	delete time - delete rangeにかかる場合は、それぞれIndex値がdeleteXCount, deleteYCountに変更される
		//	move time   - move時のbase index は削除される
		//	-1は、変化せず！
		//---------------------------------------------
		internal bool ChangeAddress(
			int baseX,	int baseY,
			int deleteXCount, int deleteYCount, 
			int moveXCount, int moveYCount
			)
		{
			if (this.commentList == null) return false;
			return this.commentList.ChangeAddress(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount);
		}
	}

	//--------------------------------------------------------
	// CT_rPh
	//--------------------------------------------------------
	internal class CT_rPh : XlsxBase
	{
		/// <summary>
		/// eb and sb are filled from their attributes only by the node-based parser.
		/// </summary>
		internal XlsxBaseAttr eb;                           // optional	Phonetic End Bottom position
		internal XlsxBaseAttr sb;                           // optional	Phonetic Start Bottom position

		/// <summary>
		/// The phonetic text element, set from the t child by both parsers.
		/// </summary>
		internal CT_t t;                                // 1-1	Phonetic Text

		//----------------------------------------------------
		// constractor
		//----------------------------------------------------
		public CT_rPh() : base() { }
		public CT_rPh(XlsxNode node, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(node);
		}
		/// <summary>
		/// The reader constructor parses immediately, just as the node constructor does.
		/// </summary>
		public CT_rPh(XmlReader reader, XlsxBase p) : base()
		{
			this.SetParent(p, null);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					t = null;
				}
			}
			base.Dispose(disposing);
		}

		//----------------------------------------------------
		// get xml node data
		//----------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			this.SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int count = attrMap.length;
			for (int i = 0; i < count; i++)
			{
				if (attrMap.GetItem(i) == false) return false;
				XlsxAttribute xmlAttr = attrMap.currentItem;

				switch (xmlAttr.sName)
				{
					case "eb":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref eb, xmlAttr);
						break;

					case "sb":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sb, xmlAttr);
						break;

					default:
						LearnAttribute(xmlAttr.sName, xmlAttr.sValue, null, false);
						break;
				}
			}

			// childnode
			XlsxNodeList list = new XlsxNodeList((XmlElement)node.node);
			count = list.length;
			for (int i = 0; i < count; i++)
			{
				if (list.GetItem(i, true) == false) return false;
				if (list.currentItem.nodeType != XmlNodeType.Element) continue;
				XlsxNode child = list.currentItem;

				switch (child.sName)
				{
					case "t":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref t, child);
						break;
					default:
						AppendDefaultNodeList(child, null);
						break;
				}
			}
			return true;
		}
		/// <summary>
		/// This streaming parser matches only the t child; every attribute goes through
		/// LearnAttribute.
		/// </summary>
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);

			// node所属属性
			if (reader.HasAttributes)
			{
				int count = reader.AttributeCount;
				for (int i = 0; i < count; i++)
				{
					reader.MoveToAttribute(i);
					LearnAttribute(reader.Name, reader.Value, null, false);
				}
				reader.MoveToElement();
			}
			// A self-closing element ends here, so no following sibling is read as its child.
			if (reader.IsEmptyElement) return true;

			// node report
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement) break;
				if (reader.NodeType != XmlNodeType.Element) continue;

				switch (reader.Name)
				{
					case "t":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref t, reader);
						break;
					default:
						AppendDefaultNodeListXml(reader, null);
						break;
				}
			}
			return true;
		}
	}
}
