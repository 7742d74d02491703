using System;
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// One named element of the chart that the visual effects can be set for, such as
	/// "Header.Text".
	/// </summary>
	public class VisualEffectsStyle
	{
		VisualEffects _owner;
		string _name;

		internal VisualEffectsStyle(VisualEffects owner, string name)
		{
			_owner = owner;
			_name = name;
		}

		/// <summary>
		/// Gets the name of the element.
		/// </summary>
		[LocalizedDescription("Gets the name of the element.")]
		public string Name
		{
			get { return _name; }
		}

		/// <summary>The name.</summary>
		public override string ToString()
		{
			return _name;
		}
	}
}
