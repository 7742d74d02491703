/*
 * Holds report-side chart settings for a title, a data group and a data label, with each setting
 * stored in a private field that starts at a declared default. Every public setter compares the
 * new value with the stored one and calls OnPropertyChanged only when they differ. Serialization
 * goes through one static props table per class, built in the static constructor, where each
 * registered property pairs a writer delegate with a reader delegate. ShouldSerialize and Reset
 * report and restore default state, AssignFrom copies settings between instances, and CreateSame
 * makes an empty instance. ChartTitle and DataLabel also push their values onto the matching
 * C1.Win.Document.FlexChart objects through CopyTo.
 */
using C1.Win.Document;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using C1.Chart;
using C1.Win;
using C1.Win.Document.FlexChart;
using C1.Win.Document.Serialization;
namespace C1.Win.FlexReport.FlexChart
{
    /// <summary>
    /// Chart title settings: text, border flag, alignment and two separate styles, one for the text
    /// and one for the border.
    /// </summary>
    public class ChartTitle : ChartObject, IChartElement
    {
        /// <summary>
        /// Shared by the field initializer, Reset, ShouldSerialize, the DefaultValue attribute and
        /// the Border writer, so changing it changes what counts as unset in all of them.
        /// </summary>
        private const bool DefaultBorder = false;

        private const C1.Win.Document.FlexChart.HorizontalAlignment DefaultHorizontalAlignment = C1.Win.Document.FlexChart.HorizontalAlignment.Center;

        private string content;

        private bool border = ChartTitle.DefaultBorder;

        private C1.Win.Document.FlexChart.HorizontalAlignment horizontalAlignment = ChartTitle.DefaultHorizontalAlignment;

        private C1.Win.FlexReport.FlexChart.ChartStyle style;

        private C1.Win.FlexReport.FlexChart.ChartStyle borderStyle;
        /// <summary>
        /// Built once by the static constructor and returned by GetPropsTable for every instance,
        /// so it must hold no per-instance state.
        /// </summary>
        private static readonly C1.Win.FlexReport.FlexChart.ChartTitle.ChartTitlePropsTable propsTable;

        /// <summary>
        /// The field may be null, as CreateSame shows, in which case Owner is null and both styles
        /// get a null font.
        /// </summary>
        internal ChartTitle(C1.Win.FlexReport.FlexChart.FlexChartFieldBase field)
        {
            this.Owner = field;
            // Text and border use two distinct ChartStyle objects, so each can be reset,
            // serialized and copied on its own.
            this.style = new ChartStyle(this, field != null ? field.Font : null);
            this.borderStyle = new ChartStyle(this, field != null ? field.Font : null);
        }

        internal bool ShouldSerializeContent()
        {
            // Null and empty are treated alike: a title set to "" is not written, and after a load
            // it reads back as unset.
            return !string.IsNullOrEmpty(this.content);
        }

        internal void ResetContent()
        {
            this.content = null;
        }

        internal bool ShouldSerializeStyle()
        {
            return this.style.ShouldSerialize();
        }

        internal void ResetStyle()
        {
            this.style.Reset();
        }

        internal bool ShouldSerializeBorderStyle()
        {
            return this.borderStyle.ShouldSerialize();
        }

        internal void ResetBorderStyle()
        {
            this.borderStyle.Reset();
        }

        /// <summary>
        /// True as soon as any one member differs from its default; for example Border = true with
        /// no content still makes the title worth writing.
        /// </summary>
        internal virtual bool ShouldSerialize()
        {
            return this.ShouldSerializeContent() || this.border != ChartTitle.DefaultBorder || this.horizontalAlignment != ChartTitle.DefaultHorizontalAlignment || this.style.ShouldSerialize() || this.borderStyle.ShouldSerialize();
        }

        /// <summary>
        /// Content goes back to null, not "", and the style objects are reset in place rather than
        /// replaced.
        /// </summary>
        internal virtual void Reset()
        {
            this.ResetContent();
            this.border = ChartTitle.DefaultBorder;
            this.horizontalAlignment = ChartTitle.DefaultHorizontalAlignment;
            this.style.Reset();
            this.borderStyle.Reset();
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return C1.Win.FlexReport.FlexChart.ChartTitle.propsTable;
        }

