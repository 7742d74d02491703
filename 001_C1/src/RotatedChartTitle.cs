/*
 * Draws a header or footer title through the owning chart's SmartPainter presets when one of them
 * is enabled, turning the text by the style's rotation. With no enabled preset, or an owner that
 * is not a C1Chart, the base title drawing is used instead.
 */
using System;
using System.Drawing;
using C1.Win.C1ChartBase;
using C1.Util.Styles;

internal class RotatedChartTitle : baseChartTitle
{
	public RotatedChartTitle(baseChartStyle style, iChartRect parent, CompassEnum compass) : base(style, parent, compass)
	{
	}
	
	#region CHART-SIDE DRAWING METHODS

	public override void Draw(Graphics g, Rectangle containingRect)
	{
		C1.Win.C1Chart.C1Chart owner = m_owner as C1.Win.C1Chart.C1Chart;
		if (owner != null)
		{
			Rectangle rect = new Rectangle(m_location, m_size);
			// Any style name that does not start with "Header" picks the Footer presets.
			string prefix = this.ChartStyle.GetName().StartsWith("Header") ? "Header" : "Footer";
			// A zero-sized title draws nothing at all, not even through the base class.
			if (rect.Width > 0 && rect.Height > 0)
			{
				ChartItem cs_1 = owner.SmartPainter.GetPreset(prefix);
				string key2 = prefix + ".Text";
				ChartItem cs_2 = owner.SmartPainter.GetPreset(key2);
				bool hasBackdrop = cs_1 != null && cs_1.Enabled;
				bool hasText = cs_2 != null && cs_2.Enabled;
				// The prefix preset paints the backdrop and the prefix + ".Text" preset paints the
				// text; a part whose preset is missing falls back to the style's own drawing.
				if (hasBackdrop || hasText)
				{
					if (hasBackdrop)
					{
						// A non-opaque style gets no backdrop even when its preset is enabled.
						if (this.ChartStyle.Opaque)
							owner.SmartPainter.DrawWithPreset(g, this.ChartStyle.BackColor, rect, prefix);
					}
					else
						this.m_ChartStyle.Draw(g, rect, "", null);
					if (hasText)
					{
						if (this.m_ChartStyle.Image != null)
							this.m_ChartStyle.DrawContent(g, rect, "", this.m_ChartStyle.Image);
						if (this.Text.Length > 0)
						{
							StringFormat format = this.m_ChartStyle.GetChartStyle().CreateStringFormat(this.Text, g, this.ChartStyle.Font);
							RotationEnum rotation = this.m_ChartStyle.Rotation;
							if (rotation == RotationEnum.Rotate0)
								owner.SmartPainter.DrawStringWithPreset(g, this.Text, this.ChartStyle.Font, this.ChartStyle.ForeColor, rect, key2, format, 0f);
							else
							{
								bool isVertical = (format.FormatFlags & StringFormatFlags.DirectionVertical) != 0;
								RectangleF newRect = (RectangleF)rect;
								PointF rectCenter = new PointF(newRect.X + newRect.Width * 0.5f,
									newRect.Y + newRect.Height * 0.5f);
								float rotateAngle = 0f;
								switch (rotation)
								{
									case RotationEnum.Rotate90:
										rotateAngle = 90;
										// For 90 and 270 the box keeps its centre but swaps width
										// and height. A 20x100 title at (0,0), with centre
										// (10,50), becomes a 100x20 box at (-40,40).
										newRect.Width = (float)rect.Height;
										newRect.X = rectCenter.X - newRect.Width / 2;
										newRect.Height = (float)rect.Width;
										newRect.Y= rectCenter.Y - newRect.Height / 2;
										// With vertical string direction, small pixel nudges are
										// applied for each rotation.
										if (isVertical )
											newRect.Y += 2f;
										break;
									case RotationEnum.Rotate180:
										rotateAngle = 180;
										if (isVertical)
											newRect.X -= 3f;
										break;
									case RotationEnum.Rotate270:
										rotateAngle = 270;
										newRect.Width = (float)rect.Height;
										newRect.X = rectCenter.X - newRect.Width / 2;
										newRect.Height = (float)rect.Width;
										newRect.Y = rectCenter.Y - newRect.Height / 2;
										if (isVertical )
										{
											newRect.X -= 1f;
											newRect.Y += 1f;
										}
										break;
								}
                                // The adjusted box and its angle go to the same text preset that
                                // unrotated titles use.
                                owner.SmartPainter.DrawStringWithPreset(g, this.Text, this.ChartStyle.Font, this.ChartStyle.ForeColor, newRect, key2, format, rotateAngle);
							}
						}
					}
					else
						DrawTextContent(g, containingRect);
				}
				else
					base.Draw(g, containingRect);
			}
		}
		else
			base.Draw(g, containingRect);
	}

	#endregion
}
