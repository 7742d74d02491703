using System;
using System.CodeDom;
using System.ComponentModel;
using C1.Win.FlexReport.Legacy;
using C1.Win.FlexReport.ScriptEngine;
using DD = C1.Win.Document.Serialization;
using RS = C1.Win.FlexReport.ReportScope;
using T = System.Type;
using TC = System.TypeCode;

namespace C1.Win.FlexReport
{
  #region Group

  /// <summary>
  /// Represents a report group.
  /// </summary>
  public partial class Group : ReportObject, IScriptOwner
  {
    /// <summary>
    /// Set through ParentReport; SectionHeader, SectionFooter and the script context all depend on
    /// it.
    /// </summary>
    private BraneLia m_report;
    private string m_groupBy;
    private SortEnum m_sort;
    private KeepTogetherEnum m_keepTogether;
    private ScriptStringValue m_outlineLabel;
    private string m_outlineParent;
    private string m_sortExpression;
    public Group()
    {
      // Host ties the label to this group, so it is evaluated through IScriptOwner.ScriptContext
      // and its changes come back through NotifyChanged.
      m_outlineLabel = new ScriptStringValue()
      {
        Host = this,
      };
    }

    /// <summary>
    /// Creates an empty group of the same kind (used when copying reports).
    /// </summary>
    protected internal override ReportObject CreateSame()
    {
      return new Group();
    }

    #region Serialization

    internal override DD.IC1PropsTable GetPropsTable()
    {
      return s_propsTable;
    }

    #endregion

    internal void UpdateOutlineLabel()
    {
      m_outlineLabel.Invalidate();
    }

    internal void RefreshOutlineLabel()
    {
      m_outlineLabel.Invalidate();
    }

    /// <summary>
    /// Marks the label stale instead of invalidating it, unlike the two methods above.
    /// </summary>
    internal void ReleaseOutlineLabel()
    {
      m_outlineLabel.MarkStale();
    }

    /// <summary>
    /// Basic code for copying from another report object.
    /// </summary>
    /// <param name="source">Object to copy from.</param>
    /// <param name="assignName">Indicates whether to copy name also.</param>
    public override void AssignFrom(ReportObject source, bool assignName)
    {
      // m_report is not copied; the copy keeps its own parent. The outline label is copied into
      // the existing instance so its Host stays this group.
      base.AssignFrom(source, assignName);
      var _source = source as Group;
      if (_source == null)
        return;
      m_groupBy = _source.m_groupBy;
      m_sort = _source.m_sort;
      m_keepTogether = _source.m_keepTogether;
      m_outlineLabel.AssignFrom(_source.m_outlineLabel);
      m_outlineParent = _source.m_outlineParent;
      m_sortExpression = _source.m_sortExpression;
    }

    #region Properties

