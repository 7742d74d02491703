using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using C1.Win.C1Chart;

/// <summary>
/// Internal use - provide fade color for the fill color brush FillStyle
/// </summary>
internal class FillStyleBrush : Brush
{
	protected C1.Win.C1Chart.FillStyle FillStyle;
	
	// used to control whether to dispose the FillStyle object
	private bool clone;

	private FillStyleBrush()
	{}

	public FillStyleBrush(C1.Win.C1Chart.FillStyle fs)
	{
		this.FillStyle = fs;	// no copy
	}

	public override object Clone()
	{
		C1.Win.C1Chart.FillStyle fst = new C1.Win.C1Chart.FillStyle();
		fst.CopyFrom(FillStyle); // deep copy
		// Only a clone owns its FillStyle, so ReleaseIfClone disposes only clones and never a
		// FillStyle shared by the caller.
		return new FillStyleBrush(fst) {clone = true};
	}

	public void ReleaseIfClone()
	{
		if (clone)
			FillStyle.Dispose();
	}

	public Brush GetBrush()
	{
		return FillStyle.GetSolidBrush();
	}

	public Brush GetBrushForRect(RectangleF rect)
	{
		return FillStyle.GetFillBrush(rect);
	}
}

/// <summary>
/// This class is used to control instances of biased brush.
/// It supports all styles, a hatch brush will has both foreground and background colors downgraded.
/// </summary>
internal class ShadedBrush
{
	private Brush brush;
	private Color[] colors;

	/// <summary>
	/// Each channel is multiplied and clamped to 0..255, and alpha is kept. For example, R 200 ×
	/// 0.5 gives 100, and × 1.5 gives 300, clamped to 255.
	/// </summary>
	private Color ShadeColor(Color color, float multi)
	{
        return Color.FromArgb(color.A,
                           Clamp((int)(color.R * multi)),
                           Clamp((int)(color.G * multi)),
                           Clamp((int)(color.B * multi)));
    }

    private int Clamp(int color)
    {
        if (color < 0)
            return 0;

        if (color > 255)
            return 255;

         return color;
    }

	/// <summary>
	/// Creates a new biased brush instance
	/// </summary>
	/// <param name="source">The brush for processing</param>
	public ShadedBrush(Brush source)
	{
		this.brush = source;	// no copy

		if (brush is SolidBrush)
		{
			SolidBrush sb = (SolidBrush)source;
			colors = new Color[] { sb.Color };
		}
		else if (brush is LinearGradientBrush)
		{
			LinearGradientBrush lgb = (LinearGradientBrush)brush;
			// The original colours are cloned so that shading in place does not overwrite them.
			colors = (Color[])lgb.LinearColors.Clone();
		}
	}

	/// <summary>
	/// Gets the brush being shaded.
	/// </summary>
	public Brush Brush
	{
		get
		{
			return brush;
		}
	}
	/// <summary>
	/// a value indicates whether biasing should draw a hatch pattern for the hatch style 
	/// </summary>
	public bool ShadeEnabled
	{
		get
		{
			return enabled;
		}
		set
		{
			enabled = value;
		}
	}
	private bool enabled = true;

	/// <summary>
	/// Restores to its original brush.
	/// </summary>
	public void Reset()
	{
		if (brush is SolidBrush)
		{
			SolidBrush sb = (SolidBrush)brush;
			sb.Color = colors[0];	//in case of changes on Series.FillStyle.Color
		}
		else if (brush is LinearGradientBrush)
		{
			LinearGradientBrush b = (LinearGradientBrush)brush;
			b.LinearColors = colors;
		}
	}

	/// <summary>
	/// Fades the brush and returns the faded result.
	/// </summary>
	/// <param name="downgradeRatio">The fading ratio valid from 0.0 to 1.0</param>
	/// <returns></returns>
	public Brush GetShadedBrush(float downgradeRatio)
	{
		if (brush is HatchBrush)
		{
			HatchBrush hb = (HatchBrush)brush;

			// A hatch brush is never changed. A new brush is returned each time, which the caller
			// must dispose. With shading off, only the shaded background is filled, as a solid
			// brush.
			if (enabled) 
				return new HatchBrush(hb.HatchStyle, 
                    this.ShadeColor(hb.ForegroundColor, downgradeRatio),
					this.ShadeColor(hb.BackgroundColor, downgradeRatio));

			return new SolidBrush(this.ShadeColor(hb.BackgroundColor, downgradeRatio));
		}
        
        if (brush is SolidBrush)
        {
            SolidBrush sb = (SolidBrush)brush;
            sb.Color = this.ShadeColor(colors[0], downgradeRatio);
        }
		else if (brush is LinearGradientBrush)
		{
			LinearGradientBrush lgb = (LinearGradientBrush)brush;
			Color[] shaded = lgb.LinearColors;
			for (int i = 0; i < shaded.Length; i++)
			{
				// Each colour is shaded from the saved original, not the current one, so repeated
				// calls do not add up.
				shaded[i] = 
                    this.ShadeColor(colors[i], downgradeRatio);
			}
			lgb.LinearColors = shaded;
		}
		return brush;
	}
}
