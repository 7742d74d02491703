/*
 * Event payload carrying a message with an optional source, context and state, held in readonly
 * fields that one of three constructors sets once.
 */
using System;

internal class MessageEventArgs : EventArgs
{
	public readonly Style2 Source;

	public readonly string Message;

	public readonly object Context;

	public readonly object State;

	public MessageEventArgs(Style2 source, string message, object context, object state)
	{
		this.Source = source;
		this.Message = message;
		this.Context = context;
		this.State = state;
	}

	/// <summary>
	/// Every field, Message included, stays null here.
	/// </summary>
	public MessageEventArgs()
	{
		this.Source = null;
		this.Message = null;
		this.Context = null;
		this.State = null;
	}

	/// <summary>
	/// Only Message is set; Source, Context and State stay null.
	/// </summary>
	public MessageEventArgs(string message)
	{
		this.Source = null;
		this.Message = message;
		this.Context = null;
		this.State = null;
	}
}
