using System;
using System.Xml;
using System.Collections.Generic;
using System.IO;

namespace JalvoRia.Xlsx
{
	//================================================================
	//fileVersion
	//================================================================
	internal class CT_fileVersion : XlsxBase
	{
		//属性データ配列
		internal XlsxBaseAttr appName;		//continue $fileVersion [@appName,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr lastEdited;		//continue $fileVersion [@lastEdited,     STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr lowestEdited;		//continue $fileVersion [@lowestEdited,   STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr rupBuild;		//continue $fileVersion [@rupBuild,       STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr typelibIID;		//continue $fileVersion [@typelibIID,     STRING_ATTRIBUTE,       Dummy,  0,1]

		//New初期化コンストラクタ
		public CT_fileVersion() { }

		//Loadコンストラクタ
		public CT_fileVersion(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap	attrMapper;							//attrArray array map for domNode
																		//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			for (int i = attrMapper.length, j = 0; j < i; j++)
			{
				// A failed attribute read stops the load at once and leaves the attributes read so
				// far in place.
				if (!attrMapper.GetItem(j) ) return false;
				XlsxAttribute att = attrMapper.currentItem;
				switch (att.sName)
				{
					case "appName":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref appName, att); break;
					case "lastEdited":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref lastEdited, att); break;
					case "lowestEdited":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref lowestEdited, att); break;
					case "rupBuild":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref rupBuild, att); break;
					case "typelibIID":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref typelibIID, att); break;
					default:
						// Attributes that are not listed are kept by name and value so they
						// survive when the file is saved again.
						LearnAttribute(att.sName, att.sValue);
						break;
				}
			}

			return true;
		}
	}

	//================================================================
	//workbookPr
	//================================================================
	internal class CT_workbookPr : XlsxBase
	{
		//属性データ配列
		internal XlsxBaseAttr allowRefreshQuery;			//continue $workbookPr [@allowRefreshQuery,       SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr audit;						//continue $workbookPr [@audit,           SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr backupFile;					//continue $workbookPr [@backupFile,      SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr checkCompatibility;			//continue $workbookPr [@checkCompatibility,      SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr date1904;						//continue $workbookPr [@date1904,        SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr defaultThemeVersion;			//continue $workbookPr [@defaultThemeVersion,     UNSIGNED_INT_ATTRIBUTE, Dummy,  0,1]
		internal XlsxBaseAttr filterPrivacy;				//continue $workbookPr [@filterPrivacy,   SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr hidePivotFieldList;			//continue $workbookPr [@hidePivotFieldList,      SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr promptedSolutions;			//continue $workbookPr [@promptedSolutions,       SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr publishItems;					//continue $workbookPr [@publishItems,    SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr saveExternalLinkValues;		//continue $workbookPr [@saveExternalLinkValues,  SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr showBorderUnselectedTables;	//continue $workbookPr [@showBorderUnselectedTables,      SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr showInkAnnotation;				//continue $workbookPr [@showInkAnnotation,       SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr showObjects;					//continue $workbookPr [@showObjects,     ST_objects,     Dummy,  0,1]
		internal XlsxBaseAttr showPivotChartFilter;			//continue $workbookPr [@showPivotChartFilter,    SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr updateLinks;					//continue $workbookPr [@updateLinks,     ST_updateLinks, Dummy,  0,1]
		internal XlsxBaseAttr vbName;						//continue $workbookPr [@vbName,          STRING_ATTRIBUTE,       Dummy,  0,1]

		//New初期化コンストラクタ
		public CT_workbookPr() { }

		//Loadコンストラクタ
		public CT_workbookPr(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap	attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			for (int i = attrMapper.length, j = 0; j < i; j++)
			{
				if (!attrMapper.GetItem(j) ) return false;
				XlsxAttribute att = attrMapper.currentItem;
				switch (att.sName)
				{
					case "defaultThemeVersion":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultThemeVersion, att); break;
					case "allowRefreshQuery":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref allowRefreshQuery, att); break;
					case "audit":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref audit, att); break;
					case "backupFile":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref backupFile, att); break;
					case "checkCompatibility":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref checkCompatibility, att); break;
					case "date1904":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref date1904, att); break;
					case "filterPrivacy":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref filterPrivacy, att); break;
					case "hidePivotFieldList":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidePivotFieldList, att); break;
					case "promptedSolutions":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref promptedSolutions, att); break;
					case "publishItems":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref publishItems, att); break;
					case "saveExternalLinkValues":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref saveExternalLinkValues, att); break;
					case "showBorderUnselectedTables":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showBorderUnselectedTables, att); break;
					case "showInkAnnotation":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showInkAnnotation, att); break;
					case "showObjects":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showObjects, att); break;
					case "showPivotChartFilter":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showPivotChartFilter, att); break;
					case "updateLinks":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref updateLinks, att); break;
					case "vbName":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref vbName, att); break;
					default:
						// Attributes that are not listed are kept so that they are written back
						// unchanged.
						LearnAttribute(att.sName, att.sValue);
						break;
				}
			}

			return true;
		}
	}

	//================================================================
	//calcPr
	//================================================================
	internal class CT_calcPr : XlsxBase
	{
		//属性データ配列
		internal XlsxBaseAttr calcCompleted;		//continue $calcPr [@calcCompleted,       ST_calcCompleted, Dummy,  0,1]
		internal XlsxBaseAttr calcId;		//continue $calcPr [@calcId,      ST_calcCompleted, Dummy,  0,1]
		internal XlsxBaseAttr calcMode;		//continue $calcPr [@calcMode,    ST_calMode,             Dummy,  0,1]
		internal XlsxBaseAttr calcOnSave;		//continue $calcPr [@calcOnSave,  CT_calcOnSave,          Dummy,  0,1]
		internal XlsxBaseAttr concurrentCalc;		//continue $calcPr [@concurrentCalc,      CT_calcConcurrent,      Dummy,  0,1]
		internal XlsxBaseAttr concurrentManualCount;		//continue $calcPr [@concurrentManualCount,      STRING_ATTRIBUTE,  Dummy,  0,1]
		internal XlsxBaseAttr fullCalcOnLoad;		//continue $calcPr [@fullCalcOnLoad,      CT_calcFullCalcOnLoad,  Dummy,  0,1]
		internal XlsxBaseAttr fullPrecision;		//continue $calcPr [@fullPrecision,       SCHEMA_BOOLEAN_ATTRIBUTE, Dummy,  0,1]
		internal XlsxBaseAttr iterate;		//continue $calcPr [@iterate,     SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr iterateCount;		//continue $calcPr [@iterateCount,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr iterateDelta;		//continue $calcPr [@iterateDelta,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr refMode;		//continue $calcPr [@refMode,     ST_refMode,             Dummy,  0,1]

		//New初期化コンストラクタ
		public CT_calcPr() { }

		//Loadコンストラクタ
		public CT_calcPr(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap	attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			for (int i = attrMapper.length, j = 0; j < i; j++)
			{
				if (!attrMapper.GetItem(j) ) return false;
				XlsxAttribute att = attrMapper.currentItem;
				switch (att.sName)
				{
					case "calcCompleted":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref calcCompleted, att); break;
					case "calcId":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref calcId, att); break;
					case "calcMode":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref calcMode, att); break;
					case "calcOnSave":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref calcOnSave, att); break;
					case "concurrentCalc":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref concurrentCalc, att); break;
					case "concurrentManualCount":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref concurrentManualCount, att); break;
					case "fullCalcOnLoad":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fullCalcOnLoad, att); break;
					case "fullPrecision":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fullPrecision, att); break;
					case "iterate":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref iterate, att); break;
					case "iterateCount":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref iterateCount, att); break;
					case "iterateDelta":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref iterateDelta, att); break;
					case "refMode":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref refMode, att); break;
					default:
						// Attributes that are not listed are kept so that they are written back
						// unchanged.
						LearnAttribute(att.sName, att.sValue);
						break;
				}
			}

			return true;
		}

	}

	//================================================================
	//Relationship
	//================================================================
	internal class CT_Relationship : XlsxBase
	{
		//属性データ配列
		internal XlsxBaseAttr Id;				//continue $Relationship [@Id,            STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr Target;			//continue $Relationship [@Target,        STRING_ATTRIBUTE,       BookData,   0,1]
		internal XlsxBaseAttr TargetMode;		//continue $Relationship [@TargetMode,    ST_TargetMode,          Dummy,  0,1]
		internal XlsxBaseAttr Type;				//continue $Relationship [@Type,          STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XmlsEntry xmlsEntry;	

		//New初期化コンストラクタ
		public CT_Relationship()
		{
		}

		//Loadコンストラクタ
		public CT_Relationship(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap	attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			for (int i = attrMapper.length, j = 0; j < i; j++)
			{
				if (!attrMapper.GetItem(j) ) return false;
				XlsxAttribute att = attrMapper.currentItem;
				switch (att.sName)
				{
					case "Id":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref Id, att); break;
					case "Target":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref Target, att); break;
					case "TargetMode":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref TargetMode, att); break;
					case "Type":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref Type, att); break;
					default:
						// Attributes that are not listed are kept so that they are written back
						// unchanged.
						LearnAttribute(att.sName, att.sValue);
						break;
				}
			}

			return true;
		}
	}

	//================================================================
	//Relationships
	//================================================================
	internal class CT_Relationships : XlsxBase
	{
		//属性データ配列
		internal int maxId = -1;
		//New初期化コンストラクタ
		public CT_Relationships()
		{
		}

		//Loadコンストラクタ
		public CT_Relationships(XlsxNode node, XlsxBase p = null)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxNodeList			nodeList;							//Temporary node function

			//child
			nodeList = new XlsxNodeList((XmlElement)node.node);
			for (int i = nodeList.length, j = 0; j < i; j++)
			{
				if (!nodeList.GetItem(j, false) ) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode childElementNode = nodeList.currentItem;
					switch (childElementNode.sName)
					{
						case "Relationship":
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_Relationship>(childElementNode); break;
						default:
							// Child elements that are not listed are kept as they are, so that
							// they survive when the file is saved again.
							AppendDefaultNodeList(childElementNode);
							break;
					}
				}
			}
			return true;
		}

		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			// A collection that has not changed is written back unchanged.
			if (!modify) return true;

			// The existing Relationship children are removed before being written again, so that
			// each child is not written twice.
			XlsxNodeList nodeList = new XlsxNodeList(domParam.root);
			nodeList.RemoveChild(null);
			return SetDefaultElementData(domParam, baseElement);
		}

		//
		//作れるか否かはリンク元の扱い次第
		//
		internal CT_Relationship CreateRelationship(string sType, string sTarget)
		{
			//新規IDで取得する
			CT_Relationship child = new CT_Relationship();
			child.Id = new XlsxBaseAttr();
			child.Type = new XlsxBaseAttr();
			child.Target = new XlsxBaseAttr();
			child.SetParent(this, "Relationship");


			//SearchRel関係はchildを登録する前に調べること。
			if (maxId == -1)
			{
				maxId = 0;
				int nc = GetMainChildCount();
				for (int i = 0; i < nc; i++)
				{
					CT_Relationship rel = (CT_Relationship)mainNodeList[i];
					if (XlsxBaseAttr.IsValid(rel.Id) )
					{
						RaiseMaxId(rel.Id.value);
					}
				}
			}
			// The new Id is one past the highest numeric "rId" suffix already seen, so existing
			// Ids are never reused. For example, existing rId1, rId7 and rIdW2 give maxId 7, and
			// the new relationship gets rId8.
			child.Id.value = String.Format("rId{0}", ++maxId);
			// A type that already starts with "http:" is stored as given. A short type such as
			// "worksheet" gets the officeDocument relationships namespace put in front of it.
			if (String.Compare(sType, 0, "http:", 0, 5) == 0)
			{
				child.Type.value = sType;
			}
			else
			{
				child.Type.value = String.Format("{0}{1}", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/", sType);
			}
			child.Target.value = sTarget;

			// Registering the three attributes is what makes them appear when the element is
			// written out. Setting the field values alone does not do this.
			child.LearnAttribute("Id", null, child.Id);
			child.LearnAttribute("Type", null, child.Type);
			child.LearnAttribute("Target", null, child.Target);

			AddChild(child);

			// Marks the collection as changed so that SetElementData rebuilds the part instead of
			// skipping it.
			SetModify();

			return child;
		}

		/// <summary>
		/// Raises maxId to the number after "rId" in id. Only Ids starting with "rId" are counted.
		/// Any other Id cannot clash with the generated "rIdN" form.
		/// </summary>
		private void RaiseMaxId(string id)
		{
			if (0 == String.Compare("rId", 0, id, 0, 3))
			{
				int no = 0;
				// If the text after "rId" is not a number (as in "rIdW2"), TryParse
				// leaves no at 0, so that Id does not raise maxId.
				int.TryParse(id.Substring(3), out no);
				if (maxId < no) maxId = no;
			}
		}

		//
		//作れるか否かはリンク元の扱い次第
		//
		internal CT_Relationship Import(CT_Relationship source, string sTarget)
		{
			CT_Relationship child = new CT_Relationship();
			child.Id = new XlsxBaseAttr();
			child.Type = new XlsxBaseAttr();
			child.Target = new XlsxBaseAttr();
			child.SetParent(this, "Relationship");

			// The source Id is copied as is, and maxId is raised past a numeric "rId" suffix. Any
			// clash with Ids in this collection depends on how the caller uses it.
			child.Id.value = source.Id.value;
			if (maxId != -1) RaiseMaxId(child.Id.value);
			child.Type.value = source.Type.value;
			// A null sTarget keeps the source target, so the caller can pass a new target only
			// when the linked part has moved.
			child.Target.value = (sTarget != null) ? sTarget : source.Target.value;

			child.LearnAttribute("Id", null, child.Id);
			child.LearnAttribute("Type", null, child.Type);
			child.LearnAttribute("Target", null, child.Target);

			// TargetMode is copied only when it is present and not empty. Leaving it out lets the
			// reader fall back to its default mode.
			if (XlsxBaseAttr.IsValid(source.TargetMode) && source.TargetMode.value.Length > 0)
			{
				child.TargetMode = new XlsxBaseAttr();
				child.TargetMode.value = source.TargetMode.value;
				child.LearnAttribute("TargetMode", null, child.TargetMode);
			}
			AddChild(child);
			SetModify();

			return child;
		}

		/// <summary>
		/// Returns the first relationship whose Id matches exactly, and its position in index.
		/// index is left unchanged when nothing matches, in which case the method returns null.
		/// </summary>
		internal CT_Relationship SelectId(string Id, ref int index)
		{
			int nc = GetMainChildCount();
			for (int i = 0; i < nc; i++)
			{
				CT_Relationship rel = (CT_Relationship)mainNodeList[i];
				if (rel != null && XlsxBaseAttr.IsValid(rel.Id) )
				{
					if (String.Compare(rel.Id.value, Id) == 0)
					{
						index = i;
						return rel;
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Matches by reference, not by Id. Returns false and changes nothing if the object is not
		/// in this collection.
		/// </summary>
		internal bool RemoveChild(CT_Relationship deleteRelationship)
		{
			int nc = GetMainChildCount();
			for (int i = 0; i < nc; i++)
			{
				if (deleteRelationship == (CT_Relationship)mainNodeList[i])
				{
					deleteRelationship = null;
					mainNodeList.RemoveAt(i);
					SetModify();
					return true;
				}
			}
			return false;
		}
	}

	////Schema宣言
	//
	//<xsd:complexType name="CT_Relationship">
	// <xsd:attribute  name="Id" type="ST_RelationshipId" use="required"/>
	// <xsd:attribute  name="Type" type="ST_RelationshipType" use="required"/>
	// <xsd:attribute  name="Target" type="ST_Target" use="required"/>
	// <xsd:attribute  name="TargetMode" type="ST_TargetMode" use="optional" default="Internal"/>
	//</xsd:complexType>
	//
	//
	//  <!FEF ターゲットモードの設定値：==xl/workbook.xml用
	//   <!例：
	//	<Relationship Id="rIdW2" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/comments" Target="../comments2.xml" />
	//	<Relationship Id="rId3" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet" Target="/xl/worksheets/sheet19.xml" />
	//	<Relationship Id="rId2" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles" Target="xl/styles.xml" />
	//	<Relationship Id="rId1" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument" Target="/xl/workbook.xml" />
	//   !>
	//  < !FEF Every Type of Relationship
	//   <!For WorkbookPart: ==xl/_rel/workbook.xml用
	//   < !EM officeDocument     [①5.4.8]   Workbook              (Parts Containing Main Document Content)  	-
	//   <!EM sharedStringsPart   [①3.3.4]   Shared String Table                                               5
	//   <!EM worksheet           [①3.3.1]   Worksheet                                                         5
	//   <!EM theme               [①3.1.3]   Theme                                                             5
	//   <!EM styles              [①3.8.16]  Styles                                                            5
	//   <!EM customProperty      [①6.2.1]   Custom Property                                               	-
	//
	//   < !For WorksheetPart: xl==xl\_rel\sheet1.xml.rels用
	//   < !EM     drawing            [①5.1.2.1.8]   Drawing Object                                           5
	//   < !EM     vmlDrawing         [①5.5.1.4]     VML Drawing                                              -
	//   < !EM     comments           [①18.7]        Comments                                                -
	//   < !EM     hyperlink          [①3.3.6]       Hyperlink                                               -
	//   < !EM     printerSettings    [①18.3.1.49]   Printer Settings                                         -
	///
	//============================================================
	//ST_RelationshipType
	//============================================================
	//<!EM	officeDocument		[①5.4.8]	Workbook (Parts Containing Main Document Content)
	//<!EM	sharedStringsPart	[①3.3.4]	Shared String Table
	//<!EM	worksheet			[①3.3.1]	Worksheet
	//<!EM	theme				[①3.1.3]	Theme
	//<!EM	styles				[①3.8.16]	Styles
	//<!EM	customProperty		[①6.2.1]	Custom Property
	//<!EM	drawing				[①5.1.2.1.8]	Drawing Object
	//<!EM	vmlDrawing			[①5.5.1.4]	VML Drawing
	//<!EM	comments			[①18.7]		Comments
	//<!EM	hyperlink			[①3.3.6]	Hyperlink
	//<!EM	printerSettings		[①18.3.1.49]	Printer Settings

	//<!EM	metadata	[①6.4]		Cell Metadata
	//<!EM	pivotTable	[①3.2.13]	Pivot Table
	//<!EM	chart		[①5.5.2.2]	Chart
	//<!EM	chartsheet	[①4.9.1]	Chartsheet
	//<!EM	dialogsheet	[①4.15]		Dialogsheet
	//<!EM	connections	[①3.5.2]	Connections
	//<!EM	volatileDependencies	[①3.11.2]	Volatile Dependencies
	//<!EM	externalLinkPath	[①4.9.3.1]	External Link -> File Path Part
	//<!EM	metadata		[①6.4]	Cell Metadata
	//<!EM	pivotTable		[①3.2.13]	Pivot Table
	//<!EM	showProperties		[①5.4.6]	Show Properties
	//<!EM	calcChain		[①3.6.1]	Calculation Chain
	//<!EM	attachedToolbars	[①4.12.1]	Macrosheet Commands
	//<!EM	volatileDependencies	[①3.11.2]	Volatile Dependencies
	//<!EM	externalLinkPath	[①4.9.3.1]	External Link -> File Path Part

	//<!EM	worksheet							[①3.3.1]	Worksheet (Entire Worksheet)

	////================================================================
	//// definedName
	////================================================================
	internal class DefinedNameKey
	{
		internal string name;
		internal string comment;
		internal string areas;
		internal bool createMode;
		internal int localSheetId = -1;
	}
	internal class CT_definedName : XlsxBase
	{
		//属性データ配列
		internal XlsxBaseAttr builtIn;		//continue $definedName [@builtIn,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr comment;		//continue $definedName [@comment,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr complex;		//continue $definedName [@complex,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr customMenu;		//continue $definedName [@customMenu,     STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr description;		//continue $definedName [@description,    STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr function;		//continue $definedName [@function,       SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr functionGroupId;		//continue $definedName [@functionGroupId,        STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr help;		//continue $definedName [@help,   STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr hidden;		//continue $definedName [@hidden, SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr localSheetId;		//continue $definedName [@localSheetId,   STRING_ATTRIBUTE,      Dummy,  0,1]
		internal XlsxBaseAttr name;		//continue $definedName [@name,   STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr publishToServer;		//continue $definedName [@publishToServer,        SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr shortcutKey;		//continue $definedName [@shortcutKey,    STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr statusBar;		//continue $definedName [@statusBar,      STRING_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr vbProcedure;		//continue $definedName [@vbProcedure,    SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr workbookParameter;		//continue $definedName [@workbookParameter,      SCHEMA_BOOLEAN_ATTRIBUTE,        Dummy,  0,1]
		internal XlsxBaseAttr Parameter;		//continue $definedName [@parameter,      SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		internal XlsxBaseAttr xlm;		//continue $definedName [@xlm,    SCHEMA_BOOLEAN_ATTRIBUTE,       Dummy,  0,1]
		/// <summary>
		/// -1 means the name is workbook-wide, that is, not tied to a sheet.
		/// </summary>
		internal int internalLocalSheetId = -1;
		internal int orgTblNo = -1;

		internal FormulaCtrl formulaCtrl = new FormulaCtrl();

		//New初期化コンストラクタ
		public CT_definedName() { }

		//Loadコンストラクタ
		public CT_definedName(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//ロード時の子孫情報取得処理
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap	attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			for (int i = attrMapper.length, j = 0; j < i; j++)
			{
				if (!attrMapper.GetItem(j) ) return false;
				XlsxAttribute att = attrMapper.currentItem;
				switch (att.sName)
				{
					case "name":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref name, att); break;
					case "comment":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref comment, att); break;
					case "localSheetId":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref localSheetId, att); break;
					case "builtIn":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref builtIn, att); break;
					case "complex":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref complex, att); break;
					case "customMenu":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customMenu, att); break;
					case "description":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref description, att); break;
					case "function":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref function, att); break;
					case "functionGroupId":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref functionGroupId, att); break;
					case "help":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref help, att); break;
					case "hidden":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden, att); break;
					case "publishToServer":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref publishToServer, att); break;
					case "shortcutKey":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref shortcutKey, att); break;
					case "statusBar":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref statusBar, att); break;
					case "vbProcedure":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref vbProcedure, att); break;
					case "workbookParameter":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref workbookParameter, att); break;
					case "Parameter":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref Parameter, att); break;
					case "xlm":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref xlm, att); break;
					default:
						LearnAttribute(att.sName, att.sValue);
						break;
				}
			}

			// localSheetId is text in the file. The parsed number is kept separately for sorting
			// and sheet shifting. Text that does not parse gives 0.
			if (XlsxBaseAttr.IsValid(localSheetId) )
			{
				int.TryParse(localSheetId.value, out internalLocalSheetId);
			}
			return true;
		}
	}

	//===========================================
	//ブック用扱い値
	//===========================================
	internal class CT_definedNames : XlsxBase
	{
		internal List<XlsxBase> searchTable = new List<XlsxBase>();

		//New初期化コンストラクタ
		public CT_definedNames()
		{
			Init();
		}

		//Loadコンストラクタ
		public CT_definedNames(XlsxNode node, XlsxBase p)
		{
			Init();
			SetParent(p, null);
			GetElementData(node);
		}

		//初期化
		private void Init()
		{
			// Sets an extension flag on the base class for this collection. The flag is set in
			// both constructors, before any loading.
			baseExtendFlags |= 1;
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					// The sorted table only refers to children owned by mainNodeList, so clearing
					// it releases nothing else.
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose(disposing);
		}
		//============================================
		//ロード時の子孫情報取得処理
		//============================================
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap		attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			int num = attrMapper.length, i;
			for (i = 0; i < num; i++)
			{
				if (!attrMapper.GetItem(i)) return false;
				LearnAttribute(attrMapper.currentItem.sName, attrMapper.currentItem.sValue);
			}

			//<navi child
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			num = nodeList.length;
			for (i = 0; i < num; i++)
			{
				if (!nodeList.GetItem(i, true)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode childElementNode = nodeList.currentItem;
					switch (childElementNode.sName)
					{
						case "definedName":
							// The whole node list is passed here, not a single node, because each
							// name's value is its element text as well as its attributes.
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY_WITH_VALUE<CT_definedName>(nodeList);
							break;
						default:
							// Child elements that are not listed are kept as they are, so that
							// they survive when the file is saved again.
							AppendDefaultNodeList(childElementNode);
							break;
					}
				}
			}
			//>
			return true;
		}

		//============================================
		//Node生成処理
		//============================================
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			// A collection that has not changed is written back unchanged.
			if (!modify) return true;
			return SetDefaultElementData(domParam, baseElement);
		}

		//============================================
		//Getname id
		//============================================
		internal int SearchDefinedNameNo(DefinedNameKey definedNameKey)
		{
			int num;
			num = GetMainChildCount();
			int i;
			// searchTable is a sorted copy of mainNodeList used for binary search. It is rebuilt
			// only when the counts differ, so every place that adds or removes a name must keep
			// both lists in step.
			if (num != searchTable.Count)
			{
				searchTable.Clear();
				for (i = 0; i < num; i++)
				{
					CT_definedName child = (CT_definedName)mainNodeList[i];
					// orgTblNo records each entry's position in mainNodeList, so that a search hit
					// in the sorted table can be mapped back to the real child.
					child.orgTblNo = i;
					SortedAddChild(child, searchTable);
				}
			}

			// A null key only refreshes the search table.
			if (definedNameKey == null) return (-1);

			// This temporary object only carries the search key (name plus sheet scope). It is
			// never added to the tree.
			CT_definedName dummy = new CT_definedName();
			dummy.name = new XlsxBaseAttr(); dummy.name.value = definedNameKey.name;
			dummy.internalLocalSheetId = definedNameKey.localSheetId;
			int result = BinarySearch(dummy, SearchMode.FindOnly, searchTable);
			CT_definedName definedName;
			if (result >= 0)
			{
				definedName = (CT_definedName)searchTable[result];
				// An existing name is overwritten only in create mode with areas given. Otherwise
				// its position is just returned.
				if (definedNameKey.createMode && definedNameKey.areas != null)
				{
					CT_definedName target = (CT_definedName)mainNodeList[definedName.orgTblNo];
					target.nodeValue = definedNameKey.areas;
					// The formula is parsed again at once so that later sheet or address changes
					// see the new areas.
					target.formulaCtrl.AnalysString(target.nodeValue, null, ((CT_workbook)parent).xlsxBookData);
					SetModify();
				}
				return definedName.orgTblNo;
			}
			// In lookup-only mode a missing name gives -1 and nothing is created.
			if (!definedNameKey.createMode) return (-1);

			dummy = new CT_definedName();
			dummy.name = new XlsxBaseAttr();
			dummy.comment = new XlsxBaseAttr();
			dummy.SetParent(this, "definedName");
			dummy.name.value = definedNameKey.name;
			dummy.comment.value = definedNameKey.comment;
			dummy.nodeValue = definedNameKey.areas;
			dummy.LearnAttribute("name", null, dummy.name);
			dummy.LearnAttribute("comment", null, dummy.comment);
			// A negative localSheetId means a workbook-wide name, so no localSheetId attribute is
			// written for it.
			if (definedNameKey.localSheetId >= 0)
			{
				dummy.internalLocalSheetId = definedNameKey.localSheetId;
				dummy.localSheetId = new XlsxBaseAttr();
				dummy.localSheetId.value = dummy.internalLocalSheetId.ToString();
				dummy.LearnAttribute("localSheetId", null, dummy.localSheetId);
			}
			dummy.formulaCtrl.AnalysString(dummy.nodeValue, null, ((CT_workbook)parent).xlsxBookData);
			// The new child goes to the end of mainNodeList, so its position is the old count num.
			// It is also inserted into searchTable in sorted order, which keeps the two lists the
			// same length.
			dummy.orgTblNo = num;
			SetModify();
			AddChild(dummy);
			SortedAddChild(dummy, searchTable);
			return num;
		}

		//  relationDB比較
		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			// Sort order is by sheet scope first, then by name. Workbook-wide names (-1) sort
			// before all sheet-scoped ones. For example, (-1,"Z") comes before (0,"A").
			CT_definedName obj1 = (CT_definedName)item1;
			CT_definedName obj2 = (CT_definedName)item2;

			// An empty name in the second item always sorts the first item after it.
			if (obj2.name.value.Length == 0) return 1;
			int ambumb;
			ambumb = obj1.internalLocalSheetId - obj2.internalLocalSheetId;
			if (ambumb != 0) return ambumb;
			// Names are compared ignoring case, as the spreadsheet does: CellToPosition looks a
			// name up in upper case, so "Total" is found as "TOTAL".
			return String.Compare(obj1.name.value, obj2.name.value, true); //大文字小文字を無視して比較する場合、この部分で比較します
		}

		/// <summary>
		/// Called after count sheets are inserted at position start. Names scoped to sheets at or
		/// after start move up by count. For example, start 1 and count 2 turn scope 1 into 3, and
		/// leave scope 0 and workbook-wide -1 unchanged.
		/// </summary>
		internal bool InsertSheet(int start, int count)
		{
			int num = GetMainChildCount();
			for (int i = 0; i < num; i++)
			{
				CT_definedName definedName = (CT_definedName)mainNodeList[i];
				if (definedName.internalLocalSheetId >= start)
				{
					definedName.internalLocalSheetId += count;
					// A name loaded without the attribute gets one, so that the new scope is
					// written out.
					if (definedName.localSheetId == null) definedName.localSheetId = new XlsxBaseAttr();
					definedName.localSheetId.value = definedName.internalLocalSheetId.ToString();
					definedName.SetModify();
				}
			}
			return true;
		}

		/// <summary>
		/// Names scoped to the deleted sheet are removed, and names on later sheets move down by
		/// one. For example, deleting sheet 1 turns scope 2 into 1 and leaves scope 0 unchanged.
		/// </summary>
		internal bool DeleteSheet(int deleteLocalSheetId)
		{
			int num = GetMainChildCount();
			for (int i = 0; i < num; i++)
			{
				CT_definedName definedName = (CT_definedName)mainNodeList[i];
				if (definedName.internalLocalSheetId >= deleteLocalSheetId)
				{
					if (definedName.internalLocalSheetId == deleteLocalSheetId)
					{
						// Before the child is removed from mainNodeList, every orgTblNo at or
						// after its position is lowered by one, so that searchTable entries still
						// point at the right children.
						int tnum = searchTable.Count;
						for (int j = 0; j < tnum; j++)
						{
							CT_definedName t = (CT_definedName)searchTable[j];
							if (t.orgTblNo >= i) t.orgTblNo--;
						}
						for (int k = 0; k < tnum; k++)
						{
							if (searchTable[k] == definedName)
							{
								// The removed name is also taken out of searchTable, so the two
								// lists keep the same count and the table is not rebuilt with a
								// stale entry.
								searchTable.RemoveAt(k);
								break;
							}
						}
						definedName.SetModify();
						definedName = null;
						mainNodeList.RemoveAt(i);
						// Stepping back one place keeps the loop from skipping the child that
						// moved into the freed slot.
						i--;
						num--;
					}
					else
					{
						definedName.internalLocalSheetId--;
						if (definedName.localSheetId == null) definedName.localSheetId = new XlsxBaseAttr();
						definedName.localSheetId.value = definedName.internalLocalSheetId.ToString();
						definedName.SetModify();
					}
				}
			}
			return true;
		}
		////================================================
		//// Reanme
		////================================================
		internal bool SetRenameFlag(int targetSheetId)
		{
			int num = GetMainChildCount();
			if (targetSheetId >= 0)
			{
				for (int i = 0; i < num; i++)
				{
					CT_definedName definedName = (CT_definedName)mainNodeList[i];
					if (definedName != null)
					{
						definedName.formulaCtrl.ChangeSheetName(targetSheetId);
						// Only names whose formula really refers to the sheet are marked as
						// changed.
						if (definedName.formulaCtrl.isModify) definedName.SetModify();
					}
				}
			}
			else
			{
				for (int i = 0; i < num; i++)
				{
					CT_definedName definedName = (CT_definedName)mainNodeList[i];
					if (definedName != null)
					{
						// The formula is written back into nodeValue first, and then parsed again,
						// so the parsed state matches the saved text.
						definedName.formulaCtrl.FlashString(ref definedName.nodeValue);
						definedName.formulaCtrl.AnalysString(definedName.nodeValue, null, ((CT_workbook)parent).xlsxBookData);
					}
				}
			}
			return true;
		}

		////================================================
		//// Address set
		////================================================
		internal bool ChangeAddress(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount, int targetSheetId)
		{
			int num = GetMainChildCount();
			for (int i = 0; i < num; i++)
			{
				CT_definedName definedName = (CT_definedName)mainNodeList[i];
				if (definedName != null)
				{
					bool blResult = definedName.formulaCtrl.ChangeCtrlAddress(targetSheetId,
						baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount, true);
					if (!blResult)
					{
						definedName.SetModify();
						definedName = null;
						// Stepping back one place keeps the loop from skipping the next child
						// after a removal.
						mainNodeList.RemoveAt(i);
						i--;
						num--;
					}
					else if (blResult) definedName.SetModify();
				}
			}
			return true;
		}

		////================================================
		//// Delete Setting
		////================================================
		internal bool ChildCheckAndDelete()
		{
			int num = GetMainChildCount();
			for (int i = 0; i < num; i++)
			{
				CT_definedName definedName = (CT_definedName)mainNodeList[i];
				if (definedName != null)
				{
					if (definedName.formulaCtrl.isModify)
					{
						definedName.formulaCtrl.FlashString(ref definedName.nodeValue);
						if (definedName.formulaCtrl.error)
						{
							definedName = null;
							// Stepping back one place keeps the loop from skipping the next child
							// after a removal.
							mainNodeList.RemoveAt(i);
							i--;
							num--;
						}
						else if (definedName.nodeValue != null &&
							String.Compare(definedName.nodeValue, 0, "#REF!", 0, 5) == 0)
						{
							// For example, "#REF!$A$1" becomes "#REF!".
							definedName.nodeValue = definedName.nodeValue.Substring(0, 5);
						}
					}
				}
			}
			return true;
		}

	}


	internal class CT_bookViews : XlsxBase
	{
		//New初期化コンストラクタ
		public CT_bookViews() { }

		//Loadコンストラクタ
		public CT_bookViews(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//============================================
		//ロード時の子孫情報取得処理
		//============================================
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap attrMapper;							//attrArray array map for domNode

			//element属性
			attrMapper = new XlsxAttributeNodeMap(node.node);
			int num = attrMapper.length, i;
			for (i = 0; i < num; i++)
			{
				if (!attrMapper.GetItem(i)) return false;
				LearnAttribute(attrMapper.currentItem.sName, attrMapper.currentItem.sValue);
			}

			//<navi child
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			num = nodeList.length;
			for (i = 0; i < num; i++)
			{
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode childElementNode = nodeList.currentItem;
					switch (childElementNode.sName)
					{
						case "workbookView":
							this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_workbookView>(childElementNode);
							break;
						default:
							// Child elements that are not listed are kept as they are, so that
							// they survive when the file is saved again.
							AppendDefaultNodeList(childElementNode);
							break;
					}
				}
			}
			//>
			return true;
		}
	}

}
