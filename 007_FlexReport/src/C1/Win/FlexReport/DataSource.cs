using System;
using C1.Win.Document;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// A field of a data record: its name and the value in the current record.
	/// </summary>
	public class DataField
	{
		private readonly DataHandler handler;
		private readonly int ordinal;

		internal DataField(DataHandler handler, string name, int ordinal, Type dataType)
		{
			this.handler = handler;
			this.ordinal = ordinal;
			Name = name;
			DataType = dataType;
		}

		public string Name { get; }
		public Type DataType { get; }
		public object Value => handler.GetValue(ordinal);
	}

	/// <summary>
	/// The fields of a data source, found by name without regard to case.
	/// </summary>
	public class DataFieldCollection : IEnumerable<DataField>
	{
		private readonly List<DataField> fields;
		private readonly Dictionary<string, DataField> byName = new Dictionary<string, DataField>(StringComparer.OrdinalIgnoreCase);

		public DataFieldCollection(List<DataField> fields)
		{
			this.fields = fields;
			foreach (DataField f in fields)
				byName[f.Name] = f;
		}

		public int Count => fields.Count;
		public DataField this[int index] => fields[index];

		public DataField this[string name]
		{
			get
			{
				byName.TryGetValue(name, out DataField f);
				return f;
			}
		}

		public IEnumerator<DataField> GetEnumerator() => fields.GetEnumerator();
		IEnumerator IEnumerable.GetEnumerator() => fields.GetEnumerator();
	}

	/// <summary>
	/// Failure to read the data of a report.
	/// </summary>
	public class DataAccessException : Exception
	{
		public DataAccessException(string message) : base(message) { }
		public DataAccessException(string message, Exception inner) : base(message, inner) { }
	}

	/// <summary>
	/// A cursor over the records of a data source: the current record, navigation, bookmarks and the fields of the
	/// current record.
	/// </summary>
	public abstract class DataHandler
	{
		internal DataFieldCollection m_Fields;

		public abstract bool BOF();
		public abstract bool EOF();
		public abstract void MoveFirst();
		public abstract void MoveLast();
		public abstract void MoveNext();
		public abstract void MovePrevious();
		/// <summary>
		/// The number of the current record in the data source.
		/// </summary>
		public abstract int GetBookmark();
		/// <summary>
		/// Moves to the record with a number returned by GetBookmark.
		/// </summary>
		public abstract void SetBookmark(int dataRecordNumber);
		public abstract int Count { get; }

		public bool Empty => Count == 0;

		public DataFieldCollection Fields => m_Fields;

		/// <summary>
		/// The value of a field in the current record.
		/// </summary>
		internal virtual object GetValue(int ordinal)
		{
			return null;
		}

		/// <summary>
		/// Finds a field of the current record by name.
		/// </summary>
		internal bool TryGetValue(string name, out object value)
		{
			DataField f = m_Fields?[name];
			if (f == null)
			{
				value = null;
				return false;
			}
			value = BOF() || EOF() ? null : f.Value;
			return true;
		}

		/// <summary>
		/// Groups the records by the groups' GroupBy expressions (sorted as each group asks), and returns the tree
		/// of group nodes whose leaves list the record numbers.
		/// </summary>
		internal GroupNodeList Execute(IEnumerable<Group> groups, ScriptExecutor executor)
		{
			var list = new List<Group>(groups);
			var root = new GroupNodeList();
			for (MoveFirst(); !EOF(); MoveNext())
			{
				int record = GetBookmark();
				GroupNodeList level = root;
				for (int g = 0; g < list.Count; g++)
				{
					Group group = list[g];
					object value = executor.EvaluateText(group.GroupBy);
					int index;
					GroupNode node;
					if (level.FindObjectIndex(executor, value, group.Sort, out index))
					{
						node = level[index];
					}
					else
					{
						node = new GroupNode(level) { Value = value };
						if (g < list.Count - 1)
							node.List = new GroupNodeList();
						else
							node.List = new RecordIndexList();
						level.Insert(index, node);
					}
					if (g < list.Count - 1)
						level = (GroupNodeList)node.List;
					else
						((RecordIndexList)node.List).Add(record);
				}
			}
			return root.Count == 0 ? null : root;
		}
	}

	/// <summary>
	/// Cursor over the records of a data source.
	/// </summary>
	internal class DataSourceHandler : DataHandler
	{
		private readonly IList<object[]> records;
		private int position;

		internal DataSourceHandler(DataSource dataSource, IList<KeyValuePair<string, Type>> columns, IList<object[]> records)
		{
			DataSource = dataSource;
			this.records = records;
			var fields = new List<DataField>();
			for (int i = 0; i < columns.Count; i++)
				fields.Add(new DataField(this, columns[i].Key, i, columns[i].Value));
			m_Fields = new DataFieldCollection(fields);
			position = 0;
		}

		internal DataSource DataSource { get; }

		public override bool BOF() => position < 0 || records.Count == 0;
		public override bool EOF() => position >= records.Count;
		public override void MoveFirst() => position = 0;
		public override void MoveLast() => position = records.Count - 1;
		public override void MoveNext() { if (position < records.Count) position++; }
		public override void MovePrevious() { if (position >= 0) position--; }
		public override int GetBookmark() => position;
		public override void SetBookmark(int dataRecordNumber) => position = dataRecordNumber;
		public override int Count => records.Count;

		internal override object GetValue(int ordinal)
		{
			if (position < 0 || position >= records.Count)
				return null;
			object v = records[position][ordinal];
			return v is DBNull ? null : v;
		}
	}

	/// <summary>
	/// Cursor over the records of a group: the listed records of the parent cursor, which it moves along.
	/// </summary>
	internal class ListDataHandler : DataHandler
	{
		private readonly IList<int> recordNumbers;
		private readonly DataHandler parent;
		private int position;

		internal ListDataHandler(IList<int> recordNumbers, DataHandler parent)
		{
			this.recordNumbers = recordNumbers;
			this.parent = parent;
			m_Fields = parent.Fields;
		}

		private void Sync()
		{
			if (position >= 0 && position < recordNumbers.Count)
				parent.SetBookmark(recordNumbers[position]);
		}

		public override bool BOF() => position < 0 || recordNumbers.Count == 0;
		public override bool EOF() => position >= recordNumbers.Count;
		public override void MoveFirst() { position = 0; Sync(); }
		public override void MoveLast() { position = recordNumbers.Count - 1; Sync(); }
		public override void MoveNext() { if (position < recordNumbers.Count) position++; Sync(); }
		public override void MovePrevious() { if (position >= 0) position--; Sync(); }
		public override int GetBookmark() => position >= 0 && position < recordNumbers.Count ? recordNumbers[position] : -1;

		public override void SetBookmark(int dataRecordNumber)
		{
			int i = recordNumbers.IndexOf(dataRecordNumber);
			if (i >= 0)
			{
				position = i;
				Sync();
			}
		}

		public override int Count => recordNumbers.Count;

		internal override object GetValue(int ordinal) => parent.GetValue(ordinal);
	}

	/// <summary>
	/// Cursor over all the records under a list of group nodes, in group order.
	/// </summary>
	internal class GroupNodeListDataHandler : ListDataHandler
	{
		internal GroupNodeListDataHandler(GroupNodeList nodes, DataHandler parent)
			: base(Flatten(nodes), parent)
		{
		}

		private static List<int> Flatten(GroupNodeList nodes)
		{
			var result = new List<int>();
			foreach (GroupNode node in nodes)
			{
				if (node.List is GroupNodeList sub)
					result.AddRange(Flatten(sub));
				else
					result.AddRange((RecordIndexList)node.List);
			}
			return result;
		}
	}

	/// <summary>
	/// Keeps the position of a cursor: the record current when created is current again when disposed.
	/// </summary>
	internal sealed class DataHandlerScope : IDisposable
	{
		private readonly DataHandler handler;
		private readonly int bookmark;

		public DataHandlerScope(DataHandler handler)
		{
			this.handler = handler;
			bookmark = handler.GetBookmark();
		}

		public void Dispose()
		{
			handler.SetBookmark(bookmark);
		}
	}

	/// <summary>
	/// A data source of a report: the rows of a data table, a data view or a list of objects given through
	/// <see cref="Recordset"/>, or the result of a query run on an OLE DB connection.
	/// </summary>
	public class DataSource : StrongNamedReportObject, IC1Serializable
	{
		private BraneLia report;
		private string connectionString;
		private string recordSource;
		private string filter;
		private object recordset;
		private DataSourceHandler handler;
		private readonly SortDefinitionCollection sortDefinitions;
		private DataSourceInfo info;

		public DataSource()
		{
			sortDefinitions = new SortDefinitionCollection(this);
		}

		public override BraneLia ParentReport
		{
			get { return report; }
			[EditorBrowsable(EditorBrowsableState.Never)]
			set { report = value; }
		}

		internal override INamedList OwnerList => report?.DataSources;

		/// <summary>
		/// Gets or sets the connection string of an OLE DB data source.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Data")]
		public string ConnectionString
		{
			get { return connectionString; }
			set { connectionString = value; Invalidate(); OnPropertyChanged(); }
		}

		/// <summary>
		/// Gets or sets the table name or query of an OLE DB data source.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Data")]
		public string RecordSource
		{
			get { return recordSource; }
			set { recordSource = value; Invalidate(); OnPropertyChanged(); }
		}

		/// <summary>
		/// Gets or sets a filter applied to the records (a data view row filter).
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Data")]
		public string Filter
		{
			get { return filter; }
			set { filter = value; Invalidate(); OnPropertyChanged(); }
		}

		/// <summary>
		/// Gets or sets the data the source reads instead of a query: a DataTable, DataView, DataSet (its first
		/// table) or a list of objects, whose public properties are the fields.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object Recordset
		{
			get { return recordset; }
			set { recordset = value; Invalidate(); OnPropertyChanged(); }
		}

		/// <summary>
		/// Gets the sort definitions applied to the records.
		/// </summary>
		public SortDefinitionCollection SortDefinitions => sortDefinitions;

		/// <summary>
		/// Gets the cursor over the records once the source is open.
		/// </summary>
		internal DataHandler DataHandler => handler;

		internal bool IsEmpty => handler == null || handler.Empty;

		/// <summary>
		/// Reads the records. An extra filter is combined with <see cref="Filter"/>.
		/// </summary>
		internal void Open(string extraFilter)
		{
			DataTable table = GetTable();
			var columns = new List<KeyValuePair<string, Type>>();
			var records = new List<object[]>();
			if (table != null)
			{
				var view = new DataView(table) { RowFilter = ReplaceParameters(CombineFilters(filter, extraFilter), table) ?? string.Empty, Sort = GetSort() ?? string.Empty };
				foreach (DataColumn c in table.Columns)
					columns.Add(new KeyValuePair<string, Type>(c.ColumnName, c.DataType));
				foreach (DataRowView row in view)
					records.Add(row.Row.ItemArray);
			}
			handler = new DataSourceHandler(this, columns, records);
		}

		/// <summary>
		/// Replaces the report parameters named in a filter ("Price &gt;= [MinPrice]") by their values
		/// written as filter literals. A bracketed name that is a column of the table stays a column.
		/// </summary>
		private string ReplaceParameters(string text, DataTable table)
		{
			if (string.IsNullOrEmpty(text) || report == null || report.Parameters.Count == 0)
				return text;
			var sb = new System.Text.StringBuilder();
			int i = 0;
			while (i < text.Length)
			{
				char c = text[i];
				if (c == '\'')
				{
					int end = text.IndexOf('\'', i + 1);
					while (end >= 0 && end + 1 < text.Length && text[end + 1] == '\'')
						end = text.IndexOf('\'', end + 2);
					end = end < 0 ? text.Length - 1 : end;
					sb.Append(text, i, end - i + 1);
					i = end + 1;
					continue;
				}
				if (c == '[')
				{
					int end = text.IndexOf(']', i + 1);
					if (end > i)
					{
						string name = text.Substring(i + 1, end - i - 1);
						Parameter p = table.Columns.Contains(name) ? null : report.Parameters.FindByName(name);
						if (p != null)
						{
							sb.Append(FilterLiteral(p.Value));
							i = end + 1;
							continue;
						}
					}
				}
				sb.Append(c);
				i++;
			}
			return sb.ToString();
		}

		private static string FilterLiteral(object value)
		{
			switch (value)
			{
				case null:
				case DBNull _:
					return "NULL";
				case string s:
					return "'" + s.Replace("'", "''") + "'";
				case DateTime d:
					return "#" + d.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) + "#";
				case bool b:
					return b ? "true" : "false";
				case IFormattable f:
					return f.ToString(null, CultureInfo.InvariantCulture);
				default:
					return "'" + value.ToString().Replace("'", "''") + "'";
			}
		}

		private static string CombineFilters(string a, string b)
		{
			if (string.IsNullOrEmpty(a))
				return b;
			if (string.IsNullOrEmpty(b))
				return a;
			return "(" + a + ") AND (" + b + ")";
		}

		private string GetSort()
		{
			var parts = new List<string>();
			foreach (SortDefinition d in sortDefinitions)
			{
				string e = d.Expression.Value;
				if (!string.IsNullOrEmpty(e))
					parts.Add("[" + e.Trim('[', ']') + "]" + (d.Direction.Value == SortDirection.Descending ? " DESC" : string.Empty));
			}
			return parts.Count == 0 ? null : string.Join(", ", parts);
		}

		/// <summary>
		/// The records as a table: from the recordset, or from a query on the connection.
		/// </summary>
		private DataTable GetTable()
		{
			switch (recordset)
			{
				case DataTable t:
					return t;
				case DataView v:
					return v.ToTable();
				case DataSet s:
					return s.Tables.Count > 0 ? s.Tables[0] : null;
				case IEnumerable e when !(e is string):
					return ListToTable(e);
			}
			if (!string.IsNullOrEmpty(connectionString) && !string.IsNullOrEmpty(recordSource))
			{
				string query = recordSource.TrimStart().StartsWith("select", StringComparison.OrdinalIgnoreCase)
					? recordSource : "SELECT * FROM [" + recordSource.Trim('[', ']') + "]";
				var table = new DataTable();
				using (var adapter = new OleDbDataAdapter(query, connectionString))
				{
					foreach (ReportParameter p in report.Parameters)
						adapter.SelectCommand.Parameters.AddWithValue(p.Name ?? string.Empty, p.Value ?? DBNull.Value);
					adapter.Fill(table);
				}
				return table;
			}
			return null;
		}

		/// <summary>
		/// A table of the public properties (or fields) of the objects of a list.
		/// </summary>
		private static DataTable ListToTable(IEnumerable items)
		{
			var table = new DataTable();
			PropertyDescriptorCollection props = null;
			foreach (object item in items)
			{
				if (props == null)
				{
					props = TypeDescriptor.GetProperties(item);
					foreach (PropertyDescriptor p in props)
						table.Columns.Add(p.Name, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType);
				}
				DataRow row = table.NewRow();
				foreach (PropertyDescriptor p in props)
					row[p.Name] = p.GetValue(item) ?? DBNull.Value;
				table.Rows.Add(row);
			}
			return table;
		}

		internal void Close()
		{
			handler = null;
		}

		/// <summary>
		/// Drops the records read, so the next open reads them again.
		/// </summary>
		internal void Invalidate()
		{
			handler = null;
			info = null;
		}

		internal void ResetAsParent()
		{
			Invalidate();
		}

		internal void ResetUnboundSourceInfo()
		{
			info = null;
		}

		/// <summary>
		/// A data source reading from the report's own data refers to nothing outside; nothing to check here.
		/// </summary>
		internal void CheckRecursiveUnboundSources()
		{
		}

		/// <summary>
		/// True when the query or filter names the parameter.
		/// </summary>
		internal bool IsParameterReferenced(ReportParameter parameter)
		{
			return StringParser.ContainsIdent(recordSource, parameter.Name) || StringParser.ContainsIdent(filter, parameter.Name);
		}

		/// <summary>
		/// The fields of the source, read from its data (or the error met reading it).
		/// </summary>
		[Browsable(false)]
		public DataSourceInfo DataSourceInfo
		{
			get
			{
				if (info == null)
				{
					info = new DataSourceInfo();
					try
					{
						DataTable t = GetTable();
						if (t != null)
							foreach (DataColumn c in t.Columns)
							{
								var fi = new FieldInfo(c.ColumnName, c.DataType, c.MaxLength);
								info.Fields.Add(fi);
								(c.DataType == typeof(byte[]) ? info.ImageFields : info.TextFields).Add(fi);
							}
					}
					catch (Exception ex)
					{
						info.Reset(ex);
					}
				}
				return info;
			}
		}

		/// <summary>
		/// Reads the source from the older XML format.
		/// </summary>
		internal override void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			connectionString = Legacy.Utils.ReadString(node, "ConnectionString", connectionString);
			recordSource = Legacy.Utils.ReadString(node, "RecordSource", recordSource);
			filter = Legacy.Utils.ReadString(node, "Filter", filter);
		}

		protected internal override ReportObject CreateSame()
		{
			return new DataSource();
		}

		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);
			if (source is DataSource ds)
			{
				connectionString = ds.connectionString;
				recordSource = ds.recordSource;
				filter = ds.filter;
				recordset = ds.recordset;
				sortDefinitions.AssignFrom(ds.sortDefinitions);
			}
		}

		private static readonly DataSourcePropsTable propsTable = new DataSourcePropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class DataSourcePropsTable : PropertyTable<DataSource>
		{
			public DataSourcePropsTable()
			{
				RegisterProp("ConnectionString", (w, o) => w.WriteIfNotNullOrEmpty("ConnectionString", o.connectionString), (r, o) => o.connectionString = r.ReadString());
				RegisterProp("RecordSource", (w, o) => w.WriteIfNotNullOrEmpty("RecordSource", o.recordSource), (r, o) => o.recordSource = r.ReadString());
				RegisterProp("Filter", (w, o) => w.WriteIfNotNullOrEmpty("Filter", o.filter), (r, o) => o.filter = r.ReadString());
				RegisterProp("SortDefinitions", (w, o) => { if (o.sortDefinitions.Count > 0) w.WriteCollection("SortDefinitions", o.sortDefinitions); }, (r, o) => r.ReadCollection(o.sortDefinitions));
			}
		}
	}
}