        public override void AssignFrom(object source)
        {
            // A direct cast: a source that is not a ChartTitle throws InvalidCastException, and a
            // null source throws NullReferenceException on the next line.
            ChartTitle title = (ChartTitle)source;
            this.content = title.content;
            this.border = title.border;
            this.horizontalAlignment = title.horizontalAlignment;
            // Styles are copied into this title's own style objects, so references obtained
            // earlier from Style or BorderStyle stay attached to this title.
            this.style.AssignFrom(title.style);
            this.borderStyle.AssignFrom(title.borderStyle);
        }

        /// <summary>
        /// Creates a title with a null owner. The constructor then gives the styles no font, since
        /// there is no field to take it from.
        /// </summary>
        public override object CreateSame()
        {
            return new ChartTitle(null);
        }

        /// <summary>
        /// Writes the title onto the document-model title; Border is read through its property and
        /// the rest from fields, and the styles are copied into the target's existing style
        /// objects.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void CopyTo(C1.Win.Document.FlexChart.ChartTitle dst)
        {
            dst.Border = this.Border;
            this.borderStyle.CopyTo(dst.BorderStyle);
            dst.Content = this.content;
            dst.HorizontalAlignment = this.horizontalAlignment;
            this.style.CopyTo(dst.Style);
        }

        public override FlexChartFieldBase Field
        {
            get
            {
                // Owner is the field passed to the constructor, so this is null for a title made
                // by CreateSame.
                return (FlexChartFieldBase)this.Owner;
            }
        }

        public string Content
        {
            get
            {
                return this.content;
            }

            set
            {
                // Assigning the current value returns early, so no change notification is raised.
                if ((this.content == value))
                {
                    return;
                }

                this.content = value;
                this.OnPropertyChanged();
            }
        }

        [DefaultValue(ChartTitle.DefaultBorder)]
        public bool Border
        {
            get
            {
                return this.border;
            }

            set
            {
                if ((this.border == value))
                {
                    return;
                }

                this.border = value;
                this.OnPropertyChanged();
            }
        }

