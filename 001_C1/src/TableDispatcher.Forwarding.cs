/*
 * Keeps a shared static ready flag and forwards four hashtables and a name to LoadTables.
 */
using System.Resources;
using System.Collections;

internal partial class TableDispatcher
{
	private static bool ready;

	internal static bool Ready
	{
		get { return ready; }
		set { ready = value; }
	}

	/// <summary>
	/// Passes every argument straight through, in the same order.
	/// </summary>
	static internal void ForwardTables(Hashtable first, Hashtable second, Hashtable third, Hashtable fourth, string name) { TableDispatcher.LoadTables(first, second, third, fourth, name); }
}
