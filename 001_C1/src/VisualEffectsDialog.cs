/*
 * Provides the modal form in which a SmartPainterCore is edited through a SmartPainterEditorCtrl.
 * The constructor snapshots the selected painter as a string and hooks change events. While the
 * dialog is open it sends resource changes to chart repaint and to the designer, hides properties
 * the chart cannot use, and gives the grid series and header/footer colours. OnClosed restores the
 * snapshot when the result is Cancel. Dispose must follow to detach the handlers from the
 * long-lived resource.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Util;
using C1.Util.VisualEffects;
using System.Windows.Forms.Design;
using C1.Win.C1Chart;

class VisualEffectsDialog : Form, IDisposable
{
	C1Chart _chart;
	ITypeDescriptorContext _ctx;
    SmartPainterCore _res;
	string _svgXML;
	SmartPainterEditorCtrl propGrid;

	public VisualEffectsDialog(SmartPainterCore res, ITypeDescriptorContext ctx)
        : this(res, ctx, null)
	{
	}
	public VisualEffectsDialog(SmartPainterCore res, C1Chart chart)
        : this(res, null, chart)
	{
	}
	/// <summary>
	/// A non-empty rectangle overrides only the location; its size is not used.
	/// </summary>
	public VisualEffectsDialog(SmartPainterCore res, C1Chart chart, ref Rectangle rect)
        : this(res, null, chart)
	{
		if (!rect.IsEmpty)
			this.Location = rect.Location;
	}
    protected override void OnPaint(PaintEventArgs e)
    {
        base.OnPaint(e);
        // Draws a 2-pixel rounded rule 36 pixels above the bottom edge, separating the grid from
        // the button row placed 27 pixels up.
        GraphicsPath gp = PathFactory.GetRoundedPath(new RectangleF(1, ClientSize.Height - 36, ClientSize.Width-4, 2), 2);
        e.Graphics.DrawPath(SystemPens.ControlDark, gp);
        gp.Dispose();
    }
	public VisualEffectsDialog(SmartPainterCore res, ITypeDescriptorContext ctx, C1Chart chart)
	{
		Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)(0));
		_ctx = ctx;
		_chart = chart;
		_res = res;
		propGrid = new SmartPainterEditorCtrl();
		propGrid.Document = res;
		Controls.Add(propGrid);
		// The client area is the grid's size plus a 38-pixel strip for the separator and the
		// buttons.
		ClientSize = new Size(propGrid.Size.Width, propGrid.Height + 37+1);
		MaximizeBox = false;
		MinimizeBox = false;
		FormBorderStyle = FormBorderStyle.FixedDialog;
		this.Text = LocalizationManager.GetString("Visual Effects");

	    if (_chart != null)
	    {
	        Form f = _chart.FindForm();
	        if (f != null)
	        {
	            // Puts the dialog's top-left at the chart's top-right corner in screen
	            // coordinates, then moves it back on screen if it would fall outside.
	            Point p = f.PointToScreen(new Point(_chart.Right, _chart.Top));
	            DesktopLocation = p;
	            StartPosition = FormStartPosition.Manual;
	            ChartMath.KeepFormOnScreen(_chart, this);
	        }

	        // The grid receives one colour per data series, in group order.
	        propGrid.Colors = GetColors(_chart);
	    }
	    // sm is used for serialization further down, which is skipped when SelectedPainter is
	    // null.
	    SmartPainter sm = propGrid.SelectedPainter;
		if (sm != null)
			sm.NotifyStylesChanged +=
				new StyleChangedHandler(this.s_NotifyStylesChanged);
		if (_res != null)
			_res.Changed2 += new EventHandler(this.r_NotifyChanges);
		propGrid.ValuesChanged += new StyleQueryHandler(this.propGrid_GroupChanged);
		propGrid.InfoChanged += new EventHandler(this.propGrid_InfoChanged);

		KeyPreview = true;

		// Non-web charts count open edit dialogs here, and OnClosed decrements the count, so each
		// dialog changes it once in each direction.
		if (_chart != null && !_chart.m_isWeb)
			_chart.EditDialogCount++;

		Button okButton = new Button();
		okButton.Location = new Point(191, ClientSize.Height - 27);
		okButton.Size = new Size(70, 22);
		okButton.Text = "OK";
		okButton.DialogResult = DialogResult.OK;
		Controls.Add(okButton);
		Button cancelButton = new Button();
		cancelButton.Location = new Point(271, ClientSize.Height - 27);
		cancelButton.Size = new Size(70, 22);
		cancelButton.Text = LocalizationManager.GetString("Cancel");
		cancelButton.DialogResult = DialogResult.Cancel;
		Controls.Add(cancelButton);
		// Reset has no DialogResult, so clicking it keeps the dialog open.
		Button resetButton = new Button();
		resetButton.Location = new Point(351, ClientSize.Height - 27);
		resetButton.Size = new Size(70, 22);
		resetButton.Text = LocalizationManager.GetString("Reset");
		resetButton.Click += new EventHandler(this.resetButton_Click);
		Controls.Add(resetButton);

		AcceptButton = okButton;
		ShowInTaskbar = false;

		// serialize
		if (sm != null)
			_svgXML = sm.SaveToString();
	}

    /// <summary>
    /// Closing a modal form without a result also yields Cancel, so Escape and the title-bar close
    /// button restore the snapshot as well.
    /// </summary>
    protected override void OnClosed(EventArgs e)
    {
        base.OnClosed(e);
        if (_chart != null && !_chart.m_isWeb)
            _chart.EditDialogCount--;

        // restore
        if (DialogResult == DialogResult.Cancel && _svgXML != null)
        {
            _res.SetFullString(_svgXML);
            _res.NotifyChanges();
        }
    }

    /// <summary>
    /// Runs when the dialog is disposed through the IDisposable interface, as a using statement
    /// does. It detaches the handlers that the constructor attached, so the resource no longer
    /// calls into a closed dialog.
    /// </summary>
    void IDisposable.Dispose()
    {
		if (_chart != null)
		{
			VisualEffects ve = _chart.VisualEffects;
			if (ve != null)
				ve.NotifyStylesChanged -= new StyleChangedHandler(this.s_NotifyStylesChanged);
		}
		if (_res != null)
			_res.Changed2 -= new EventHandler(this.r_NotifyChanges);
		base.Dispose();
    }

	/// <summary>
	/// Each resource change repaints the chart and marks the designer's component as changed, so
	/// edits show up live.
	/// </summary>
	void r_NotifyChanges(object sender, EventArgs e)
	{
		if (_chart != null)
			_chart.Invalidate();
		if (_ctx != null)
			_ctx.OnComponentChanged();
	}

	/// <summary>
	/// Fills e.Hidden with the names of grid properties to hide. With an active style,
	/// GroupElements is always hidden, and Rounding is also hidden for .Text styles or a selected
	/// element. Otherwise the hidden names depend on the chart's types: a chart with only line
	/// groups hides all four. Without either, the list is empty.
	/// </summary>
	void s_NotifyStylesChanged(object sender, StyleListEventArgs e)
	{
		ArrayList list = new ArrayList();
		SmartPainter res = sender as SmartPainter;
		if (res != null && res.Active != null)
		{
			list.Add("GroupElements");
			if (res.Active.EndsWith(".Text") || res.IsElementSelected)
				list.Add("Rounding");
		}
		else if (_chart != null)
		{
			if (!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Pie))
				list.Add("GroupElements");
			if (!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Bar) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Gantt))
				list.Add("Rounding");
			if (!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Candle) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.HiLo) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.HiLoOpenClose) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Polar) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Radar) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.Step) &&
				!_chart.ChartGroups.ContainsType(Chart2DTypeEnum.XYPlot))
			{
				list.Add("Scalable");
				list.Add("ScaleEffect");
			}
		}
		e.Hidden = (string[])list.ToArray(typeof(string));
	}

	Color[] GetColors(C1Chart chart)
	{
		int count = 0;
		// A first pass counts the series so that the array is sized exactly, and a second pass
		// fills it in the same order.
		foreach(ChartGroup gr in chart.ChartGroups.ChartGroupsCollection)
			count += gr.ChartData.SeriesList.Count;
		Color[] colors = new Color[count];
		int colorIndex = 0;
		foreach (ChartGroup gr in  chart.ChartGroups.ChartGroupsCollection)
		{
			ChartDataSeriesCollection seriesList = gr.ChartData.SeriesList;
			for (int j = seriesList.Count, i = 0; i < j; i++)
			{
				ChartDataSeries ds = seriesList[i];
				Chart2DTypeEnum gt = gr.ChartType;
				// Symbol-based chart types take the series' symbol colour; all other types take
				// the first fill colour. For example, a bar group with two series followed by an
				// XY plot group with one series gives fill, fill, symbol.
				if (gt == Chart2DTypeEnum.XYPlot || gt == Chart2DTypeEnum.Polar || 
					gt == Chart2DTypeEnum.Radar || gt == Chart2DTypeEnum.Bubble ||  gt == Chart2DTypeEnum.Step)	
					colors[colorIndex++] = ds.SymbolStyle.Color;
				else
					colors[colorIndex++] = ds.FillStyle.Color1;
			}
		}
		return colors;
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		base.OnKeyDown (e);

		if (e.KeyCode == Keys.Escape)
			this.Close ();
	}

	void propGrid_InfoChanged(object sender, EventArgs e)
	{
		string name = sender as string;
		if (name != null && name.Length > 0)
			this.Text = String.Format(LocalizationManager.GetString("Visual Effects") + " - {0}", name );
		else
			this.Text = LocalizationManager.GetString("Visual Effects");
	}

	/// <summary>
	/// Gives the grid the chart's colours for header and footer styles. Area styles get the back
	/// colour, and .Text styles get the fore colour and the font. Other names leave the event
	/// arguments unchanged.
	/// </summary>
	void propGrid_GroupChanged(object sender, TextStyleEventArgs e)
	{
		if (_chart == null)
			return;
		string name = e.Text;
		switch (name)
		{
			case("Header"):
				e.TextColor = _chart.Header.Style.BackColor;
				break;
			case ("Header.Text"):
				e.TextColor = _chart.Header.Style.ForeColor;
				e.TextFont = _chart.Header.Style.Font;
				break;
			case ("Footer"):
				e.TextColor = _chart.Footer.Style.BackColor;
				break;
			case ("Footer.Text"):
				e.TextColor = _chart.Footer.Style.ForeColor;
				e.TextFont = _chart.Footer.Style.Font;
				break;
		}
	}

	void resetButton_Click(object sender, EventArgs e)
	{
		if (MessageBox.Show(this, LocalizationManager.GetString("Current settings will be lost. Continue?"),
			LocalizationManager.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.OK)
		{
		    // After a confirmed reset the presets are restored, listeners are notified and the
		    // grid reloads its values. A later Cancel still restores the snapshot taken when the
		    // dialog opened.
		    if (_res != null)
		    {
		        _res.ResetPresets();
		        _res.NotifyChanges();
		        propGrid.Reload();
		    }
		}
	}

}
