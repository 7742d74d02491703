/*
 * Looks up names for types and types for names in one two-column table, scanning its rows in
 * order.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Microsoft.Win32;
using System.Drawing.Design;

/// <summary>
/// Maps types to names and names to types.
/// </summary>
internal class TypeNameMap : IFunctionCollection
{
    /// <summary>
    /// Column 0 holds Type objects and column 1 their names; the first matching row wins.
    /// </summary>
    private object[,] m_conversions;

    public TypeNameMap(object[,] conversions)
    {
        m_conversions = conversions;
    }

    public string TypeToString(object objToConvert)
    {
        for (int idx = m_conversions.GetLowerBound(0); idx <= m_conversions.GetUpperBound(0); idx++)
        {
            // Needs the object's exact type, so subclasses do not match; null when no row does.
            if (((Type)m_conversions[idx, 0]).Equals(objToConvert.GetType()))
                return (string)m_conversions[idx, 1];
        }
        return null;
    }

    public Type StringToType(string strToConvert)
    {
        for (int idx = m_conversions.GetLowerBound(0); idx <= m_conversions.GetUpperBound(0); idx++)
        {
            if ((string)m_conversions[idx, 1] == strToConvert)
                return (Type)m_conversions[idx, 0];
        }
        return null;
    }
}
