using System;
using System.IO;
using System.Xml;
using PXMLPackager3;

/// <summary>
/// The engine's output document: owns the packager and the sections that the output viewer walks
/// by their ntype (top, globalsummary, groups/group, models/model/group, estimates, scalars,
/// matrices), and keeps the state of the last engine error.
/// </summary>
public class XmlOutputter
{
	public const int QELEVEL_NONE = 0;

	public CXMLPackager3 packager;
	public string zenraraPath = AppDomain.CurrentDomain.BaseDirectory;
	public string dataPath = "";
	public string tempPath = Path.GetTempPath();
	public string environPath = "";

	private int qErrorLevel;
	private int qErrorNumber;
	private string qErrorDescription = "";
	private bool suppressing;
	private XmlElement groupsNode, modelsNode, currentGroup, currentModel, currentModelGroup;

	/// <summary>
	/// Starts the document; Save writes it to projectName plus ".ZenraraOutput".
	/// </summary>
	public XmlOutputter(string projectName)
	{
		packager = new CXMLPackager3();
		string now = DateTime.Now.ToString();
		// The document is named by its own file (the packager drops the extension to save it), so
		// its title is not the project name with an empty extension ("name.").
		string file = projectName + ".ZenraraOutput";
		packager.OpenAppNode("", file, Path.GetFileName(file), file, "", now, now, now);
	}

	/// <summary>Writes the document, unless output is suppressed.</summary>
	public void Save()
	{
		if (!suppressing) packager.Save();
	}

	/// <summary>The model file's date stamps, kept on the top node so that a reader can tell whether the output is current.</summary>
	public void Xml_SetDateTimes(string dateTime1, string dateTime2, string dateTime3)
	{
		XmlElement top = Xml_GetRootNode();
		top.SetAttribute("datetime1", dateTime1);
		top.SetAttribute("datetime2", dateTime2);
		top.SetAttribute("datetime3", dateTime3);
	}

	/// <summary>A variable's long label, for the current group's label list.</summary>
	public void Xml_VariableNameAndLabel(string name, string label)
	{
		packager.VariableNameAndLabel(name, label);
	}

	public XmlElement Xml_GetRootNode()
	{
		return packager.RootNode();
	}

	public XmlElement Xml_GlobalSummaryNode()
	{
		return ChildOfType(Xml_GetRootNode(), "globalsummary", null);
	}

	public void Xml_NewGroupNode(string nodeCaption, string caption)
	{
		if (groupsNode == null)
		{
			groupsNode = Section(Xml_GetRootNode(), "groups", ClassLibrary1.Rr.NoTranslate("Groups"));
		}
		currentGroup = Section(groupsNode, "group", nodeCaption);
		Section(currentGroup, "groupnotes", ClassLibrary1.Rr.NoTranslate("Notes for Group"));
		packager.StartGroup(nodeCaption);
	}

	public void Xml_SetGroupName(string name)
	{
		if (currentGroup == null) return;
		currentGroup.SetAttribute("nodecaption", name);
		currentGroup.SetAttribute("caption", name);
		XmlNode heading = currentGroup.SelectSingleNode("div/h2");
		if (heading != null) heading.InnerText = name;
	}

	/// <summary>Makes group i (0-based) current, in the groups section and in the current model.</summary>
	public void Xml_SetCurrentGroup(int i)
	{
		if (groupsNode != null) currentGroup = NthOfType(groupsNode, "group", i) ?? currentGroup;
		if (currentModel != null)
		{
			XmlElement g = NthOfType(currentModel, "group", i);
			if (g == null)
			{
				g = Section(currentModel, "group", currentGroup.GetAttribute("nodecaption"));
			}
			currentModelGroup = g;
		}
	}

	public XmlElement Xml_CurrentGroupNode()
	{
		return currentGroup;
	}

	/// <summary>Starts the section of one model; its second child holds the notes for the model.</summary>
	public XmlElement Xml_NewModelNode(string name)
	{
		if (modelsNode == null)
		{
			modelsNode = Section(Xml_GetRootNode(), "models", ClassLibrary1.Rr.NoTranslate("Models"));
		}
		currentModel = Section(modelsNode, "model", name);
		Section(currentModel, "modelnotes", ClassLibrary1.Rr.NoTranslate("Notes for Model"));
		currentModelGroup = null;
		return currentModel;
	}

