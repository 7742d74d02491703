/*
 * Edits a visual effects style collection. The owner's state is kept as a string in Val before the
 * dialog opens. On a web chart, each change to Res redraws the chart; after the dialog, Val is
 * loaded back and the handler is removed. On other charts, DesignEditLevel is raised while the
 * dialog is open. Cancel loads Val back in either case.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace C1.Win.C1Chart
{
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class VisualEffectsStyleCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
	{
		private VisualEffectsStyleCollection Col;

		private C1Chart Chart;
		private string Val = "";

		public VisualEffectsStyleCollectionEditor(Type type) : base(type)
		{
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (value is VisualEffectsStyleCollection)
			{
				Col = (VisualEffectsStyleCollection)value;

				if (Col != null && Col.owner != null)
				{
					// Val holds the state from before editing; OK overwrites it on a web chart, so
					// it decides what is reloaded after the dialog.
					Val = Col.owner.SaveToString();
					Chart = Col.owner.OwnerChart;
					if ( Chart != null)
					{
						if (Chart.m_isWeb)
						{
							// On a web chart, each Changed2 event redraws the chart, so edits show
							// while the dialog is open.
							Col.owner.Res.Changed2 += new EventHandler(Restore);
						}
						else
						{
							Chart.DesignEditLevel++;
						}
					}
				}
			}

			object obj = base.EditValue (context, provider, value);

			if (Chart != null)
			{
				// restore values if cancel
				if (Chart.m_isWeb)
				{
					if ( Col != null && Col.owner != null)
					{
						// If the dialog was canceled, Val is still the original state, so the
						// edits are undone. After OK it holds the accepted state, so reloading
						// keeps the edits.
						if (Val != null) Col.owner.LoadFromString (Val);
						Col.owner.Res.Changed2 -= new EventHandler(Restore);
						return obj;
					}
				}
				else
				{
					Chart.DesignEditLevel--;
				}
			}
			return obj;
		}

		private void Restore(object sender, EventArgs e)
		{
			if (Chart != null)
				Chart.RedrawChart();
		}

		protected override void OnOkButtonClick(object sender, EventArgs e)
		{
			base.OnOkButtonClick (sender, e);

			// Only on a web chart is the accepted state saved into Val, for the reload that
			// follows the dialog.
			if (Chart != null)
				if (Chart.m_isWeb)
					Val = Col.owner.SaveToString();
		}

		protected override void OnCancelButtonClick(object sender, EventArgs e)
		{
			base.OnCancelButtonClick (sender, e);

			// This reload runs for both web and non-web charts, after the base cancel.
			if (Col != null && Col.owner != null && Val != null)
				Col.owner.LoadFromString(Val);
		}
	}
}
