using System.Collections.Generic;

internal partial class Handle {
	/// <summary>
	/// Shared by all instances and never assigned in the code shown, so FindTable throws if it is
	/// still null when called.
	/// </summary>
	private static Dictionary<string, Handle> handles;

	private string key;

	private Dictionary<string, Handle.Member> members = new System.Collections.Generic.Dictionary<string, Handle.Member>();

	private Handle()
	{
	}

	public Handle.Member FindMember(string name)
	{
		Handle.Member member;
		// Returns null rather than throwing when no member matches; a null name makes TryGetValue
		// throw.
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
