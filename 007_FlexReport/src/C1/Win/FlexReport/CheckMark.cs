/*
 * Holds the check-mark appearance settings of a CheckBoxField: a style, three per-state symbols,
 * three per-state images and a symbol font. Each setter ignores unchanged values, updates its
 * field, tells the owning field to reset whatever depends on the changed setting, and then
 * forwards a change notification to that field. Serialization runs through one static property
 * table shared by every instance; each registered property has a write delegate and a read
 * delegate keyed by its name. ShouldSerialize and Reset both compare against the same baseline:
 * CheckBox style, zero symbols, no images and the default font.
 */
using System.ComponentModel;
using System.Drawing;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    public class CheckMark : IC1Serializable
    {
        private const CheckMarkStyle DefaultStyle = CheckMarkStyle.CheckBox;
        private const char DefaultCheckedSymbol = '\x0000';
        private const char DefaultUncheckedSymbol = '\x0000';
        private const char DefaultIndeterminateSymbol = '\x0000';
        private CheckMarkStyle _style = CheckMarkStyle.CheckBox;
        /// <summary>
        /// Owning field, supplied by the constructor. Setters use it for resets and change
        /// notification, and image setters use it to reach the parent report, so it must not be
        /// null once a setter runs.
        /// </summary>
        private CheckBoxField _field;
        private char _checkedSymbol;
        private char _uncheckedSymbol;
        private char _indeterminateSymbol;
        private PictureHolder _checkedImage;
        private PictureHolder _uncheckedImage;
        private PictureHolder _indeterminateImage;
        /// <summary>
        /// Starts as a DefaultFontHolder. Its fallback font comes from GetDefaultFont, not from a
        /// parent holder, because the base is constructed with null.
        /// </summary>
        private CheckMark.DefaultFontHolder _font = new CheckMark.DefaultFontHolder();

        /// <summary>
        /// Built once and shared, so the property registration in CheckMarkPropsTable runs once per
        /// process rather than once per check mark.
        /// </summary>
        private static readonly CheckMark.CheckMarkPropsTable _propsTable = new CheckMark.CheckMarkPropsTable();
        internal CheckMark(CheckBoxField field)
        {
            this._field = field;
        }

        /// <summary>
        /// Returns true as soon as any setting differs from the state that Reset restores. For
        /// example, if only CheckedSymbol is set to 'x', the second test succeeds and the result is
        /// true. A fresh or just-reset instance returns false.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return
                this._style != CheckMarkStyle.CheckBox ||
                this._checkedSymbol != 0 ||
                this._uncheckedSymbol != 0 ||
                this._indeterminateSymbol != 0 ||
                this.ShouldSerializeCheckedImage() ||
                this.ShouldSerializeUncheckedImage() ||
                this.ShouldSerializeIndeterminateImage() ||
                this._font.ShouldSerialize();
        }

        /// <summary>
        /// Puts back exactly the values that ShouldSerialize treats as defaults, so ShouldSerialize
        /// returns false right after Reset. Unlike the public setters, this raises no change
        /// notification and does not reset anything on the owning field.
        /// </summary>
        internal void Reset()
        {
            this._style = CheckMarkStyle.CheckBox;
            this._checkedSymbol = '\x0000';
            this._uncheckedSymbol = '\x0000';
            this._indeterminateSymbol = '\x0000';
            this.ResetCheckedImage();
            this.ResetUncheckedImage();
            this.ResetIndeterminateImage();
            this._font.Reset();
        }

        private bool ShouldSerializeCheckedImage()
        {
            // A null holder counts as "nothing to save". A non-null holder is saved only when it
            // reports content of its own.
            return this._checkedImage != null && this._checkedImage.ShouldSerialize();
        }

        private void ResetCheckedImage()
        {
            this._checkedImage = null;
        }

        private bool ShouldSerializeUncheckedImage()
        {
            return this._uncheckedImage != null && this._uncheckedImage.ShouldSerialize();
        }

        private void ResetUncheckedImage()
        {
            this._uncheckedImage = null;
        }

        private bool ShouldSerializeIndeterminateImage()
        {
            return this._indeterminateImage != null && this._indeterminateImage.ShouldSerialize();
        }

        private void ResetIndeterminateImage()
        {
            this._indeterminateImage = null;
        }

        /// <summary>
        /// Kept separate from the other ShouldSerialize helpers because the Font write delegate in
        /// CheckMarkPropsTable calls it to decide whether to emit the font at all.
        /// </summary>
        private bool ShouldSerializeFont()
        {
            return this._font.ShouldSerialize();
        }

        private void ResetFont()
        {
            this._font.Reset();
        }

        internal IC1PropsTable GetPropsTable()
        {
            return CheckMark._propsTable;
        }

        void IC1Serializable.Serialize(C1WriterBase w)
        {
            // Writing is delegated to the shared table, which calls each registered write delegate
            // with this instance.
            GetPropsTable().Serialize(w, this);
        }

        void IC1Serializable.Deserialize(C1ReaderBase r)
        {
            // Reading is delegated to the shared table, which calls the read delegate registered
            // under each property name it finds and assigns straight into the private fields,
            // bypassing setters and notifications.
            GetPropsTable().Deserialize(r, this);
        }

        void IC1Serializable.ReadProp(C1ReaderBase r)
        {
        }

        /// <summary>
        /// Determines the style of the check mark.
        /// </summary>
        [DefaultValue(CheckMarkStyle.CheckBox)]
        [C1Category("Appearance")]
        [C1Description("CheckMark.Style", "Determines the style of the check mark.")]
        public CheckMarkStyle Style
        {
            get
            {
                return this._style;
            }
            set
            {
                // An unchanged value returns here, so no field resets or notifications follow.
                if (this._style == value)
                    return;

                this._style = value;
                // Any style switch asks the owning field to reset all three state images, whether
                // the old or new style used images or symbols.
                this._field.ResetCheckedImage();
                this._field.ResetUncheckedImage();
                this._field.ResetIndeterminateImage();
                this.OnPropertyChanged("Style");
            }
        }

        /// <summary>
        /// The checked symbol (used if Style is CustomSymbol).
        /// </summary>
        [DefaultValue('\x0000')]
        [C1Category("Symbols")]
        [C1Description("CheckMark.CheckedSymbol", "The checked symbol (used if Style is CustomSymbol).")]
        public char CheckedSymbol
        {
            get
            {
                return this._checkedSymbol;
            }
            set
            {
                // Equal values return early. Otherwise only a notification follows; symbol changes
                // trigger no field reset.
                if (this._checkedSymbol == value)
                    return;

                this._checkedSymbol = value;
                this.OnPropertyChanged("CheckedSymbol");
            }
        }

        /// <summary>
        /// The unchecked symbol (used if Style is CustomSymbol).
        /// </summary>
        [DefaultValue('\x0000')]
        [C1Category("Symbols")]
        [C1Description("CheckMark.UncheckedSymbol", "The unchecked symbol (used if Style is CustomSymbol).")]
        public char UncheckedSymbol
        {
            get
            {
                return this._uncheckedSymbol;
            }
            set
            {
                if (this._uncheckedSymbol == value)
                    return;

                this._uncheckedSymbol = value;
                this.OnPropertyChanged("UncheckedSymbol");
            }
        }

        /// <summary>
        /// The indeterminate symbol (used if Style is CustomSymbol).
        /// </summary>
        [DefaultValue('\x0000')]
        [C1Category("Symbols")]
        [C1Description("CheckMark.IndeterminateSymbol", "The indeterminate symbol (used if Style is CustomSymbol).")]
        public char IndeterminateSymbol
        {
            get
            {
                return this._indeterminateSymbol;
            }
            set
            {
                if (this._indeterminateSymbol == value)
                    return;

                this._indeterminateSymbol = value;
                this.OnPropertyChanged("IndeterminateSymbol");
            }
        }

        /// <summary>
        /// The checked image (used if Style is CustomImage).
        /// </summary>
        [C1Category("Image")]
        [C1Description("CheckMark.CheckedImage", "The checked image (used if Style is CustomImage).")]
        public object CheckedImage
        {
            get
            {
                return this._checkedImage;
            }
            set
            {
                // AreSame decides equality between the stored holder and the incoming object,
                // which may be of any type accepted by FromObject.
                if (PictureHolder.AreSame(this._checkedImage, value))
                    return;

                // The incoming value is wrapped in a new PictureHolder built with the base path
                // obtained from BraneLia for the field's parent report. The getter therefore
                // returns this holder rather than the object that was assigned.
                this._checkedImage = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(this._field.ParentReport));
                // Only the owning field's checked image is reset, since only that image was
                // replaced.
                this._field.ResetCheckedImage();
                this.OnPropertyChanged("CheckedImage");
            }
        }

        /// <summary>
        /// The unchecked image (used if Style is CustomImage).
        /// </summary>
        [C1Category("Image")]
        [C1Description("CheckMark.UncheckedImage", "The unchecked image (used if Style is CustomImage).")]
        public object UncheckedImage
        {
            get
            {
                return this._uncheckedImage;
            }
            set
            {
                if (PictureHolder.AreSame(this._uncheckedImage, value))
                    return;

                // Same wrapping and base-path lookup as CheckedImage, applied to the unchecked
                // state.
                this._uncheckedImage = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(this._field.ParentReport));
                this._field.ResetUncheckedImage();
                this.OnPropertyChanged("UncheckedImage");
            }
        }

        /// <summary>
        /// The indeterminate image (used if Style is CustomImage).
        /// </summary>
        [C1Category("Image")]
        [C1Description("CheckMark.IndeterminateImage", "The indeterminate image (used if Style is CustomImage).")]
        public object IndeterminateImage
        {
            get
            {
                return this._indeterminateImage;
            }
            set
            {
                if (PictureHolder.AreSame(this._indeterminateImage, value))
                    return;

                // Same wrapping and base-path lookup as CheckedImage, applied to the indeterminate
                // state.
                this._indeterminateImage = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(this._field.ParentReport));
                this._field.ResetIndeterminateImage();
                this.OnPropertyChanged("IndeterminateImage");
            }
        }

        /// <summary>
        /// The font used to draw the check mark symbol.
        /// </summary>
        [C1Category("Symbols")]
        [C1Description("CheckMark.Font", "The font used to draw the check mark symbol.")]
        public FontHolder Font
        {
            get
            {
                return this._font;
            }
            set
            {
                // The existing holder is kept and filled from the value rather than replaced.
                // Assign's result decides whether anything follows; when it reports false, no
                // reset or notification happens.
                if (!this._font.Assign(value))
                    return;

                // A font change resets the owning field's symbol style instead of its images.
                this._field.ResetSymbolStyle();
                this.OnPropertyChanged("Font");
            }
        }

        public override string ToString()
        {
            // Gives a fixed label built from the runtime type name, for example "(CheckMark)",
            // rather than listing any settings.
            return "(" + this.GetType().Name + ")";
        }

        /// <summary>
        /// Copies every setting from source straight into fields. Images go through
        /// PictureHolder.Assign by reference, and the font through the existing holder. It raises
        /// no notification and resets nothing on the owning field, which is left unchanged. source
        /// must not be null.
        /// </summary>
        public void AssignFrom(CheckMark source)
        {
            this._style = source._style;
            this._checkedSymbol = source._checkedSymbol;
            this._uncheckedSymbol = source._uncheckedSymbol;
            this._indeterminateSymbol = source._indeterminateSymbol;
            PictureHolder.Assign(ref this._checkedImage, source._checkedImage);
            PictureHolder.Assign(ref this._uncheckedImage, source._uncheckedImage);
            PictureHolder.Assign(ref this._indeterminateImage, source._indeterminateImage);
            this._font.Assign(source._font);
        }

        /// <summary>
        /// Asks each present image holder to load its image. Null states are skipped, so a check
        /// mark without images does nothing here.
        /// </summary>
        internal void LoadImages()
        {
            if (this._checkedImage != null)
                this._checkedImage.LoadImage();
            if (this._uncheckedImage != null)
                this._uncheckedImage.LoadImage();
            if (this._indeterminateImage == null)
                return;
            this._indeterminateImage.LoadImage();
        }

        /// <summary>
        /// Mirror of LoadImages: each present image holder unloads its image, and missing ones are
        /// skipped.
        /// </summary>
        internal void UnloadImages()
        {
            if (this._checkedImage != null)
                this._checkedImage.UnloadImage();
            if (this._uncheckedImage != null)
                this._uncheckedImage.UnloadImage();
            if (this._indeterminateImage == null)
                return;
            this._indeterminateImage.UnloadImage();
        }

        /// <summary>
        /// The property name is not passed on; the owning field receives a bare change signal for
        /// every property.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            this._field.OnPropertyChanged();
        }

        /// <summary>
        /// Registers write and read delegates for each of the eight settings under the names
        /// declared below. Those names are the keys in serialized output, so renaming one would
        /// stop older data from loading into that property.
        /// </summary>
        internal class CheckMarkPropsTable : C1PropsTable<CheckMark>
        {
            private const string StyleName = "Style";
            private const string CheckedSymbolName = "CheckedSymbol";
            private const string UncheckedSymbolName = "UncheckedSymbol";
            private const string IndeterminateSymbolName = "IndeterminateSymbol";
            private const string CheckedImageName = "CheckedImage";
            private const string UncheckedImageName = "UncheckedImage";
            private const string IndeterminateImageName = "IndeterminateImage";
            private const string FontName = "Font";

            public CheckMarkPropsTable()
            {
                // Style is written with CheckBox passed as the default, the same value used by the
                // field initializer and Reset.
                base.RegisterProp(CheckMark.CheckMarkPropsTable.StyleName, (w, o) => w.WriteEnum<CheckMarkStyle>(CheckMark.CheckMarkPropsTable.StyleName, o._style, CheckMarkStyle.CheckBox), (r, o) => o._style = r.ReadEnum<CheckMarkStyle>());
                base.RegisterProp(CheckMark.CheckMarkPropsTable.CheckedSymbolName, (w, o) => w.WriteChar(CheckMark.CheckMarkPropsTable.CheckedSymbolName, o._checkedSymbol, '\x0000'), (r, o) => o._checkedSymbol = r.ReadChar());
                base.RegisterProp(CheckMark.CheckMarkPropsTable.UncheckedSymbolName, (w, o) => w.WriteChar(CheckMark.CheckMarkPropsTable.UncheckedSymbolName, o._uncheckedSymbol, '\x0000'), (r, o) => o._uncheckedSymbol = r.ReadChar());
                base.RegisterProp(CheckMark.CheckMarkPropsTable.IndeterminateSymbolName, (w, o) => w.WriteChar(CheckMark.CheckMarkPropsTable.IndeterminateSymbolName, o._indeterminateSymbol, '\x0000'), (r, o) => o._indeterminateSymbol = r.ReadChar());
                // A null image writes nothing. On read, a fresh PictureHolder is created and
                // filled by ReadObject, replacing any existing holder.
                base.RegisterProp(CheckMark.CheckMarkPropsTable.CheckedImageName, (w, o) =>
                {
                    if (o._checkedImage == null)
                        return;
                    w.WriteObject(CheckMark.CheckMarkPropsTable.CheckedImageName, o._checkedImage);
                }, (r, o) =>
                {
                    o._checkedImage = new PictureHolder();
                    r.ReadObject(o._checkedImage);
                });
                base.RegisterProp(CheckMark.CheckMarkPropsTable.UncheckedImageName, (w, o) =>
                {
                    if (o._uncheckedImage == null)
                        return;
                    w.WriteObject(CheckMark.CheckMarkPropsTable.UncheckedImageName, o._uncheckedImage);
                }, (r, o) =>
                {
                    o._uncheckedImage = new PictureHolder();
                    r.ReadObject(o._uncheckedImage);
                });
                base.RegisterProp(CheckMark.CheckMarkPropsTable.IndeterminateImageName, (w, o) =>
                {
                    if (o._indeterminateImage == null)
                        return;
                    w.WriteObject(CheckMark.CheckMarkPropsTable.IndeterminateImageName, o._indeterminateImage);
                }, (r, o) =>
                {
                    o._indeterminateImage = new PictureHolder();
                    r.ReadObject(o._indeterminateImage);
                });

                // The font is written only when ShouldSerializeFont is true. On read it is loaded
                // into the existing holder, so the DefaultFontHolder instance is kept.
                base.RegisterProp(CheckMark.CheckMarkPropsTable.FontName, (w, o) =>
                {
                    if (o.ShouldSerializeFont())
                        FontSerializer.Write(w, CheckMark.CheckMarkPropsTable.FontName, o._font);
                }, (r, o) => FontSerializer.Read(r, o._font));
            }
        }

        /// <summary>
        /// A font holder whose fallback is a fixed 9-point WingDings font instead of an inherited
        /// one.
        /// </summary>
        private class DefaultFontHolder : FontHolder
        {
            private const string DefaultName = "WingDings";
            private const float DefaultSize = 9f;

            public DefaultFontHolder()
                : base((FontHolder)null)
            {
            }

            internal override Font GetDefaultFont()
            {
                return DefaultFontHolder.DefaultFont;
            }

            /// <summary>
            /// Static, so one Font object is created and shared by every CheckMark's default font
            /// holder.
            /// </summary>
            private static readonly Font DefaultFont = new Font(DefaultName, DefaultSize);
        }
    }
}
