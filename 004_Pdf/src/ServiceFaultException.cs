/// <summary>
/// Derives from ServiceException, so any handler catching ServiceException also catches this; it
/// adds no data.
/// </summary>
internal class ServiceFaultException : ServiceException
{
    public ServiceFaultException(string message) : base(message)
    { }
}