    /// <summary>
    /// The expression used to break records into groups. Evaluated for every
    /// record, whenever the value changes a new group is started.
    /// </summary>
    [DefaultValue("")]
    [C1Description("Group.GroupBy", "Expression used to break records into groups. Evaluated for every record, whenever the value changes a new group is started.")]
    public string GroupBy
    {
      get
      {
        return m_groupBy;
      }
      set
      {
        if (m_groupBy == value)
          return;
        m_groupBy = value;
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// Specifies the sort order for records in the group.
    /// </summary>
    [DefaultValue(SortEnum.NoSort)]
    [C1Description("Group.Sort", "The group's sort order. If SortExpression is specified, it is used for sorting, otherwise GroupBy is used.")]
    public SortEnum Sort
    {
      get
      {
        return m_sort;
      }
      set
      {
        if (m_sort == value)
          return;
        m_sort = value;
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// The sort expression. If empty, the group is sorted by the GroupBy value. But
    /// if specified, this is used for sorting instead. Note that aggregate functions
    /// (scoped to the group) can be used in this expression.
    /// </summary>
    [C1Description("Group.SortExpression", "The sort expression. If empty, the group is sorted by the GroupBy value. But if specified, this is used for sorting instead. Note that aggregate functions (scoped to the group) can be used in this expression.")]
    public string SortExpression
    {
      get
      {
        return m_sortExpression;
      }
      set
      {
        if (m_sortExpression == value)
          return;
        m_sortExpression = value;
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// Indicates whether the group should be kept together (on a page).
    /// </summary>
    [DefaultValue(KeepTogetherEnum.KeepNothing)]
    [C1Description("Group.KeepTogether", "Indicates whether the group should be kept together on a page.")]
    public KeepTogetherEnum KeepTogether
    {
      get
      {
        return m_keepTogether;
      }
      set
      {
        if (m_keepTogether == value)
          return;
        m_keepTogether = value;
        OnPropertyChanged();
      }
    }

    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public override BraneLia ParentReport
    {
      get { return m_report; }
      [EditorBrowsable(EditorBrowsableState.Never)]
      set { m_report = value; }
    }

    /// <summary>
    /// Section shown at the start of the group (Group header). This is a
    /// shortcut to the section in <see cref="BraneLia.Sections"/> collection.
    /// Null if the section is missing (if this group is added not via
    /// <see cref="BraneLia.Groups"/> collection).
    /// </summary>
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public Section SectionHeader
    {
      get
      {
        if (m_report == null)
          return null;
        // Sections hold five fixed sections first, then a header/footer pair per group in Groups
        // order. A group at index 1 has its header at 5 + 2 * 1 = 7 and its footer at 8.
        int i = 5 + 2 * m_report.Groups.IndexOf(this);
        // Returns null when Sections is shorter, as when the group was not added through Groups.
        return i >= 5 && i < m_report.Sections.Count ? m_report.Sections[i] : null;
      }
    }

    /// <summary>
    /// Section shown at the end of the group (Group footer). This is a
    /// shortcut to the section in <see cref="BraneLia.Sections"/> collection.
    /// Null if the section is missing (if this group is added not via
    /// <see cref="BraneLia.Groups"/> collection).
    /// </summary>
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public Section SectionFooter
    {
      get
      {
        if (m_report == null)
          return null;
        int i = 5 + 2 * m_report.Groups.IndexOf(this) + 1;
        return i >= 5 && i < m_report.Sections.Count ? m_report.Sections[i] : null;
      }
    }

    [C1Category("Special")]
    [C1Description("Group.OutlineLabel", "Text or expression yielding the label of the group in the outline tree.")]
    public ScriptStringValue OutlineLabel
    {
      get { return m_outlineLabel; }
      // TryAssign returns true only when something changed, so an unchanged value raises no event.
      set { if (m_outlineLabel.TryAssign(value) == true) OnPropertyChanged(); }
    }

    [C1Category("Special")]
    [C1Description("Group.OutlineParent", "The name of the object to use as the parent of the group in the outline tree. Clear to use the report hierarchy to determine the parent.")]
    public string OutlineParent
    {
      get { return m_outlineParent; }
      set
      {
        if (m_outlineParent == value) return;
        m_outlineParent = value; OnPropertyChanged();
      }
    }

    #endregion

    #region IScriptOwner Members

    /// <summary>
    /// Requires ParentReport to be set; with no report this throws NullReferenceException.
    /// </summary>
    ReportScriptContextBase IScriptOwner.ScriptContext => ParentReport.ScopeStack;

    void IScriptOwner.NotifyChanged(object a)
    {
      OnPropertyChanged();
    }

    #endregion

    /// <summary>
    /// The legacy format has no outline label, so it is set to the GroupBy expression. GroupBy must
    /// be read first because the label reads it through the property. A missing GroupBy leaves
    /// null.
    /// </summary>
    internal override void ReadLegacyXml(C1.Win.Document.Serialization.XmlNodeWrapperBase a)
    {
      _name = Legacy.Utils.ReadString(a, "Name", null);
      m_groupBy = Legacy.Utils.ReadString(a, "GroupBy", null);
      m_sort = Legacy.Utils.ReadEnum<SortEnum>(a, "Sort", SortEnum.NoSort);
      m_keepTogether = Legacy.Utils.ReadEnum<KeepTogetherEnum>(a, "KeepTogether", KeepTogetherEnum.KeepNothing);
      m_outlineLabel.Expression = GroupBy;
      _tag = Legacy.Utils.ReadTag(a, "Tag", null);
    }
  }
  #endregion

  #region Group.SerializationCode

  partial class Group
  {
    #region SerializationCode
    private static readonly GroupProps s_propsTable = new GroupProps();

    private class GroupProps : ReportObject.PropertyTable<Group>
    {
      public GroupProps()
      {
        // Strings are written only when non-empty, so an empty GroupBy saved this way loads back
        // as null.
        RegisterProp(p_GroupBy,
          (w, o) => w.WriteIfNotNullOrEmpty(p_GroupBy, o.m_groupBy),
          (r, o) => o.m_groupBy = r.ReadString());
        RegisterProp(p_Sort,
          (w, o) => w.WriteEnum(p_Sort, o.m_sort, SortEnum.NoSort),
          (r, o) => o.m_sort = r.ReadEnum<SortEnum>());
        RegisterProp(p_KeepTogether,
          (w, o) => w.WriteEnum(p_KeepTogether, o.m_keepTogether, KeepTogetherEnum.KeepNothing),
          (r, o) => o.m_keepTogether = r.ReadEnum<KeepTogetherEnum>());
        RegisterProp(p_OutlineLabel,
        (w, o) => {
          // The label is written only when ShouldSerialize says so. On read it is filled into the
          // existing instance, keeping its Host.
          if (o.m_outlineLabel.ShouldSerialize(null) == true)
            w.WriteObject(p_OutlineLabel, o.m_outlineLabel, false, false, true);
        },
        (r, o) => r.ReadObject(o.m_outlineLabel, null));
        RegisterProp(p_OutlineParent,
          (w, o) => w.WriteIfNotNullOrEmpty(p_OutlineParent, o.m_outlineParent),
          (r, o) => o.m_outlineParent = r.ReadString());
        RegisterProp(p_SortExpression,
          (w, o) => w.WriteIfNotNullOrEmpty(p_SortExpression, o.m_sortExpression),
          (r, o) => o.m_sortExpression = r.ReadString());
      }

      /// <summary>
      /// Keys in saved reports; renaming one stops existing files from loading that property.
      /// </summary>
      const string p_GroupBy = "GroupBy";
      const string p_Sort = "Sort";
      const string p_KeepTogether = "KeepTogether";
      const string p_OutlineLabel = "OutlineLabel";
      const string p_OutlineParent = "OutlineParent";
      const string p_SortExpression = "SortExpression";
    }
    #endregion
  }
  #endregion
}
