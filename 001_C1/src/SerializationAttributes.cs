using System;
using System.Windows.Forms;
using C1.Win.C1ChartBase;

/// <summary>
/// Marks a property or field with its kind of serialization.
/// </summary>
[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
internal class TypeSerializationAttribute : Attribute
{
    /// <summary>
    /// Only one of these attributes is allowed per property or field, so each member has a single
    /// serialization kind.
    /// </summary>
    private TypeSerialization m_type;

    public TypeSerializationAttribute(TypeSerialization type)
    {
        m_type = type;
    }

    public TypeSerialization Serialization
    {
        get { return m_type; }
    }

    public override string ToString()
    {
        // The text form is the enum member name of the serialization kind.
        return m_type.ToString();
    }
}

/// <summary>
/// Marks a property or field with the type used to serialize it.
/// </summary>
[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
internal class SerializedTypeAttribute : Attribute
{
    /// <summary>
    /// The type given here is only stored and returned; how it is used to serialize the member is
    /// up to the code that reads the attribute.
    /// </summary>
    private System.Type m_converterType;

    public SerializedTypeAttribute(System.Type converterType)
    {
        m_converterType = converterType;
    }

    public System.Type SerializedType
    {
        get { return m_converterType; }
    }
}
