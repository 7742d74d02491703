/*
 * Looks up a member of one handle by name, and a handle by name in a static table shared by all
 * instances, returning null when the name is absent.
 */
using System.Collections.Generic;

internal partial class Handle {
	private Dictionary<string, Handle.Member> members = new System.Collections.Generic.Dictionary<string, Handle.Member>();

	/// <summary>
	/// A private constructor means instances are created from within Handle's own code.
	/// </summary>
	private Handle()
	{
	}

	public Handle.Member FindMember(string name)
	{
		Handle.Member member;
		if (this.members.TryGetValue(name, out member))
		{
			return member;
		}
		return null;
	}

	public string Name
	{
		get
		{
			return this.key;
		}
	}

	public static Handle FindTable(string name)
	{
		Handle handle;
		if (Handle.handles.TryGetValue(name, out handle))
		{
			return handle;
		}
		return null;
	}
}