	public XmlElement Xml_CurrentSubmodelNode()
	{
		return currentModel;
	}

	public XmlElement Xml_CurrentSubmodelGroupNode()
	{
		return currentModelGroup;
	}

	public XmlElement Xml_EstimatesChildOf(XmlElement e)
	{
		return ChildOfType(e, "estimates", ClassLibrary1.Rr.NoTranslate("Estimates"));
	}

	public XmlElement Xml_ScalarsChildOf(XmlElement e)
	{
		return ChildOfType(e, "scalars", ClassLibrary1.Rr.NoTranslate("Scalars"));
	}

	public XmlElement Xml_MatricesChildOf(XmlElement e)
	{
		return ChildOfType(e, "matrices", ClassLibrary1.Rr.NoTranslate("Matrices"));
	}

	public XmlElement Xml_ModelNotesChildOf(XmlElement e)
	{
		return ChildOfType(e, "modelnotes", ClassLibrary1.Rr.NoTranslate("Notes for Model"));
	}

	public XmlElement Xml_ResultChildOf(XmlElement e)
	{
		return ChildOfType(e, "result", ClassLibrary1.Rr.NoTranslate("Result"));
	}

	public void Xml_SetAttribute(XmlElement e, string name, string value)
	{
		if (e != null) e.SetAttribute(name, value);
	}

	public void Xml_SpaceHorizontal(XmlElement e)
	{
		Xml_SetAttribute(e, "style", "white-space: pre");
	}

	public void Xml_SuppressOutput()
	{
		suppressing = true;
		packager.SuppressOutput();
	}

	public bool Xml_SuppressingOutput()
	{
		return suppressing;
	}

	public void GlobalNote(string s, int HelpID = 0)
	{
		packager.AddTabIndex(packager.AddLine(Xml_GlobalSummaryNode(), s, HelpID));
	}

	public void GroupNote(string s, int HelpID = 0)
	{
		XmlElement g = currentModelGroup ?? currentGroup;
		if (g == null) return;
		packager.AddTabIndex(packager.AddLine(ChildOfType(g, currentModelGroup != null ? "modelgroupnotes" : "groupnotes", ClassLibrary1.Rr.NoTranslate("Notes for Group")), s, HelpID));
	}

	public string GetQErrorDescription() { return qErrorDescription; }
	public int GetQErrorNumber() { return qErrorNumber; }
	public int GetQErrorLevel() { return qErrorLevel; }

	public void InitializeQErrorLevel()
	{
		qErrorLevel = QELEVEL_NONE;
		qErrorNumber = 0;
		qErrorDescription = "";
	}

	public void SetQErrorLevel(int i) { qErrorLevel = i; }
	public void SetQErrorNumber(int i) { qErrorNumber = i; }
	public void SetQErrorDescription(string s) { qErrorDescription = s; }

	/// <summary>A section whose children are elements only, its title first (the model's notes are its second child).</summary>
	private XmlElement Section(XmlElement parent, string ntype, string caption)
	{
		XmlElement e = packager.AddTabIndex(packager.StartSection(parent, ntype, caption, "same", 0));
		if (e != null && e.FirstChild is XmlText t && t.Value.Length == 0) e.RemoveChild(t);
		return e;
	}

	private XmlElement NthOfType(XmlElement parent, string ntype, int n)
	{
		foreach (XmlNode c in parent.ChildNodes)
		{
			if (c is XmlElement e && e.GetAttribute("ntype") == ntype && n-- == 0) return e;
		}
		return null;
	}

	/// <summary>The child section of this ntype, made when it is not there yet (not when caption is null).</summary>
	private XmlElement ChildOfType(XmlElement parent, string ntype, string caption)
	{
		if (parent == null) return null;
		return NthOfType(parent, ntype, 0) ?? (caption == null ? null : Section(parent, ntype, caption));
	}
}
