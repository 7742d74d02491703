/*
 * Holds label formatting settings (format kind, manual and default format strings, rotation,
 * vertical text) and turns numeric values into label text. getAnnoFormattingString maps the format
 * kind to a .NET standard format specifier or to the manual string. getAnnoFormatString(double)
 * applies that specifier to the value as a number, as a truncated integer for hexadecimal, or as
 * an OLE Automation date. The overload that takes a log base first tries to build exponent labels
 * and falls back to that plain formatting. getAnnoExtents sizes the bounding box of rotated text
 * described by a baseAnnoTextRectData and uses the sign of the stored rotation to choose offsets.
 */
using System;
using System.Text;
using System.Drawing;



using System.Drawing.Text;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3DBase
{
    public class baseChartAnnotation
    {
		#region ** fields

		private AnnotationFormatEnum _anFormat = AnnotationFormatEnum.NumericGeneral;
		private string _anString = "";
		/// <summary>
		/// Used by getAnnoFormattingString for the manual kinds when the manual string is empty.
		/// </summary>
		private string _defaultAnnoFormatString = "";

		private int _rotation = 0;	// annotation rotation
		private bool _verttext = false;

		/// <summary>The annotation rotation.</summary>
		public int AnnotationRotation
		{
			get { return _rotation; }
			// The remainder keeps the sign, so stored values fall in -359..359: 370 becomes 10 and
			// -450 becomes -90.
			set { _rotation = value % 360; }
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets or sets the CC AnnotationFormat so we can use it without knowing specific type.
		/// </summary>
		public virtual AnnotationFormatEnum AnnoFormat
		{
			get
			{
				return _anFormat;
			}
			set
			{
				_anFormat = value;
			}
		}

		/// <summary>
		/// Gets or sets the CC annoFormatString so we can use it without knowing specific type.
		/// </summary>
		public virtual string AnnoFormatString
		{
			get { return _anString; }
			set { _anString = value;  }
		}

		/// <summary>
		/// Gets or sets whether we want to plot the annotations vertically or horizontally.
		/// </summary>
		public virtual bool AnnoVerticalText
		{
			get { return _verttext; }
			set { _verttext = value; }
		}

		public virtual string DefaultAnnoFormatString
		{
			get { return _defaultAnnoFormatString; }
			set { _defaultAnnoFormatString = value; }
		}

		/// <summary>
		/// Builds a new non-wrapping StringFormat anchored top-left on each call, with vertical
		/// direction added when AnnoVerticalText is set. StringFormat is disposable, and each
		/// returned instance belongs to the caller.
		/// </summary>
		public virtual StringFormat CalculatedStringFormat
		{
			get
			{
				StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
				sf.Alignment = StringAlignment.Near;
				sf.LineAlignment = StringAlignment.Near;
				if (_verttext)
					sf.FormatFlags |= StringFormatFlags.DirectionVertical;
				return sf;
			}
		}

		#endregion

        #region AnnotationFormat stuff

        /// <summary>
        /// Returns the annotation text for a value, taking the logarithmic base into account.
        /// </summary>
        /// <returns>The formatted annotation text.</returns>
        public virtual String getAnnoFormatString(double av, double logbase)
        {
            // retVal stays null until some branch produces text, and a null at the end hands over
            // to the plain getAnnoFormatString(av). A negative logbase skips the log handling
            // entirely.
            string retVal = null;
            if (logbase >= 0.0)
            {
                string en2 = "e**{0}";
                // Any base at or below 1, as well as e itself, is handled as a natural log.
                bool isEbase = (logbase <= 1.0 || logbase == 2.718281828459045);
                bool isManual = (this.AnnoFormat == AnnotationFormatEnum.NumericManual);
                bool customString = (isManual && this.AnnoFormatString != null && this.AnnoFormatString.Length > 0);
                if (isManual)
                {
                    if (customString)
                    {
                        // A manual string with a {0} placeholder receives the rounded exponent.
                        // Example: format "10^{0}", base 10 and av 1000 give log 3 and the text
                        // "10^3".
                        if (this.AnnoFormatString.IndexOf("{0}") >= 0)
                        {
                            int logValue = (int)
                                (isEbase ?
                                Math.Round(Math.Log(av)) :
                                Math.Round(Math.Log(av, logbase))
                                );
                            try
                            {
                                retVal = string.Format(this.AnnoFormatString, logValue);
                            }
                            catch
                            {
                                // Only an e-type base gets a fallback here: the base's text
                                // followed by "**" and the exponent. For any other base retVal
                                // stays null, and plain formatting follows.
                                if (isEbase)
                                {
                                    retVal = string.Format(logbase.ToString() + en2.Substring(1), logValue); // skip e
                                }
                            }
                        }
                        else
                        {
                            // Clearing en2 blocks the e**N label below, so a manual string without
                            // a placeholder ends up in plain formatting, which applies it to av as
                            // an ordinary format.
                            en2 = null;
                        }
                    }
                }
                // Without a usable custom string, a natural-log base labels values as e**N, where
                // N is the rounded natural log: av 20.09 gives "e**3".
                if (isEbase && retVal == null && en2 != null)
                {
                    int logValue = (int)Math.Round(Math.Log(av));
                    retVal = string.Format(en2, logValue);
                }
                else if (!customString && logbase != Math.Round(logbase) && retVal == null)
                {
                    // no format specified and base is not an integer
                    int logValue = (int)Math.Round(Math.Log(av, logbase));
                    // Example: base 2.5 and av 15.625 give log 3 and the text "2.5**3". Integer
                    // bases such as 10 match neither branch and fall through to plain formatting.
                    retVal = string.Format("{0}**{1}", logbase, logValue);
                }
            }
            if (retVal == null)
                retVal = getAnnoFormatString(av);
            return retVal;
        }

        /// <summary>
        /// Widens to double and takes the plain path, with no log base.
        /// </summary>
        public virtual String getAnnoFormatString(float av)
        {
            return (getAnnoFormatString((double)av));
        }

		/// <summary>
		/// Numeric kinds map to standard numeric letters and date kinds to standard DateTime
		/// letters. Both manual kinds use the manual string, then the default string, then "g".
		/// Kinds without a case keep "g". It reads the fields directly, so overrides of
		/// AnnoFormatString or DefaultAnnoFormatString do not change the result.
		/// </summary>
		public virtual String getAnnoFormattingString()
        {
            AnnotationFormatEnum anType = this.AnnoFormat;
            String str = "g";

            switch (anType)
            {
                case AnnotationFormatEnum.DateManual:
                case AnnotationFormatEnum.NumericManual:
                    // Special Format String
                    if (_anString.Length > 0)
                        str = _anString;
                    else if (_defaultAnnoFormatString.Length > 0)
                        str = _defaultAnnoFormatString;
                    break;
                case AnnotationFormatEnum.NumericCurrency:
                    str = "c";
                    break;
                case AnnotationFormatEnum.NumericGeneral:
                    str = "g";
                    break;
                case AnnotationFormatEnum.NumericExponential:
                    str = "e";
                    break;
                case AnnotationFormatEnum.NumericPercentage:
                    str = "p";
                    break;
                case AnnotationFormatEnum.NumericRoundtrip:
                    str = "r";
                    break;
                case AnnotationFormatEnum.NumericHexadecimal:
                    str = "x";
                    break;

                case AnnotationFormatEnum.DateShort:
                    str = "d";
                    break;
                case AnnotationFormatEnum.DateLong:
                    str = "D";
                    break;
                case AnnotationFormatEnum.DateFullShortTime:
                    str = "f";
                    break;
                case AnnotationFormatEnum.DateFull:
                    str = "F";
                    break;
                case AnnotationFormatEnum.DateGeneralShortTime:
                    str = "g";
                    break;
                case AnnotationFormatEnum.DateGeneral:
                    str = "G";
                    break;
                case AnnotationFormatEnum.DateMonth:
                    str = "m";
                    break;
                case AnnotationFormatEnum.DateRFC1123:
                    str = "r";
                    break;
                case AnnotationFormatEnum.DateSortable:
                    str = "s";
                    break;
                case AnnotationFormatEnum.DateShortTime:
                    str = "t";
                    break;
                case AnnotationFormatEnum.DateLongTime:
                    str = "T";
                    break;
                case AnnotationFormatEnum.DateUniversalSortable:
                    str = "u";
                    break;
                case AnnotationFormatEnum.DateUniversal:
                    str = "U";
                    break;
                case AnnotationFormatEnum.DateYear:
                    str = "y";
                    break;
            }
            return str;
        }

        /// <summary>
        /// Formats av with the specifier from getAnnoFormattingString according to the kind. A kind
        /// the switch does not handle returns the specifier itself as the label.
        /// </summary>
        public virtual String getAnnoFormatString(double av)
        {
			AnnotationFormatEnum anType = this.AnnoFormat;
			string str = getAnnoFormattingString();
			// A general format whose specifier starts with x or X is routed to the hexadecimal
			// path, because .NET accepts x only on integral types.
			if (anType == AnnotationFormatEnum.NumericGeneral && "xX" .IndexOf(str.Substring(0,1)) >= 0)
			{
				anType = AnnotationFormatEnum.NumericHexadecimal;
			}
            switch (anType)
            {
                case AnnotationFormatEnum.NumericManual:
                case AnnotationFormatEnum.NumericCurrency:
                case AnnotationFormatEnum.NumericGeneral:
                case AnnotationFormatEnum.NumericExponential:
                case AnnotationFormatEnum.NumericPercentage:
                case AnnotationFormatEnum.NumericRoundtrip:
                    try
                    {
                        // An invalid specifier throws FormatException, and the catch falls back to
                        // the default ToString.
                        str = av.ToString(str);
                    }
                    catch (Exception e)
                    {
                        str = av.ToString();
                    }
                    break;
                case AnnotationFormatEnum.NumericHexadecimal:
                    // The cast truncates toward zero, so 255.9 becomes 255 and formats as "ff"
                    // with "x".
                    long l = (long)av;
                    try
                    {
                        str = l.ToString(str);
                    }
                    catch (Exception e)
                    {
                        str = av.ToString();
                    }
                    break;
                case AnnotationFormatEnum.DateManual:
                case AnnotationFormatEnum.DateShort:
                case AnnotationFormatEnum.DateLong:
                case AnnotationFormatEnum.DateFullShortTime:
                case AnnotationFormatEnum.DateFull:
                case AnnotationFormatEnum.DateGeneralShortTime:
                case AnnotationFormatEnum.DateGeneral:
                case AnnotationFormatEnum.DateMonth:
                case AnnotationFormatEnum.DateRFC1123:
                case AnnotationFormatEnum.DateSortable:
                case AnnotationFormatEnum.DateShortTime:
                case AnnotationFormatEnum.DateLongTime:
                case AnnotationFormatEnum.DateUniversalSortable:
                case AnnotationFormatEnum.DateUniversal:
                case AnnotationFormatEnum.DateYear:
                    try
                    {
                        // av is read as an OLE Automation date (whole days plus a fraction of a
                        // day). A value outside the range DateTime accepts throws, and the label
                        // becomes the localized InvalidDate text.
                        str = DateTime.FromOADate(av).ToString(str);
                    }
                    catch (Exception e)
                    {
                        str = LocalizationManager.GetString("InvalidDate");
                    }
                    break;

            }
            return str;
        }

        // utility function for plotting annotations.
        public RectangleF getAnnoExtents(baseAnnoTextRectData atd)
        {
            // Elements is [m11, m12, m21, m22, dx, dy]; for a pure rotation, m11 and m12 are its
            // cosine and sine. ox and oy are the text width projected on x and y, and xo and yo
            // are the projected height.
            float[] bn = atd.Transform.Elements;
            SizeF bs = atd.Rect.Size;
            float ox = bs.Width * bn[0];
            float oy = bs.Width * bn[1];
            float xo = bs.Height * bn[0];
            float yo = bs.Height * bn[1];
            // The box is |w·cos| + |h·sin| wide and |w·sin| + |h·cos| high. Example: 40 by 10 text
            // at 90 degrees gives ox 0, oy 40, xo 0 and yo 10, so the box is 10 by 40 at pfRot.
            RectangleF ret = new RectangleF(atd.pfRot.X, atd.pfRot.Y, Math.Abs(ox) + Math.Abs(yo), Math.Abs(oy) + Math.Abs(xo));
            // half centres the box on pfRot and skips the start and end adjustment.
            if (atd.half)
            {
                ret.X -= 0.5f * ret.Width;
                ret.Y -= 0.5f * ret.Height;
                return ret;
            }
            // Otherwise pfRot is the start or the end of the text. The box shifts by half the
            // projected height, plus the full projected width at the end, and the sign of the
            // rotation picks the direction. For the 90 degree example at the end, X moves back by
            // 5 and Y by 40, so the box ends at pfRot's Y.
            if (atd.atStart)
            {
                if (this._rotation >= 0)
                {
                    ret.X -= (yo) / 2;
                    ret.Y -= (xo) / 2;
                }
                else
                {
                    ret.X += (yo) / 2;
                    ret.Y += (oy) - (xo) / 2;
                }
            }
            else
            {
                if (this._rotation >= 0)
                {
                    ret.X -= (ox) + (yo) / 2;
                    ret.Y -= (oy) + (xo) / 2;
                }
                else
                {
                    ret.X -= (ox) - (yo) / 2;
                    ret.Y += (xo) / 2;
                }
            }
            return ret;
        }


        #endregion

		#region ** struct

		// struct to record point of text to be rotated, the bounding rectangle for the text
		// and the rotation matrix.
		public struct baseAnnoTextRectData
		{
			public bool atStart;
			public PointF pfRot;
			public RectangleF Rect;
			public System.Drawing.Drawing2D.Matrix Transform;
			public bool half;
			/// <summary>
			/// Starts with a new identity Matrix and half set to false. Dispose releases that
			/// Matrix, and because Matrix is a class, every copy of the struct refers to the same
			/// instance.
			/// </summary>
			public baseAnnoTextRectData(bool atStart, PointF pfRot, RectangleF rf)
			{
				this.atStart = atStart;
				this.pfRot = pfRot;
				this.Rect = rf;
				this.Transform = new System.Drawing.Drawing2D.Matrix();
				this.half = false;
			}

			public void Dispose()
			{
				if (this.Transform != null)
					this.Transform.Dispose();
			}
		}
		#endregion
    }
}
