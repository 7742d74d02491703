/*
 * Holds the text settings for chart axis annotations and turns numeric values into label strings.
 * AnnoFormat is mapped to a .NET format string. The single-argument double overload applies that
 * string to the number, to its truncated integer for hexadecimal, or to the value read as an OLE
 * Automation date. The two-argument overload first tries to render logarithmic-axis values as
 * powers of the base, then falls back to that formatting. A nested struct and getAnnoExtents
 * compute the bounding box of rotated label text.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace C1.Win.C1ChartBase
{
	public class baseChartAnnotation
	{
		#region	local data
		private int rotation;

		private AnnotationFormatEnum annoFormat = AnnotationFormatEnum.NumericGeneral;
		private string annoFormatString = "";
		private string defaultAnnoFormatString = "";
		private bool vertical = false;
		#endregion

		#region public properties
		public int AnnotationRotation
		{
			get{ return rotation; }
			// C# remainder keeps the sign, so 400 becomes 40 and -450 becomes -90. Negative angles
			// therefore survive and select different offsets in getAnnoExtents.
			set{ rotation = value % 360; }
		}
		public virtual AnnotationFormatEnum AnnoFormat
		{
			get{ return annoFormat; }
			set{ annoFormat = value; }
		}
		public virtual string AnnoFormatString
		{
			get{ return annoFormatString; }
			set{ annoFormatString = value; }
		}
		public virtual bool AnnoVerticalText
		{
			get{ return vertical; }
			set{ vertical = value; }
		}
		public virtual string DefaultAnnoFormatString
		{
			get{ return defaultAnnoFormatString; }
			set{ defaultAnnoFormatString = value; }
		}
		public virtual System.Drawing.StringFormat CalculatedStringFormat
		{
			get
			{
				// A new StringFormat is built on every get, so the caller owns it and should
				// dispose it.
				StringFormat fmt = new StringFormat(StringFormatFlags.NoClip);
				fmt.Alignment = StringAlignment.Near;
				fmt.LineAlignment = StringAlignment.Near;
				
				if(vertical)
					fmt.FormatFlags |= StringFormatFlags.DirectionVertical;

				return fmt;
			}
		}
		#endregion

		#region public methods

		public virtual string getAnnoFormatString(double av, double logbase)
		{
			// ret stays null until a format succeeds. A negative logbase skips every power-of-base
			// attempt and goes straight to plain formatting.
			string ret = null;
			// if there is a log base, return 10**, 2**, etc. when appropriate
			if(logbase >= 0)
			{
				string LogBaseFmt = "e**{0}";
				// Bases at or below 1, and base e, use the natural logarithm and the e** prefix.
				bool isbase2 = ((logbase <= 1.0) || (logbase == System.Math.E));
				// if manual formatting and there is a formatting string...
				bool ismanual = (annoFormat == AnnotationFormatEnum.NumericManual);
				bool hasFmt = (ismanual && (annoFormatString != null) && (annoFormatString.Length > 0));
				// A manual format without a {0} placeholder clears LogBaseFmt, which blocks the
				// e** fallback below.
				if(ismanual && hasFmt)
				{
					// check the log format string
					if(annoFormatString.IndexOf("{0}") >= 0)
					{
						// The exponent is the rounded logarithm: av 1000 with logbase 10 gives 3,
						// so a manual format "10^{0}" yields "10^3".
						int exp = (int)System.Math.Round((isbase2 ? System.Math.Log(av) : System.Math.Log(av, logbase)));
						try
						{
							ret = String.Format(annoFormatString, exp);
						}
						catch
						{
							if(isbase2)
							{
								// The fallback keeps the tail "**{0}" of LogBaseFmt, so logbase
								// 0.5 with av near 20 gives "0.5**3". If the failure happens with
								// any other base, ret stays null.
								ret = String.Format(logbase.ToString() + LogBaseFmt.Substring(1), exp);
							}
						}
					}
					else
					{
						// couldn't use format.
						LogBaseFmt = null;
					}
				}
				// still no success.  Try other formats...
				if(isbase2 && (ret == null) && (LogBaseFmt != null))
				{
					// For example, av 20.09 gives a natural log of about 3.0, so the label is
					// "e**3".
					int exp = (int)System.Math.Round(System.Math.Log(av));
					ret = String.Format( LogBaseFmt, exp );
				}
				else if(!hasFmt && (logbase != System.Math.Round(logbase)) && (ret == null))
				{
					// Reached only with no manual format and a fractional base: logbase 2.5 and av
					// 15.625 give exponent 3 and "2.5**3". Integral bases such as 10 fall through
					// to plain formatting.
					int exp = (int)System.Math.Round(System.Math.Log(av, logbase));
					ret = String.Format("{0}**{1}", logbase, exp);
				}
			}
			if(ret == null)
			{
				ret = getAnnoFormatString(av);
			}
			return ret;
		}

		public virtual string getAnnoFormatString(float av)
		{
			return getAnnoFormatString((double)av);
		}
		public virtual string getAnnoFormattingString()
		{
			// from the AnnoFormat and strings, calculate the
			// formatting string to use in ToString( string ) calls.
		
			AnnotationFormatEnum afmt = annoFormat;
			// Manual modes use AnnoFormatString, then DefaultAnnoFormatString, and keep "g" when
			// both are empty.
			string fmt = "g";
			switch(afmt)
			{
				case AnnotationFormatEnum.NumericManual:
				case AnnotationFormatEnum.DateManual:
					if(annoFormatString.Length > 0)
						fmt = annoFormatString;
					else if(defaultAnnoFormatString.Length > 0)
						fmt = defaultAnnoFormatString;
					break;
				case AnnotationFormatEnum.NumericCurrency:
					fmt = "c";
					break;
				case AnnotationFormatEnum.NumericGeneral:
					fmt = "g";
					break;
				case AnnotationFormatEnum.NumericExponential:
					fmt = "e";
					break;
				case AnnotationFormatEnum.NumericPercentage:
					fmt = "p";
					break;
				case AnnotationFormatEnum.NumericRoundtrip:
					fmt = "r";
					break;
				case AnnotationFormatEnum.NumericHexadecimal:
					fmt = "x"; 
					break;
				case AnnotationFormatEnum.DateShort:
					fmt = "d"; 
					break;
				case AnnotationFormatEnum.DateLong:
					fmt = "D"; 
					break;
				case AnnotationFormatEnum.DateFullShortTime:
					fmt = "f"; 
					break;
				case AnnotationFormatEnum.DateFull:
					fmt = "F"; 
					break;
				case AnnotationFormatEnum.DateGeneralShortTime:
					fmt = "g"; 
					break;
				case AnnotationFormatEnum.DateGeneral:
					fmt = "G"; 
					break;
				case AnnotationFormatEnum.DateMonth:
					fmt = "m"; 
					break;
				// The same letter means round-trip for numbers but RFC1123 for dates; the double
				// overload picks between them by formatting either a number or a DateTime.
				case AnnotationFormatEnum.DateRFC1123:
					fmt = "r"; 
					break;
				case AnnotationFormatEnum.DateSortable:
					fmt = "s"; 
					break;
				case AnnotationFormatEnum.DateShortTime:
					fmt = "t"; 
					break;
				case AnnotationFormatEnum.DateLongTime:
					fmt = "T"; 
					break;
				case AnnotationFormatEnum.DateUniversalSortable:
					fmt = "u"; 
					break;
				case AnnotationFormatEnum.DateUniversal:
					fmt = "U"; 
					break;
				case AnnotationFormatEnum.DateYear:
					fmt = "y"; 
					break;
				default:
					break;
			}
			return fmt;
		}

		#region getAnnoFormatString() virtual function
		public virtual string getAnnoFormatString(double av)
		{
			AnnotationFormatEnum afmt = annoFormat;
			string fmt = getAnnoFormattingString();
			// Backup check.  Shouldn't be needed but you never know...
			if(afmt == AnnotationFormatEnum.NumericManual && "xX".IndexOf(fmt.Substring(0,1)) >= 0)
			{
				// A manual format starting with x or X is routed to the hexadecimal branch because
				// double.ToString rejects hex specifiers. For example, "X4" prints 255.7 as
				// "00FF".
				afmt = AnnotationFormatEnum.NumericHexadecimal;
			}

			// now return the appropriatly formatted string...
			switch(afmt)
			{
				case AnnotationFormatEnum.NumericManual:
				case AnnotationFormatEnum.NumericCurrency:
				case AnnotationFormatEnum.NumericGeneral:
				case AnnotationFormatEnum.NumericExponential:
				case AnnotationFormatEnum.NumericPercentage:
				case AnnotationFormatEnum.NumericRoundtrip:
					try
					{
						fmt = av.ToString(fmt);
					}
					catch(Exception)
					{
						fmt = av.ToString();
					}
					break;
				case AnnotationFormatEnum.NumericHexadecimal://Hexadecimal
					// The cast truncates toward zero, so 255.9 prints as "ff" with the "x"
					// specifier.
					long iValue = (long)av;
					try
					{
						fmt = iValue.ToString(fmt);
					}
					catch(Exception)
					{
						fmt = av.ToString();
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
						// The value is read as an OLE Automation date. Values outside the
						// supported range throw and produce the localized invalid-date text.
						fmt = System.DateTime.FromOADate(av).ToString(fmt);
					}
					catch(Exception)
					{
						fmt = LocalizationManager.GetString("InvalidDate");
					}
					break;
				default:
					break;
			}

			return fmt;
		}
		#endregion
		#endregion
		#region utility drawing functions

		/// <summary>
		/// Describes one label's text box: its size, the anchor point pfRot, the transform used for
		/// its rotation, and whether the box is centered (half) or anchored at its start. Because
		/// the struct holds a Matrix reference, its copies share one Matrix, so Dispose on any copy
		/// disposes it for all of them.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)]
		public struct baseAnnoTextRectData
		{
			public bool atStart;
			public PointF pfRot;
			public RectangleF TextRect;
			public System.Drawing.Drawing2D.Matrix Transform;
			public bool half;
			public baseAnnoTextRectData(bool atStart, PointF pfRot, RectangleF rf)
			{
				this.atStart = atStart;
				this.pfRot = pfRot;
				this.TextRect = rf;
				Transform = new System.Drawing.Drawing2D.Matrix();
				half = false;
			}
			public void Dispose()
			{
				if(Transform != null)
					Transform.Dispose();
			}
		}

		public RectangleF getAnnoExtents(baseAnnoTextRectData atd)
		{
			// Elements 0 and 1 act as cosine and sine of the rotation, giving a box of
			// |w·cos|+|h·sin| by |w·sin|+|h·cos|. For example, 40x10 text at 90 degrees becomes 10
			// wide and 40 high.
			float[] el = atd.Transform.Elements;
			SizeF sizef = atd.TextRect.Size;
			float rrw = sizef.Width * el[0];
			float tw =  sizef.Width * el[1];
			float th =  sizef.Height * el[0];
			float trh = sizef.Height * el[1];
			RectangleF rf = new RectangleF( atd.pfRot.X, atd.pfRot.Y, Math.Abs(rrw) + Math.Abs(trh), Math.Abs(tw) + Math.Abs(th));
			// For 40x10 text at 0 degrees, half centers the box on pfRot. atStart puts its left
			// edge on pfRot and raises Y by 5. Otherwise its right edge sits on pfRot.
			if( atd.half )
			{
				rf.X -= 0.5f*rf.Width;
				rf.Y -= 0.5f*rf.Height;
			}
			else if( atd.atStart )
			{
				if( this.rotation >= 0 )
				{
					rf.X -= trh * 0.5f;
					rf.Y -= th  * 0.5f;
				}
				else 
				{
					rf.X += trh * 0.5f;
					rf.Y += tw - th  * 0.5f;
				}
			}
			else if( this.rotation >= 0 )
			{
				rf.X -= (rrw + trh * 0.5f);
				rf.Y -= (tw + th  * 0.5f);
			}
			else 
			{
				rf.X -= (rrw - trh * 0.5f);
				rf.Y -= th  * 0.5f;
			}
			return rf;
		}
		#endregion
	}
}
