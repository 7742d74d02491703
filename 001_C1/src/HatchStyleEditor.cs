/*
 * Lists and paints hatch styles for a designer drop-down: HatchStyle names that share one value
 * are merged into a single slash-joined entry, a chosen entry is parsed back by its first name,
 * and each swatch is filled with the style in the edited object's colours.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart;

/// <summary>
/// Provides a HatchStyle editor for the AlarmZone PatternStyle property.
/// </summary>
internal class HatchStyleEditor : BaseEnumEditor
{
	#region overrides 
	protected override void FillListBox(ListBox theListBox, ITypeDescriptorContext context)
	{
		// Enum.GetNames also returns alias names. Min shares Horizontal's value, and Cross and Max
		// share LargeGrid's, so those three are skipped, which is why the array is three entries
		// shorter.
		string[] souceNames = Enum.GetNames(typeof(HatchStyle));
		string[] newNames = (string[])Array.CreateInstance(typeof(string), souceNames.Length - 3);
		int j = 0;
		int k = 0;
		for (int i = 0; i < souceNames.Length; i++)
		{
			switch (souceNames[i])
			{
				case "Cross":
					continue;
				case "Min":
					continue;
				case "Max":
					continue;
				case "Horizontal":
					newNames[k++] = "Horizontal/Min";
					break;
				case "LargeGrid":
					newNames[k++] = "LargeGrid/Cross/Max";
					break;
				default:
					newNames[k++] = souceNames[i];
					break;
			}
		}
		theListBox.Items.AddRange(newNames);
	}

	protected override string stringFromObject(Object obj)
	{
		return obj.ToString();
	}

	protected override Object objectFromString(string str)
	{
		// For "LargeGrid/Cross/Max", iSep is 9 and "LargeGrid" is parsed; a name without '/' is
		// parsed as it stands.
		int iSep = str.IndexOf('/');
		if (iSep > 0)
			str = str.Substring(0, iSep);
		return Enum.Parse(typeof(HatchStyle), str);
	}

	#endregion

	#region custom property editing 
	public override bool GetPaintValueSupported(ITypeDescriptorContext context)
	{
		return true;
	}

	public override void PaintValue(PaintValueEventArgs e)
	{
		Color background = Color.Black;
		Color foreground = Color.White;
		// Any failure while reading the value or the instance's colours leaves the swatch
		// unpainted.
		try
		{
			HatchStyleEnum ptrnValue = (HatchStyleEnum)e.Value;
			if (e.Context != null && e.Context.Instance != null)
			{
				PropertyDescriptorCollection props = TypeDescriptor.GetProperties(e.Context.Instance);
				background = (Color)props["BackColor"].GetValue(e.Context.Instance);
				foreground = (Color)props["ForeColor"].GetValue(e.Context.Instance);
			}
			Brush brsh = null;
			// Uses a plain fill in the background colour when no pattern is chosen or the
			// foreground colour is empty.
			if (ptrnValue == HatchStyleEnum.None || foreground.IsEmpty)
				brsh = new SolidBrush(background);
			else
				brsh = new HatchBrush((HatchStyle)ptrnValue, foreground, background);
			if (null != brsh)
			{
				e.Graphics.FillRectangle(brsh, e.Bounds);
				brsh.Dispose();
			}
		}
		catch
		{
		}
	}
	
	#endregion
}
