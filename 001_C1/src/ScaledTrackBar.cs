/*
 * A drop-down editor control that maps a float Value onto an integer TrackBar and shows it in a
 * label beneath. In percent mode the bar runs from 0 to 100, and each step is 1% of the
 * RangeMinimum to RangeMaximum span; otherwise the bar positions are the whole numbers of that
 * range. Setting Value or scrolling refreshes the label and raises ValueChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

internal class TextStyleEventArgs : EventArgs
{
	public Color TextColor = Color.Red;

	public Font TextFont;

	public string Text = String.Empty;

	public TextStyleEventArgs() { }
}


// Methods of the ScaledTrackBar class.
internal class ScaledTrackBar : System.Windows.Forms.UserControl
{
	private System.Windows.Forms.TrackBar trackBar;
	private System.Windows.Forms.Label label;

	private System.ComponentModel.Container components = null;

	private float min = 0;
	private float max = 1;
	public float RangeMinimum
	{
		get { return min; }
		set { min = value; }
	}
	public float RangeMaximum
	{
		get { return max; }
		set { max = value; }
	}
	//
	// It is hard to set max value of a track trackBar to 0.9f.
	// Use the doublePrecision to allow precision to 1/100 of a decimal point.
	//
	private bool doublePrecision = true;
	public bool PercentMode
	{
		get { return doublePrecision; }
		set
		{
			// The setter reads min and max at this point, so set the range before switching mode.
			doublePrecision = value;
			if (!doublePrecision)
			{
				trackBar.Minimum = (int)min;
				trackBar.Maximum = (int)max;
			}
			else
			{
				trackBar.Minimum = 0;
				trackBar.Maximum = 100;
			}
		}
	}
	public float Value
	{
		get
		{
			if (doublePrecision)
			{
				// For example, with min 0, max 2 and position 37: 0 + 37 × 0.01 × 2 = 0.74.
				return (float)System.Math.Round(min + trackBar.Value * 0.01f * (max - min), 3);
			}
			else
			{
				return trackBar.Value;
			}
		}
		set
		{
			if (value > max)
				value = max;
			else if (value < min)
				value = min;

			if (doublePrecision)
			{
				// This is the inverse of the getter: 0.74 with range 0 to 2 gives round(37.0) =
				// 37.
				trackBar.Value = (int)(System.Math.Round(100f * (value - min) / (max - min)));
			}
			else
			{
				trackBar.Value = (int)(value);
			}
			// Setting the value from code raises ValueChanged just as dragging does.
			Value_Scroll(this, EventArgs.Empty);
		}
	}

	private event EventHandler Scroll;
	public event EventHandler ValueChanged
	{
		add
		{
			Scroll += value;
		}
		remove
		{
			Scroll -= value;
		}
	}

	public ScaledTrackBar() : base()
	{
		max = 1;
		doublePrecision = true;
		InitializeComponent();
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing)
			if (components != null)
				components.Dispose();

		base.Dispose(disposing);
	}

	private void InitializeComponent(
	)
	{
		this.trackBar = new System.Windows.Forms.TrackBar();
		this.label = new System.Windows.Forms.Label();
		((System.ComponentModel.ISupportInitialize)(this.trackBar)).BeginInit();
		this.SuspendLayout();
		// 
		// trackBar1
		// 
		this.trackBar.Dock = System.Windows.Forms.DockStyle.Fill;
		this.trackBar.Maximum = 100;
		this.trackBar.Name = "trackBar1";
		this.trackBar.Size = new System.Drawing.Size(96, 44);
		this.trackBar.TabIndex = 0;
		this.trackBar.TickFrequency = 10;
		this.trackBar.TickStyle = System.Windows.Forms.TickStyle.None;
		this.trackBar.Scroll += new System.EventHandler(this.Value_Scroll);
		// 
		// label1
		// 
		this.label.BackColor = System.Drawing.SystemColors.Control;
		this.label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
		this.label.Dock = System.Windows.Forms.DockStyle.Bottom;
		this.label.Location = new System.Drawing.Point(0, 24);
		this.label.Name = "label1";
		this.label.Size = new System.Drawing.Size(96, 20);
		this.label.TabIndex = 1;
		this.label.Text = "label1";
		this.label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
		// 
		// TrackBarExt
		// 
		this.Controls.AddRange(new System.Windows.Forms.Control[] { this.label, this.trackBar });
		this.Name = "TrackBarExt";
		this.Size = new System.Drawing.Size(96, 44);
		((System.ComponentModel.ISupportInitialize)(this.trackBar)).EndInit();
		this.ResumeLayout(false);

	}

	private void Value_Scroll(object sender, EventArgs e)
	{
		label.Text = String.Format(doublePrecision ? "{0:0.00}" : "{0}", Value);
		if (Scroll != null)
		{
			Scroll(this, e);
		}
	}
}
