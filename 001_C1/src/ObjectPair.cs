/// <summary>
/// A mutable holder for two untyped references, First and Second. The parameterless constructor
/// leaves both null, and the other constructor sets both.
/// </summary>
internal class ObjectPair
{
    private object first;

    private object second;

    public object First
    {
        get
        {
            return first;
        }
        set
        {
            first = value;
        }
    }

    public object Second
    {
        get
        {
            return second;
        }
        set
        {
            second = value;
        }
    }

    public ObjectPair()
    {
        first = null;
        second = null;
    }

    public ObjectPair(object first, object second)
    {
        this.first = first;
        this.second = second;
    }
}
