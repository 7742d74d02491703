/*
 * Holds one static string-keyed table of Handle objects, shared by all instances, plus a string
 * per instance.
 */
using System.Collections.Generic;

internal partial class Handle
{
	private static Dictionary<string, Handle> handles;

	private string key;
}
