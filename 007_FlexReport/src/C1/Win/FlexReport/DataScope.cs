using System.Collections.Generic;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a current data scope to obtain data or child scopes
	/// </summary>
	public abstract class DataScope
	{
		private DataScope _parent;
		/// <summary>
		/// Child scopes already built under this scope, keyed by their source object so the same
		/// source maps to the same child.
		/// </summary>
		private Dictionary<object, object> _childScopes = new Dictionary<object, object>();

		/// <summary>
		/// Returns a source object of this scope
		/// </summary>
		public abstract object Source { get; }

		/// <summary>
		/// Returns name an object of scope
		/// </summary>
		public abstract string Name { get; }

		/// <summary>
		/// Get a data handler object from which we can get data for current scope
		/// </summary>
		public abstract DataHandler DataHandler { get; }

		internal bool TryGetTag(object source, out object child)
		{
			return _childScopes.TryGetValue(source, out child);
		}

		internal void AddTag(object source, object child)
		{
			// Dictionary.Add throws on a duplicate key, so each source may be tagged only once per
			// scope; callers should check TryGetTag first.
			_childScopes.Add(source, child);
		}

		/// <summary>
		/// Get parent scope or NULL if this scope is report data scope
		/// </summary>
		public DataScope Parent
		{
			get { return _parent; }
			// Set only from inside the assembly; a scope left without a parent is treated as the
			// report root.
			internal set { _parent = value; }
		}

	}

	/// <summary>
	/// Scope of a table or related DataView
	/// </summary>
	class ScopeOverDataSource : DataScope
	{
		DataSourceHandler _table;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="table">Data </param>
		public ScopeOverDataSource(DataSourceHandler table)
		{
			_table = table;
		}

		/// <summary>
		/// Returns a table or a data view
		/// </summary>
		public override object Source
		{
			get { return _table.DataSource; }
		}

		/// <summary>
		/// Returns a table's name
		/// </summary>
		public override string Name
		{
			// Throws if the handler has no data source, since DataSource is dereferenced without a
			// check.
			get { return _table.DataSource.Name; }
		}

		/// <summary>
		/// Returns a data handler for scope's table
		/// </summary>
		public override DataHandler DataHandler
		{
			get { return _table; }
		}
	}

	/// <summary>
	/// Scope of a report. This scope doesn't contain data. We can get child scopes from report object itself.
	/// </summary>
	class ReportScope : DataScope
	{
		public const string DefaultName = "Report";
		private BraneLia _flexReport;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="flexReport">FlexReport object</param>
		public ReportScope(BraneLia flexReport)
		{
			_flexReport = flexReport;
		}

		/// <summary>
		/// Returns a flex report object
		/// </summary>
		public override object Source
		{
			get { return _flexReport; }
		}

		/// <summary>
		/// Retuns a scope name
		/// </summary>
		public override string Name
		{
			get { return DefaultName; }
		}

		/// <summary>
		/// Returns a data handler for report's root table
		/// </summary>
		public override DataHandler DataHandler
		{
			// Read on every access, so this follows whichever handler the report currently has
			// active rather than one fixed at construction.
			get { return _flexReport.ActiveDataHandler; }
		}
	}

	/// <summary>
	/// Group scope
	/// </summary>
	class GroupDataScope : DataScope
	{
		private DataHandler _dataHander;
		private string _name;
		private object _source;
		private GroupNode _groupNode;

		/// <summary>
		/// parentHandler is passed to the new handler so records in this group are read in the
		/// context of the enclosing scope.
		/// </summary>
		public GroupDataScope(object source, string name, GroupNode groupNode, DataHandler parentHandler)
		{
			_source = source;
			_name = name;
			_groupNode = groupNode;
			// The handler type follows the node's shape: a node with subgroups holds a
			// GroupNodeList, a leaf node holds a RecordIndexList of records. The casts throw if
			// List does not match HasSubGroups.
			if (groupNode.HasSubGroups)
				_dataHander = new GroupNodeListDataHandler((GroupNodeList)groupNode.List, parentHandler);
			else
				_dataHander = new ListDataHandler((RecordIndexList)groupNode.List, parentHandler);

		}

		public override object Source
		{
			get { return _source; }
		}

		public override string Name
		{
			get { return _name; }
		}

		public override DataHandler DataHandler
		{
			get { return _dataHander; }
		}

		public GroupNode Group
		{
			get { return _groupNode; }
		}
	}

	/// <summary>
	/// Recordset scope
	/// </summary>
	class HandlerDataScope : DataScope
	{
		DataHandler _dataHandler;
		string _name;
		object _source;

		/// <summary>
		/// Wraps an existing handler as given; the handler, source and name are stored and never
		/// changed afterwards.
		/// </summary>
		public HandlerDataScope(DataHandler dataHandler, object source, string name)
		{
			_dataHandler = dataHandler;
			_source = source;
			_name = name;
		}

		public override object Source
		{
			get { return _source; }
		}

		public override string Name
		{
			get { return _name; }
		}

		public override DataHandler DataHandler
		{
			get { return _dataHandler; }
		}
	}


}
