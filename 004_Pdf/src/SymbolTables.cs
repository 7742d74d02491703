/*
 * Holds lookup tables: one static name-to-character map shared by all instances, plus per-instance
 * text, byte and label tables.
 */
using System.Collections.Generic;

internal abstract partial class SymbolTables
{
	private static readonly Dictionary<string, char> nameToChar;

	public string[] texts;

	public Dictionary<string, byte> byteMap;

	public string[] labels;
}
