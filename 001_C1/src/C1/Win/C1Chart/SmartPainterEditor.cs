/*
 * Provides the design-time modal editor for a SmartPainter property. EditValue fetches the editor
 * service, opens a VisualEffectsDialog over the painter's SmartPainterCore and then tells the
 * designer that the component changed. ShowDialog opens the same dialog directly for a chart
 * outside the property grid.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using C1.Util;
using C1.Util.VisualEffects;

namespace C1.Win.C1Chart
{
	[Browsable(false),
	EditorBrowsable(EditorBrowsableState.Never)]
	public class SmartPainterEditor : UITypeEditor
	{
		/// <summary>
		/// Set on each EditValue call from the provider and reused within that call to show the
		/// dialog.
		/// </summary>
		IWindowsFormsEditorService wfvService = null;

		/// <summary>
		/// Returns the instance only when it is a C1Chart and null otherwise; overrides can map
		/// other instance types to a chart.
		/// </summary>
		protected virtual C1Chart GetChart(object obj)
		{
			if (obj is C1Chart)
				return obj as C1Chart;
			return null;
		}

		/// <summary>
		/// The value is edited in place through smart.Res, and the same object is returned. Without
		/// a context, instance, provider, editor service or SmartPainter value, nothing is shown.
		/// </summary>
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (context != null && context.Instance != null && 
				provider != null)
			{
				this.wfvService = (IWindowsFormsEditorService)
					provider.GetService(typeof(IWindowsFormsEditorService));
				if (wfvService != null)
				{
					SmartPainter smart = value as SmartPainter;
					if (smart != null)
					{
						VisualEffectsDialog dlg = new VisualEffectsDialog(smart.Res, context, GetChart(context.Instance));
						wfvService.ShowDialog(dlg);
                        ((Component)dlg).Dispose();
						context.OnComponentChanged();
					}
				}
			}
			return value;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.Modal; 
			return base.GetEditStyle (context);
		}

		public static DialogResult ShowDialog(object parent, C1Chart chart)
		{
			if (chart != null)
			{
				using (VisualEffectsDialog dlg = new VisualEffectsDialog(chart.SmartPainter, chart))
					return dlg.ShowDialog();
			}
			// A null chart opens no dialog and reports Ignore, so callers can tell this case apart
			// from OK or Cancel.
			return DialogResult.Ignore;
		}


    }


}