        [DefaultValue(ChartTitle.DefaultHorizontalAlignment)]
        public C1.Win.Document.FlexChart.HorizontalAlignment HorizontalAlignment
        {
            get
            {
                return this.horizontalAlignment;
            }

            set
            {
                if ((this.horizontalAlignment == value))
                {
                    return;
                }

                this.horizontalAlignment = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Read-only: callers change the style's members, never swap the object, which keeps
        /// AssignFrom, CopyTo and the reader working on the same instance.
        /// </summary>
        public C1.Win.FlexReport.FlexChart.ChartStyle Style
        {
            get
            {
                return this.style;
            }
        }

        public C1.Win.FlexReport.FlexChart.ChartStyle BorderStyle
        {
            get
            {
                return this.borderStyle;
            }
        }

        static ChartTitle()
        {
            C1.Win.FlexReport.FlexChart.ChartTitle.propsTable = new C1.Win.FlexReport.FlexChart.ChartTitle.ChartTitlePropsTable();
        }

        /// <summary>
        /// Registers the five title properties; the reader delegates write straight into fields, so
        /// loading raises no property-change notifications.
        /// </summary>
        private class ChartTitlePropsTable : C1PropsTable<ChartTitle>
        {
            private const string ContentProp = "Content";

            private const string BorderProp = "Border";

            private const string HorizontalAlignmentProp = "HorizontalAlignment";

            private const string StyleProp = "Style";

            private const string BorderStyleProp = "BorderStyle";

            public ChartTitlePropsTable() : 
                    base()
            {
                // Content is written only when non-empty, mirroring ShouldSerializeContent, so a
                // missing entry leaves content at whatever it already was.
                this.RegisterProp("Content", (C1WriterBase w, ChartTitle o) =>
                {
                    if (o.ShouldSerializeContent())
                    {
                        w.WriteString("Content", o.content);
                    }

                }, (C1ReaderBase r, ChartTitle o) =>
                {
                    o.content = r.ReadString();
                });
                this.RegisterProp("Border", (C1WriterBase w, ChartTitle o) =>
                {
                    // The default is passed along with the value, unlike Content and the styles,
                    // which are guarded by an explicit ShouldSerialize check.
                    w.WriteBool("Border", o.border, ChartTitle.DefaultBorder);
                }, (C1ReaderBase r, ChartTitle o) =>
                {
                    o.border = r.ReadBool();
                });
                this.RegisterProp("HorizontalAlignment", (C1WriterBase w, ChartTitle o) =>
                {
                    w.WriteEnum<C1.Win.Document.FlexChart.HorizontalAlignment>("HorizontalAlignment", o.horizontalAlignment, ChartTitle.DefaultHorizontalAlignment);
                }, (C1ReaderBase r, ChartTitle o) =>
                {
                    o.horizontalAlignment = r.ReadEnum<C1.Win.Document.FlexChart.HorizontalAlignment>();
                });
                this.RegisterProp("Style", (C1WriterBase w, ChartTitle o) =>
                {
                    // A style with nothing to serialize is left out entirely.
                    if (o.ShouldSerializeStyle())
                    {
                        w.WriteObject("Style", o.style, false, false);
                    }

                }, (C1ReaderBase r, ChartTitle o) =>
                {
                    // Reads into the existing style object instead of creating a new one, keeping
                    // the instance made in the constructor.
                    r.ReadObject(o.style, null);
                });
                this.RegisterProp("BorderStyle", (C1WriterBase w, ChartTitle o) =>
                {
                    if (o.ShouldSerializeBorderStyle())
                    {
                        w.WriteObject("BorderStyle", o.borderStyle, false, false);
                    }

                }, (C1ReaderBase r, ChartTitle o) =>
                {
                    r.ReadObject(o.borderStyle, null);
                });
            }
        }
    }

    /// <summary>
    /// Named chart object holding the expressions and sort mode that group, filter and sort chart
    /// data, plus a label expression.
    /// </summary>
    public class DataGroup : C1.Win.FlexReport.FlexChart.ChartNamedObject
    {
        private const SortEnum DefaultSort = SortEnum.Ascending;
        private string groupExpression;

        private string sortExpression;

        private string filterExpression;

        private string filterOutName;

        private SortEnum sort = DataGroup.DefaultSort;

        /// <summary>
        /// Has no public property in this class; it is moved only by AssignFrom, ShouldSerialize
        /// and the props table.
        /// </summary>
        private string labelExpression;
        private static readonly C1.Win.FlexReport.FlexChart.DataGroup.DataGroupPropsTable propsTable;

        private bool ShouldSerializeGroupExpression()
        {
            return !string.IsNullOrEmpty(this.groupExpression);
        }

        private bool ShouldSerializeSortExpression()
        {
            return !string.IsNullOrEmpty(this.sortExpression);
        }

        private bool ShouldSerializeFilterExpression()
        {
            return !string.IsNullOrEmpty(this.filterExpression);
        }

        private bool ShouldSerializeFilterOutName()
        {
            return !string.IsNullOrEmpty(this.filterOutName);
        }

        private bool ShouldSerializeLabelExpression()
        {
            return !string.IsNullOrEmpty(this.labelExpression);
        }

        internal bool ShouldSerialize()
        {
            // Any non-empty expression or name, or a Sort other than Ascending, makes the group
            // worth writing.
            return this.ShouldSerializeGroupExpression() || this.ShouldSerializeSortExpression() || this.ShouldSerializeFilterExpression() || this.ShouldSerializeFilterOutName() || this.sort != DataGroup.DefaultSort || this.ShouldSerializeLabelExpression();
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return C1.Win.FlexReport.FlexChart.DataGroup.propsTable;
        }

        public override object CreateSame()
        {
            return new DataGroup();
        }

        public override void AssignFrom(object source)
        {
            // A null or non-DataGroup source leaves this group unchanged. base.AssignFrom is not
            // called, so this method copies only the six fields below.
            C1.Win.FlexReport.FlexChart.DataGroup group = source as C1.Win.FlexReport.FlexChart.DataGroup;
            if ((group == null))
            {
                return;
            }

            this.groupExpression = group.groupExpression;
            this.sortExpression = group.sortExpression;
            this.filterExpression = group.filterExpression;
            this.filterOutName = group.filterOutName;
            this.sort = group.sort;
            this.labelExpression = group.labelExpression;
        }

        public override FlexChartFieldBase Field
        {
            get
            {
                // Walks two steps up: group to its collection, then collection to its owner. The
                // result is null when the group is in no collection or the collection's owner is
                // not a chart field.
                C1.Win.FlexReport.FlexChart.DataGroupCollection collection = this.Owner;
                if ((collection != null))
                {
                    return collection.Owner as C1.Win.FlexReport.FlexChart.FlexChartFieldBase;
                }

                return null;
            }
        }

        [Browsable(false)]
        public C1.Win.FlexReport.FlexChart.DataGroupCollection Owner
        {
            get
            {
                // Cast rather than as: an owner of any other type throws here instead of returning
                // null.
                return (C1.Win.FlexReport.FlexChart.DataGroupCollection)base.Owner;
            }
        }

        [DefaultValue(DataGroup.DefaultSort)]
        [C1Description("FlexChartDataGroup.Sort", "The sort type of the data group.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public SortEnum Sort
        {
            get
            {
                return this.sort;
            }

            set
            {
                // Unchanged values return early, so the designer refresh implied by
                // RefreshProperties only follows real changes.
                if ((this.sort == value))
                {
                    return;
                }

                this.sort = value;
                this.OnPropertyChanged();
            }
        }

        [C1Description("FlexChartDataGroup.GroupExpression", "The expression for grouping.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string GroupExpression
        {
            get
            {
                return this.groupExpression;
            }

            set
            {
                if ((this.groupExpression == value))
                {
                    return;
                }

                this.groupExpression = value;
                this.OnPropertyChanged();
            }
        }

        [C1Description("FlexChartDataGroup.FilterExpression", "The expression for filtering. After grouping by GroupExpression, data is filtered by FilterExpression.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string FilterExpression
        {
            get
            {
                return this.filterExpression;
            }

            set
            {
                if ((this.filterExpression == value))
                {
                    return;
                }

                this.filterExpression = value;
                this.OnPropertyChanged();
            }
        }

        [C1Description("FlexChartDataGroup.SortExpression", "The sorting expression. Applied after filtering.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string SortExpression
        {
            get
            {
                return this.sortExpression;
            }

            set
            {
                if ((this.sortExpression == value))
                {
                    return;
                }

                this.sortExpression = value;
                this.OnPropertyChanged();
            }
        }

        [C1Description("FlexChartDataGroup.FilterOutName", "The name of a new group which combines all filtered out data. If empty, filtered out data is discarded.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string FilterOutName
        {
            get
            {
                return this.filterOutName;
            }

            set
            {
                if ((this.filterOutName == value))
                {
                    return;
                }

                this.filterOutName = value;
                this.OnPropertyChanged();
            }
        }

        public DataGroup()
        {
        }

        static DataGroup()
        {
            C1.Win.FlexReport.FlexChart.DataGroup.propsTable = new C1.Win.FlexReport.FlexChart.DataGroup.DataGroupPropsTable();
        }

        /// <summary>
        /// Adds the data-group properties on top of the registrations made by the named-object base
        /// table.
        /// </summary>
        private class DataGroupPropsTable : ChartNamedObject.NamedObjectPropsTable<DataGroup>
        {
            private const string GroupExpressionProp = "GroupExpression";

            private const string FilterExpressionProp = "FilterExpression";

            private const string SortExpressionProp = "SortExpression";

            private const string FilterOutNameProp = "FilterOutName";

            private const string SortProp = "Sort";

            private const string LabelExpressionProp = "LabelExpression";

            public DataGroupPropsTable() : 
                    base()
            {
                // WriteIfNotNullOrEmpty applies the same empty-means-unset rule as the private
                // ShouldSerialize helpers, so an empty expression is never written.
                this.RegisterProp("SortExpression", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteIfNotNullOrEmpty("SortExpression", o.sortExpression);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.sortExpression = r.ReadString();
                });
                this.RegisterProp("FilterExpression", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteIfNotNullOrEmpty("FilterExpression", o.filterExpression);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.filterExpression = r.ReadString();
                });
                this.RegisterProp("FilterOutName", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteIfNotNullOrEmpty("FilterOutName", o.filterOutName);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.filterOutName = r.ReadString();
                });
                this.RegisterProp("GroupExpression", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteIfNotNullOrEmpty("GroupExpression", o.groupExpression);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.groupExpression = r.ReadString();
                });
                this.RegisterProp("LabelExpression", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteIfNotNullOrEmpty("LabelExpression", o.labelExpression);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.labelExpression = r.ReadString();
                });
                // Sort is the one non-string member; it is written with its default, Ascending,
                // alongside the value.
                this.RegisterProp("Sort", (C1WriterBase w, DataGroup o) =>
                {
                    w.WriteEnum<SortEnum>("Sort", o.sort, DataGroup.DefaultSort);
                }, (C1ReaderBase r, DataGroup o) =>
                {
                    o.sort = r.ReadEnum<SortEnum>();
                });
            }
        }
    }

    /// <summary>
    /// Collection type that DataGroup.Owner casts to; DataGroup.Field reads this collection's Owner
    /// to reach the chart field.
    /// </summary>
    public class DataGroupCollection : NamedCollection<C1.Win.FlexReport.FlexChart.DataGroup>
    {

        public DataGroupCollection()
        {
        }
    }

    /// <summary>
    /// Data label that adds a Position to the settings handled by DataLabelBase.
    /// </summary>
    public class DataLabel : DataLabelBase
    {

        /// <summary>
        /// None is the starting position, so a label whose position was never set is not written by
        /// ShouldSerialize on that account.
        /// </summary>
        private const C1.Chart.LabelPosition DefaultPosition = C1.Chart.LabelPosition.None;
        private static readonly C1.Win.FlexReport.FlexChart.DataLabel.DataLabelPropsTable propsTable;

        private C1.Chart.LabelPosition position = DataLabel.DefaultPosition;

        /// <summary>
        /// The field may be null, as CreateSame passes.
        /// </summary>
        internal DataLabel(C1.Win.FlexReport.FlexChart.FlexChartField field) : 
                base(field)
        {
        }

        internal override bool ShouldSerialize()
        {
            // Position is checked only after the base settings, so either a base setting or a
            // non-None position makes the label worth writing.
            return base.ShouldSerialize() || this.position != DataLabel.DefaultPosition;
        }

        /// <summary>
        /// Base state is reset first, then the position returns to None.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();
            this.position = DataLabel.DefaultPosition;
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return C1.Win.FlexReport.FlexChart.DataLabel.propsTable;
        }

        public override void AssignFrom(object source)
        {
            // The base copy runs for any source; position is copied only from a DataLabel, so
            // another DataLabelBase leaves this label's position unchanged.
            base.AssignFrom(source);
            C1.Win.FlexReport.FlexChart.DataLabel label = source as C1.Win.FlexReport.FlexChart.DataLabel;
            if ((label == null))
            {
                return;
            }

            this.position = label.position;
        }

        public override object CreateSame()
        {
            // A label made here has no field, like a title from ChartTitle.CreateSame.
            return new DataLabel(null);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public override void CopyTo(C1.Win.Document.FlexChart.DataLabelBase dst)
        {
            // The base copy is applied before the cast, so a target that is not a document
            // DataLabel receives the base settings and then throws InvalidCastException.
            base.CopyTo(dst);
            ((C1.Win.Document.FlexChart.DataLabel)dst).Position = this.position;
        }

        [DefaultValue(DataLabel.DefaultPosition)]
        public C1.Chart.LabelPosition Position
        {
            get
            {
                return this.position;
            }

            set
            {
                if ((this.position == value))
                {
                    return;
                }

                this.position = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Runs once, before any DataLabel is used, so GetPropsTable never returns null.
        /// </summary>
        static DataLabel()
        {
            C1.Win.FlexReport.FlexChart.DataLabel.propsTable = new C1.Win.FlexReport.FlexChart.DataLabel.DataLabelPropsTable();
        }

        /// <summary>
        /// Adds Position on top of the registrations made by the generic DataLabelBase table.
        /// </summary>
        private class DataLabelPropsTable : DataLabelBase.DataLabelPropsTable<C1.Win.FlexReport.FlexChart.DataLabel>
        {
            private const string PositionProp = "Position";

            public DataLabelPropsTable() : 
                    base()
            {
                // Position is written with None as its default; the reader sets the field directly
                // without a change notification.
                this.RegisterProp("Position", (C1WriterBase w, DataLabel o) =>
                {
                    w.WriteEnum<C1.Chart.LabelPosition>("Position", o.position, DataLabel.DefaultPosition);
                }, (C1ReaderBase r, DataLabel o) =>
                {
                    o.position = r.ReadEnum<C1.Chart.LabelPosition>();
                });
            }
        }
    }
}
