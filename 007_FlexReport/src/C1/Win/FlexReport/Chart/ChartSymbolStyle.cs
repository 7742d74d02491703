namespace C1.Win.FlexReport.Chart {
    using System.ComponentModel;
    using System.Drawing;
    using C1.Win.Document.Serialization;
    using C1.Win.FlexReport.Design;
    using C1.Win.Interop;
    
    /// <summary>
    /// The <see cref="ChartSymbolStyle"/> class defines the properties of the symbol used to represent the data points. 
    /// <para>
    /// In reports, you set the ChartSymbol property to a ChartSymbol object and modifies its Style property to
    /// define the shape and the color of the symbol used to represent data points. By default, the symbol style is Box.
    /// </para>
    /// </summary>
    /// <seealso cref="ChartSymbol"/>
    public class ChartSymbolStyle : ChartObject {
        /// <summary>
        /// Transparent color
        /// </summary>
        private static readonly Color Transparent = C1Colors.Transparent;
        /// <summary>
        /// Transparent color
        /// </summary>
        private static readonly Color OutlineColorDef = C1Colors.Transparent;
        #region Property Names

        private const string _Prop_Color = "Color";
        private const string _Prop_OutlineColor = "OutlineColor";
        private const string _Prop_OutlineWidth = "OutlineWidth";
        private const string _Prop_Shape = "Shape";
        private const string _Prop_Size = "Size";
        /// <summary>
        /// Twips, as for SizeDef; these constants also feed the DefaultValue attributes, IsDefault
        /// and the writers, so changing one changes which values are saved.
        /// </summary>
        private const double OutlineWidthDef = 15.0;
        private const ChartSymbolShape ShapeDef = ChartSymbolShape.Box;
        private const double SizeDef = 75.0;

        #endregion

        #region Ctor
        public ChartSymbolStyle() {

        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the color of the data point symbol. The default value is Color.Transparent.
        /// </summary>
        [C1Description("ChartSymbolStyle.Color", "The color of the data point symbol.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color Color {
            get {
                return color;
            }
            set {

                // Colours are compared through C1Colors rather than with ==, so assigning a colour
                // that compares equal raises no change notice.
                if (C1Colors.AreColorsEqual(this.color, value)) {
                    return;
                }

                this.color = value;
                OnPropertyChanged(_Prop_Color);
            }
        }
        
        /// <summary>
		/// used by the Designer that supports this class the check the Reset state of the control
		/// </summary>
		/// <returns></returns>
		internal bool ShouldSerializeColor () {
			// Returns true only when the colour differs from transparent; IsDefault and the writer
			// both use this test.
			return !C1Colors.AreColorsEqual(this.color, Transparent);
		}

		/// <summary>
		/// used by the Designer that supports this class to reset the state of the control
		/// </summary>
		internal void ResetColor () {
			// Goes through the setter so that a reset raises a change notice when the colour
			// actually changes.
			Color = Transparent;
		}

        /// <summary>
        /// Gets or sets the outline color of the data point symbol. The default value is Color.Transparent.
        /// </summary>
        [C1Description("ChartSymbolStyle.OutlineColor", "The outline color of the data point symbol.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color OutlineColor {
            get {
                return outlineColor;
            }
            set {

                if (C1Colors.AreColorsEqual(outlineColor, value)) {
                    return;
                }

                outlineColor = value;
                OnPropertyChanged(_Prop_OutlineColor);
            }
        }
        
        /// <summary>
		/// used by the Designer that supports this class the check the Reset state of the control
		/// </summary>
		/// <returns></returns>
		internal bool ShouldSerializeOutlineColor () {
			return !C1Colors.AreColorsEqual(outlineColor, OutlineColorDef);
		}

		/// <summary>
		/// used by the Designer that supports this class to reset the state of the control
		/// </summary>
		internal void ResetOutlineColor () {
			// Goes through the setter so that a reset raises a change notice when the outline
			// colour actually changes.
			OutlineColor = OutlineColorDef;
		}
        /// <summary>
        /// Gets or sets the outline width of the data piont symbol, in twips. The default value is 15 twips.
        /// </summary>
        [C1Description("ChartSymbolStyle.OutlineWidth", "The outline width of the data piont symbol, in twips.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        [DefaultValue(OutlineWidthDef)]
        public double OutlineWidth {
            get {
                return outlineWidth;
            }
            set {
                // This is an exact double comparison, so a value that differs only by rounding
                // still counts as a change and raises a notice.
                if (outlineWidth == value) {
                    return;
                }

                outlineWidth = value;
                OnPropertyChanged(_Prop_OutlineWidth);

            }
        }

        /// <summary>
        /// Gets or sets the shape of the data point symbol. The default value is ChartSymbolShape.Box.
        /// </summary>
        [C1Description("ChartSymbolStyle.Shape", "The shape of the data point symbol.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DefaultValue(ShapeDef)]
        public ChartSymbolShape Shape {
            get {
                return shape;
            }
            set {
                if (shape == value) {
                    return;
                }

                shape = value;
                OnPropertyChanged(_Prop_Shape);

            }
        }

        /// <summary>
        /// Gets or sets the size of the data point symbol, in twips. The default value is 75 twips.
        /// </summary>
        [C1Description("ChartSymbolStyle.Size", "The size of the data point symbol, in twips.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        [DefaultValue(SizeDef)]
        public double Size {
            get {
                return size;
            }
            set {
                // This is an exact double comparison, in the same way as for OutlineWidth.
                if (size == value) {
                    return;
                }

                size = value;
                OnPropertyChanged(_Prop_Size);

            }
        }
        #endregion

        #region Private Properties
        //Internal properties
        internal override bool IsDefault {
            get {
                // All five symbol settings must match their defaults for the style to count as
                // default. The two colours use the same colour comparison as serialization, so a
                // colour that compares equal to transparent still counts as default.
                return base.IsDefault &&
                    !ShouldSerializeColor() &&
                    !ShouldSerializeOutlineColor() &&
					outlineWidth == OutlineWidthDef &&
					shape == ShapeDef &&
					size == SizeDef;
            }
        }
        #endregion

        #region Assign
        /// <param name="source">The source</param>
        public override void AssignFrom(ChartObject source)
        {
            base.AssignFrom(source);
            // A source of any other ChartObject type gets only the base state copied; the symbol
            // settings keep their current values.
            ChartSymbolStyle chartSymbol = source as ChartSymbolStyle;
            if (chartSymbol == null) {
                return;
            }
			// Fields are copied directly rather than through the property setters, so this copy
			// raises no change notice for the individual properties. Copying color and outline
			// color this way keeps the exact source values even where the colour comparison would
			// treat them as equal.
			color = chartSymbol.color;
			outlineColor = chartSymbol.outlineColor;
			outlineWidth = chartSymbol.outlineWidth;
			shape = chartSymbol.shape;
			size = chartSymbol.size;
        }
        #endregion
        #region Fields
        /// <summary>
        /// The initial values must equal the defaults that IsDefault and serialization test
        /// against, or a new style would not count as default.
        /// </summary>
        private Color color = Transparent;
        private Color outlineColor = OutlineColorDef;private double outlineWidth = OutlineWidthDef;
        private ChartSymbolShape shape = ShapeDef;private double size = SizeDef;
        #endregion
        #region Serialization
        internal override IC1PropsTable GetPropsTable() {
			return defaultPropsTable;
		}

		/// <summary>
		/// A single table is shared by every instance; it registers readers and writers keyed by
		/// the property-name constants, so renaming a constant changes the saved name.
		/// </summary>
		static readonly SymbolStylePropsTable defaultPropsTable = new SymbolStylePropsTable();
		private class SymbolStylePropsTable : C1PropsTable<ChartSymbolStyle> {

			public SymbolStylePropsTable() {
				RegisterProp(
					_Prop_Color, 
					delegate (C1WriterBase w, ChartSymbolStyle o) {
						// Colours are written only when they differ from transparent, so a missing
						// entry on load leaves the field at its transparent initial value.
						if (o.ShouldSerializeColor()) {
							w.WriteColor(_Prop_Color, o.color);
						}
					},
					delegate(C1ReaderBase r, ChartSymbolStyle o) {
						// Reading assigns the field directly, so loading raises no change notice
						// and skips the equality check in the setter.
						o.color = r.ReadColor();
					}
				);

				RegisterProp(
					_Prop_OutlineColor, 
					delegate (C1WriterBase w, ChartSymbolStyle o) {
						if (o.ShouldSerializeOutlineColor()) {
							w.WriteColor(_Prop_OutlineColor, o.outlineColor);
						}
					},
					delegate(C1ReaderBase r, ChartSymbolStyle o) {
						o.outlineColor = r.ReadColor();
					}
				);

				RegisterProp(
					_Prop_Shape, 
					delegate (C1.Win.Document.Serialization.C1WriterBase w, ChartSymbolStyle o) {
						// The default value is passed to the writer together with the current
						// value, in the same way as for the two widths below, so these three
						// settings are kept in step with their DefaultValue attributes.
						w.WriteEnum<ChartSymbolShape>(_Prop_Shape, o.shape, ShapeDef);
					},
					delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartSymbolStyle o) {
						o.shape = r.ReadEnum<ChartSymbolShape>();
					}
				);

				RegisterProp(
					_Prop_OutlineWidth, 
					delegate (C1.Win.Document.Serialization.C1WriterBase w, ChartSymbolStyle o) {
						w.WriteDouble(_Prop_OutlineWidth, o.outlineWidth, OutlineWidthDef);
					},
					delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartSymbolStyle o) {
						o.outlineWidth = r.ReadDouble();
					}
				);

				RegisterProp(
					_Prop_Size, 
					delegate (C1.Win.Document.Serialization.C1WriterBase w, ChartSymbolStyle o) {
						w.WriteDouble(_Prop_Size, o.size, SizeDef);
					},
					delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartSymbolStyle o) {
						o.size = r.ReadDouble();
					}
				);

			}

		}
		#endregion
    }
}
