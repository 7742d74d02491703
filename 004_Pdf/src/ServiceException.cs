/*
 * Declares an internal exception type that carries only a message, passed unchanged to Exception.
 */
using System;

internal class ServiceException : Exception
{
    public ServiceException(string message) : base(message)
    { }
}
