/*
 * Event data that carries a single settable boolean, Flag.
 */
using System;

internal class FlagEventArgs : EventArgs
{
    public bool Flag;
}
