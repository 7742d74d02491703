/*
 * Opens the chart's design-time editors the way a property grid does. It finds each editor through
 * the property descriptor, checks that it is a drop-down, and plays the user's choice on the
 * control it shows. The nested Context serves at once as the descriptor context, the service
 * provider and the editor service, so a single object answers everything the editor asks for.
 */
using System;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// The design-time editors as a property grid opens them: found through the property's
	/// editor attribute, shown as a drop-down, and giving the value picked.
	/// </summary>
	public class EditorTests
	{
		/// <summary>
		/// The pick callback receives the control the editor drops down and acts as the user on it.
		/// The edited value then comes back from EditValue.
		/// </summary>
		class Context : ITypeDescriptorContext, IServiceProvider, IWindowsFormsEditorService
		{
			readonly object _instance;
			readonly PropertyDescriptor _property;
			readonly Action<Control> _pick;
			internal bool DroppedDown;

			internal Context(object instance, string property, Action<Control> pick)
			{
				_instance = instance;
				_property = TypeDescriptor.GetProperties(instance)[property];
				_pick = pick;
			}

			public IContainer Container { get { return null; } }
			public object Instance { get { return _instance; } }
			public PropertyDescriptor PropertyDescriptor { get { return _property; } }
			public void OnComponentChanged() { }
			public bool OnComponentChanging() { return true; }
			/// <summary>
			/// Answers only for the editor service, with this object, and returns null for every
			/// other service type.
			/// </summary>
			public object GetService(Type t) { return t == typeof(IWindowsFormsEditorService) ? this : null; }
			public void CloseDropDown() { }
			public void DropDownControl(Control control) { DroppedDown = true; _pick(control); }
			/// <summary>
			/// Any dialog is cancelled, so only the drop-down path can produce a value.
			/// </summary>
			public DialogResult ShowDialog(Form dialog) { return DialogResult.Cancel; }

			internal object Edit(object value)
			{
				UITypeEditor editor = (UITypeEditor)_property.GetEditor(typeof(UITypeEditor));
				Assert.NotNull(editor);
				// Fails unless the property has a UITypeEditor and that editor reports the
				// drop-down style.
				Assert.Equal(UITypeEditorEditStyle.DropDown, editor.GetEditStyle(this));
				return editor.EditValue(this, this, value);
			}
		}

		[Fact]
		public void TheGradientEditorOffersTheStylesAndGivesThePickedOne()
		{
			C1Chart chart = new C1Chart();
			Style style = chart.ChartArea.Style;
			Context context = new Context(style, "GradientStyle", c =>
			{
				ListBox list = (ListBox)c;
				Assert.Contains("Vertical", list.Items.Cast<object>().Select(o => o.ToString()));
				// The list shows the styles as text. The editor must turn the chosen entry back
				// into the GradientStyleEnum value.
				list.SelectedItem = "Vertical";
			});
			object picked = context.Edit(style.GradientStyle);
			Assert.True(context.DroppedDown);
			Assert.Equal(GradientStyleEnum.Vertical, picked);
		}

		[Fact]
		public void TheAppearanceEditorSetsAndClearsFlags()
		{
			C1Chart chart = new C1Chart();
			Interaction interaction = chart.Interaction;
			Context context = new Context(interaction, "Appearance", c =>
			{
				CheckedListBox list = (CheckedListBox)c;
				// The list holds one entry. Checking it from Default must give Sticky.
				Assert.Equal(1, list.Items.Count);
				list.SetItemChecked(0, true);
			});
			Assert.Equal(InteractionAppearance.Sticky, context.Edit(InteractionAppearance.Default));
		}
	}
}
