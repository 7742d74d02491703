/*
 * Fills named placeholders in a string from a table of values by rewriting each name found to a
 * position index and passing the result to String.Format.
 */
using System;
using System.Collections;
 

internal class NamedArgumentFormatter
{
	internal object this[string name]
	{
		get{ return ht[name];}
		set{ ht[name] = value; }
	}

	internal void Clear()
	{
		ht.Clear();
	}

	internal string Format(string format)
	{
		string pattern = format;
		int cnt = 0, index = 0;
		foreach (string s in ht.Keys)
		{
			if (pattern.IndexOf(s) != -1)
				cnt++;
		}
		if (cnt > 0)
		{
			object[] args = (object[])Array.CreateInstance(typeof(object), cnt);
			index = 0;
			foreach (string s in ht.Keys)
			{
				if (pattern.IndexOf(s) != -1)
				{
					args[index] = ht[s];
					// A key written as {key} becomes {0} and so on. If formatting fails, the
					// rewritten pattern is returned.
					pattern = pattern.Replace(s, index.ToString());
					index++;
				}
			}
			try
			{
				pattern = String.Format(pattern, args);
			}
			catch
			{
			}
		}
		return pattern;
	}

	private Hashtable ht = new Hashtable();
}
