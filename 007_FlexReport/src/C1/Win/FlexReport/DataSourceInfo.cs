using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents information about data source.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class DataSourceInfo
	{
		/// <summary>
		/// Fields holds every field; TextFields and ImageFields are subsets by kind, filled by
		/// callers.
		/// </summary>
		private List<FieldInfo> _fields = new List<FieldInfo>();
		private List<FieldInfo> _textFields = new List<FieldInfo>();
		private List<FieldInfo> _imageFields = new List<FieldInfo>();
		private Exception _error;

		internal DataSourceInfo()
		{
		}

		/// <summary>
		/// Clears all three field lists in place, so callers holding the list references see them
		/// empty. A null error means the source described itself without failure.
		/// </summary>
		internal void Reset(Exception error = null)
		{
			_fields.Clear();
			_textFields.Clear();
			_imageFields.Clear();
			_error = error;
		}

		/// <summary>
		/// All fields available from the datasource.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public List<FieldInfo> Fields
		{
			get
			{
				return _fields;
			}
		}

		/// <summary>
		/// All text fields available from the datasource.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public List<FieldInfo> TextFields
		{
			get
			{
				return _textFields;
			}
		}

		/// <summary>
		/// All image fields available from the datasource.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public List<FieldInfo> ImageFields
		{
			get
			{
				return _imageFields;
			}
		}


		/// <summary>
		/// Error raised [In design mode] if the data source is invalid.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Exception Error
		{
			get
			{
				return _error;
			}
		}
	}
}
