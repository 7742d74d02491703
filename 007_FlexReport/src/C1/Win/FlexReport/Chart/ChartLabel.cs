using C1.Win.Document;
using C1.Win.FlexReport.Design;
using C1.Win.Interop;
using C1.Win.Document.Serialization;
using System.ComponentModel;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// A chart label. It keeps its own settings, raises PropertyChanged when they change, takes its
  /// style defaults from the owning chart, copies settings from another label, and saves and loads
  /// through a static property table.
  /// </summary>
  public class ChartLabel : ChartRect
  {
    public ChartLabel()
    {
      InitializeLabel();
    }

    void InitializeLabel()
    {
      // The base setup runs first. Then the style object and both change subscriptions are
      // created, because IsDefault, AssignFrom and the property table all use _style and
      // _attachMethodData directly and need them to exist.
      SetVisibleValue(false);
      _style = new ChartStyle();
      // Any change inside the style is reported as a change of the Style property. The literal
      // matches StylePropName.
      this._style.PropertyChanged += delegate
                                  {
                                    OnPropertyChanged("Style");
                                  };
      // Changes inside the nested attachment data are reported as a change of AttachMethodData, so
      // listeners only need to watch the label.
      _attachMethodData.PropertyChanged += delegate
                               {
                                 OnPropertyChanged(AttachMethodDataPropName);
                               };
    }

    private ChartLabelsCollection _labelsCollection;

    internal ChartLabelsCollection LabelsCollection
    {
      get
      {
        return _labelsCollection;
      }
      set
      {
        this._labelsCollection = value;
        // Attaching the label to a collection makes the chart's DefaultLabelStyle the base of this
        // label's style. Detaching it, by setting null, clears that base. A non-null collection
        // must already have its Chart set, or this line throws.
        _style.SetBaseStyle(_labelsCollection == null ? null : _labelsCollection.Labels.DefaultLabelStyle);
      }
    }
    #region Location

    /// <summary>
    /// Hidden from the property grid and from IntelliSense. Reads and writes still go to the base
    /// Location unchanged.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public override Point Location
    {
      get
      {
        return base.Location;
      }
      set
      {
        base.Location = value;
      }
    }

    #endregion

    #region Connected

    private bool _connected;

    /// <summary>
    /// Indicates whether a connecting line is drawn to the associated data point.
    /// </summary>
    /// <remarks>
    /// <para>Labels can optionally be offset from the data point they represent.
    /// This can help avoid labels overlapping each other.</para>
    /// <para>If the label is offset, you can set the <b>Connected</b> property to
    /// <b>true</b> to draw a line connecting the label and the original data point
    /// the label represents.</para>
    /// </remarks>
    [C1Description("ChartLabel.Connected", "Indicates whether a connecting line is drawn to the associated data point.")]
    [DefaultValue(false)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public bool Connected
    {
      get
      {
        return _connected;
      }
      set
      {
        // Setting the same value again returns early, so no PropertyChanged is raised. Every
        // setter on this class follows the same pattern.
        if (_connected == value)
        {
          return;
        }

        this._connected = value;
        OnPropertyChanged("Connected");
      }
    }

    #endregion

    #region Name

    private string _name = "";

    /// <summary>
    /// The label name.
    /// </summary>
    /// <remarks>If the label does not have a name, the chart defaults to using the
    /// displayed data value of the label as the label's name.</remarks>
    [C1Description("ChartLabel.Name", "The label name.")]
    [DefaultValue("")]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public string Name
    {
      get
      {
        return _name;
      }
      set
      {
        if (_name == value)
        {
          return;
        }

        this._name = value;
        OnPropertyChanged("Name");
      }
    }

    #endregion

    #region Offset

    /// <summary>
    /// Stored in twips. PageUnitConverter only changes how the value is shown and entered in the
    /// designer.
    /// </summary>
    private double _offset;

    /// <summary>
    /// The offset distance from the associated data point in twips.
    /// </summary>
    /// <remarks>Labels can optionally be offset from the data point they represent.
    /// This can help avoid labels overlapping each other.</remarks>
    [C1Description("ChartLabel.Offset", "The offset distance from the associated data point in twips.")]
    [DefaultValue(0d)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    [TypeConverter(typeof(PageUnitConverter))]
    public double Offset
    {
      get
      {
        return _offset;
      }
      set
      {
        if (_offset == value)
        {
          return;
        }

        this._offset = value;
        OnPropertyChanged(OffsetPropName);
      }
    }

    #endregion

    #region Text

    private string _text = "";

    /// <summary>
    /// The label text.
    /// </summary>
    /// <remarks>The chart uses this property's value as the text to display in the
    /// label. If this property is not specified, the chart takes the text from the
    /// associated data of a chart series. You can add labels whose text properties
    /// are not set to add objects or other special markings to charts. If you programmatically
    /// add text to your chart's label collection, you must also set the label
    /// location so the chart knows where to draw the label.</remarks>
    [C1Description("ChartLabel.Text", "The label text.")]
    [DefaultValue("")]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public string Text
    {
      get
      {
        return _text;
      }
      set
      {
        if (_text == value)
        {
          return;
        }

        this._text = value;
        OnPropertyChanged(TextPropertyName);
      }
    }

    #endregion

    #region AttachMethod

    private ChartAttachMethod _attachMethod;

    /// <summary>
    /// The label attachment method.
    /// </summary>
    /// <remarks>By default, the chart assumes you will specify the location of the label
    /// as (X, Y) pair expressed in pixels. The attachment method indicates whether you want
    /// specify a different syntax for specifying the label's location.</remarks>
    [C1Description("ChartLabel.AttachMethod", "The label attachment method.")]
    [DefaultValue(ChartAttachMethod.Coordinate)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public ChartAttachMethod AttachMethod
    {
      get
      {
        return _attachMethod;
      }
      set
      {
        if (_attachMethod == value)
        {
          return;
        }

        this._attachMethod = value;
        OnPropertyChanged(AttachMethodPropName);
      }
    }

    #endregion

    #region AttachMethodData

    /// <summary>
    /// Readonly, so the instance is never swapped. Its event subscription from InitializeLabel
    /// therefore stays valid. Copying and loading both fill this same instance.
    /// </summary>
    private readonly ChartAttachMethodData _attachMethodData = new ChartAttachMethodData();

    /// <summary>
    /// Gets the attachment data for the label.
    /// </summary>
    /// <remarks>The chart uses this property to add the label at the specified location.
    /// The members of the ChartAttachMethodData object that this property returns will be
    /// updated depending on the value of the <b>AttachMethood</b> property.</remarks>
    [C1Description("ChartLabel.AttachMethodData", "Gets the attachment data for the label.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public ChartAttachMethodData AttachMethodData
    {
      get
      {
        return _attachMethodData;
      }
    }

    /// <summary>
    /// The designer serializes the attachment data only when it differs from its defaults.
    /// </summary>
    private bool ShouldSerializeAttachMethodData()
    {
      return !_attachMethodData.IsDefault;
    }

    #endregion

    #region Compass

    private ChartLabelCompass _compass = ChartLabelCompass.Auto;

    /// <summary>
    /// The position of the label relative to its specified location.
    /// </summary>
    [C1Description("ChartLabel.Compass", "The position of the label relative to its specified location.")]
    [DefaultValue(ChartLabelCompass.Auto)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public ChartLabelCompass Compass
    {
      get
      {
        return _compass;
      }
      set
      {
        if (_compass == value)
        {
          return;
        }

        this._compass = value;
        OnPropertyChanged(CompassPropName);
      }
    }

    #endregion

    #region RotationOverride

    private int _rotationOverride;

    /// <summary>
    /// The rotation angle of the label, in degrees. Overrides the Rotation value set in the style.
    /// </summary>
    [C1Description("ChartLabel.RotationOverride", "The rotation angle of the label, in degrees. Overrides the Rotation value set in the style.")]
    [DefaultValue(0)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public int RotationOverride
    {
      get
      {
        return _rotationOverride;
      }
      set
      {
        if (_rotationOverride == value)
        {
          return;
        }

        this._rotationOverride = value;
        OnPropertyChanged(RotationOverridePropName);
      }
    }

    #endregion

    #region View3D

    private ChartLabelView3D _view3D;

    /// <summary>
    /// The 3D-View plane of a label of a 3D chart.
    /// </summary>
    [C1Description("ChartLabel.View3D", "The 3D-View plane of a label of a 3D chart.")]
    [DefaultValue(ChartLabelView3D.None)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public ChartLabelView3D View3D
    {
      get
      {
        return _view3D;
      }
      set
      {
        if (_view3D == value)
        {
          return;
        }

        this._view3D = value;
        OnPropertyChanged(View3DPropName);
      }
    }

    #endregion

    #region Style

    private ChartStyle _style;

    /// <summary>
    /// The style of the label.
    /// </summary>
    [C1Description("ChartLabel.Style", "The style of the label.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public ChartStyle Style
    {
      get
      {
        return _style;
      }
    }

    /// <summary>
    /// The style is serialized only when it differs from its defaults. The file writer uses the
    /// same check.
    /// </summary>
    private bool ShouldSerializeStyle()
    {
      return !_style.IsDefault;
    }

    #endregion

    #region Image

    private PictureHolder _image;

    /// <summary>
    /// The label's image
    /// </summary>
    [C1Description("ChartLabel.Image", "The label's image")]
    [DefaultValue(null)]
    [RefreshProperties(RefreshProperties.All)]
    [NotifyParentProperty(true)]
    public object Image
    {
      get
      {
        return _image;
      }
      set
      {
        // Only a different picture is rebuilt. Assigning an equivalent value raises no event.
        if (!PictureHolder.AreSame(_image, value))
        {
          // A label that is not attached to a collection has no report. In that case the base path
          // is computed from a null report.
          var report = _labelsCollection == null ? null : _labelsCollection.Labels.OwnerField.ParentReport;
          _image = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(report));
          OnPropertyChanged(ImagePropName);
        }
      }
    }

    #endregion

    /// <summary>
    /// An unnamed label falls back to the base text. A named label shows its name.
    /// </summary>
    public override string ToString()
    {
      if (string.IsNullOrEmpty(_name))
      {
        return base.ToString();
      }

      return _name;
    }

    internal override bool IsDefault
    {
      get
      {
        // This must list every setting with the same default used by its DefaultValue attribute,
        // its writer default and the constants below. A property added without a matching clause
        // here would be ignored when deciding whether the label can be skipped.
        return base.IsDefault
          && !_connected
          && _name == ""
          && _offset == 0
          && _style.IsDefault
          && _text == ""
          && _attachMethod == ChartAttachMethod.Coordinate
          && _compass == ChartLabelCompass.Auto
          && _rotationOverride == 0
          && _view3D == ChartLabelView3D.None
          && _attachMethodData.IsDefault
          && _image == null;
      }
    }

    public override void AssignFrom(ChartObject source)
    {
      base.AssignFrom(source);

      // A source that is not a ChartLabel copies only the base rectangle settings.
      var lbl = source as ChartLabel;
      if(lbl == null)
        return;

      // Fields are written directly, so copying raises no PropertyChanged for these values.
      _connected = lbl._connected;
      _name = lbl._name;
      _offset = lbl._offset;
      _text = lbl._text;
      _attachMethod = lbl._attachMethod;
      _compass = lbl._compass;
      _rotationOverride = lbl._rotationOverride;
      _view3D = lbl._view3D;
      // The style and the attachment data are copied into the existing objects rather than
      // replaced, so the subscriptions made in InitializeLabel keep working. Copying into them can
      // still raise their own change events.
      _style.AssignFrom(lbl._style);
      _attachMethodData.AssignFrom(lbl._attachMethodData);
      // The image is assigned through PictureHolder.Assign by reference, so the holder decides how
      // the picture is shared or copied.
      PictureHolder.Assign(ref _image, lbl._image);
    }

    /// <summary>
    /// One table is shared by every label. The read and write delegates receive the label as a
    /// parameter and keep no state of their own.
    /// </summary>
    private static readonly ChartLabelProps _props = new ChartLabelProps();
    internal override IC1PropsTable GetPropsTable()
    {
      return _props;
    }

    private class ChartLabelProps : RectPropsTable<ChartLabel>
    {
      public ChartLabelProps()
      {
        // Each writer passes the property's default, and that default must stay equal to the one
        // in IsDefault. Each reader sets the field directly, so loading raises no PropertyChanged.
        RegisterProp(ConnectedPropertyName, delegate(C1WriterBase w, ChartLabel o)
                                              {
                                                w.WriteBool(ConnectedPropertyName, o._connected, false);
                                              }, delegate(C1ReaderBase r, ChartLabel o)
                                                   {
                                                     o._connected = r.ReadBool();
                                                   });
        RegisterProp(NamePropertyName, delegate(C1WriterBase w, ChartLabel o)
                                         {
                                           w.WriteIfNotNullOrEmpty(NamePropertyName, o._name);
                                         }, delegate(C1ReaderBase r, ChartLabel o)
                                              {
                                                o._name = r.ReadString();
                                              });
        RegisterProp(TextPropertyName, delegate(C1WriterBase w, ChartLabel o)
                                        {
                                          w.WriteIfNotNullOrEmpty(TextPropertyName, o._text);
                                        }, delegate(C1ReaderBase r, ChartLabel o)
                                             {
                                               o._text = r.ReadString();
                                             });
        RegisterProp(AttachMethodPropName, delegate(C1WriterBase w, ChartLabel o)
                                             {
                                               w.WriteEnum(AttachMethodPropName, o._attachMethod, ChartAttachMethod.Coordinate);
                                             }, delegate(C1ReaderBase r, ChartLabel o)
                                                  {
                                                    o._attachMethod = r.ReadEnum<ChartAttachMethod>();
                                                  });
        RegisterProp(CompassPropName, delegate(C1WriterBase w, ChartLabel o)
                                        {
                                          w.WriteEnum(CompassPropName, o._compass, ChartLabelCompass.Auto);
                                        }, delegate(C1ReaderBase r, ChartLabel o)
                                             {
                                               o._compass = r.ReadEnum<ChartLabelCompass>();
                                             });

        RegisterProp(OffsetPropName, delegate(C1WriterBase w, ChartLabel o)
                                       {
                                         w.WriteDouble(OffsetPropName, o._offset, 0);
                                       }, delegate(C1ReaderBase r, ChartLabel o)
                                            {
                                              o._offset = r.ReadDouble();
                                            });

        RegisterProp(RotationOverridePropName, delegate(C1WriterBase w, ChartLabel o)
                                                 {
                                                   w.WriteInt(RotationOverridePropName, o._rotationOverride, 0);
                                                 }, delegate(C1ReaderBase r, ChartLabel o)
                                                      {
                                                        o._rotationOverride = r.ReadInt();
                                                      });

        RegisterProp(View3DPropName, delegate(C1WriterBase w, ChartLabel o)
                                       {
                                         w.WriteEnum(View3DPropName, o._view3D, ChartLabelView3D.None);
                                       }, delegate(C1ReaderBase r, ChartLabel o)
                                            {
                                              o._view3D = r.ReadEnum<ChartLabelView3D>();
                                            });
        // Style and AttachMethodData are written only when they are not default. Their readers
        // fill the existing objects in place.
        RegisterProp("Style", delegate(C1WriterBase w, ChartLabel o)
                                                                  {
                                                                    if(o.ShouldSerializeStyle())
                                                                      w.WriteObject("Style", o._style, false, false);
                                                                  }, delegate(C1ReaderBase r, ChartLabel o)
                                                                       {
                                                                         r.ReadObject(o._style, null);
                                                                       });
        RegisterProp(AttachMethodDataPropName, delegate(C1WriterBase w, ChartLabel o)
                                                 {
                                                   if (o.ShouldSerializeAttachMethodData())
                                                     w.WriteObject(AttachMethodDataPropName, o._attachMethodData, false, false);
                                                 }, delegate(C1ReaderBase r, ChartLabel o)
                                                      {
                                                        r.ReadObject(o._attachMethodData, null);
                                                      });
        RegisterProp(ImagePropName, delegate(C1WriterBase w, ChartLabel o)
                                      {
                                        // A null image writes nothing. Loading then leaves _image
                                        // as it was.
                                        if (o._image != null)
                                          w.WriteObject(ImagePropName, o._image, false, false);
                                      }, delegate(C1ReaderBase r, ChartLabel o)
                                           {
                                             // A new empty holder is filled by the reader and then
                                             // replaces any current image. It is not built through
                                             // the Image setter, so no base path is applied and no
                                             // event is raised.
                                             var img = PictureHolder.FromObject(null, null);
                                             r.ReadObject(img, null);
                                             o._image = img;
                                           }
          );

      }
    }

    /// <summary>
    /// These strings are the keys in saved report definitions and, where they spell the property's
    /// name, also the names raised in PropertyChanged. Changing any of them stops existing files
    /// from loading that setting, so keep the exact spelling.
    /// </summary>
    internal const string ConnectedPropertyName = "Connnected";
    internal const string NamePropertyName = "Nname";
    internal const string OffsetPropName = "Offset";
    internal const string StylePropName = "Style";
    internal const string TextPropertyName = "Text";
    internal const string AttachMethodPropName = "AttachMethod";
    internal const string AttachMethodDataPropName = "AttachMethodData";
    internal const string CompassPropName = "Compass";
    internal const string RotationOverridePropName = "RotationOverride";
    internal const string View3DPropName = "View3D";
    internal const string ImagePropName = "Image";

    #region defaults

    /// <summary>
    /// These defaults must match the DefaultValue attributes, the writer defaults in
    /// ChartLabelProps and the checks in IsDefault.
    /// </summary>
    internal const bool DefaultConnected = false;
    internal const string DefaultName = "";
    internal const double DefaultOffset = 0;
    internal const string DefaultText = "";
    internal const ChartAttachMethod DefaultAttachMethod = ChartAttachMethod.Coordinate;
    internal const ChartLabelCompass DefaultCompass = ChartLabelCompass.Auto;
    internal const int DefaultRotationOverride = 0;
    internal const ChartLabelView3D DefaultView3D = ChartLabelView3D.None;

    #endregion

  }
}
