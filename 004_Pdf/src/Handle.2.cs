using System.Collections.Generic;

internal partial class Handle {
	/// <summary>
	/// One table shared by all instances, mapping each text key to its Handle.
	/// Maps each of the fourteen standard PDF font names to its Handle; keys are case-sensitive
	/// exact names as written in the static constructor.
	/// </summary>
	private static Dictionary<string, Handle> handles;

	/// <summary>
	/// This instance's own key.
	/// </summary>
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
