// Stand-in for the document engine's property-table serialization (C1.Win.Document.Serialization): objects write
// and read themselves as XML elements, one child element per property, through C1WriterBase / C1ReaderBase.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Xml;

namespace C1.Win.Document.Serialization
{
    /// <summary>An object that writes and reads its properties through the serializer.</summary>
    public interface IC1Serializable
    {
        void Serialize(C1WriterBase writer);
        void Deserialize(C1ReaderBase reader);
        /// <summary>Reads the property the reader stands on, when the object's table has no entry for it.</summary>
        void ReadProp(C1ReaderBase reader);
    }

    /// <summary>A collection that takes the items the reader creates.</summary>
    public interface IC1SerializableCollection
    {
        void Add(object item);
    }

    /// <summary>A table of property writers and readers for one type.</summary>
    public interface IC1PropsTable
    {
        void Serialize(C1WriterBase writer, object obj);
        void Deserialize(C1ReaderBase reader, object obj);
    }

    public enum C1TypeNameEncodingMode
    {
        None,
        Shortened,
        Full,
    }

    /// <summary>Property table: each registered property has a name, a writer and a reader.</summary>
    public class C1PropsTable<T> : IC1PropsTable
    {
        public delegate void WriteDelegate(C1WriterBase writer, T obj);
        public delegate void ReadDelegate(C1ReaderBase reader, T obj);

        private readonly List<string> order = new List<string>();
        private readonly Dictionary<string, KeyValuePair<WriteDelegate, ReadDelegate>> props = new Dictionary<string, KeyValuePair<WriteDelegate, ReadDelegate>>();

        /// <summary>Registers a property; registering a name again replaces its writer and reader.</summary>
        public void RegisterProp(string name, WriteDelegate write, ReadDelegate read)
        {
            if (!props.ContainsKey(name))
                order.Add(name);
            props[name] = new KeyValuePair<WriteDelegate, ReadDelegate>(write, read);
        }

        public void Serialize(C1WriterBase writer, T obj)
        {
            foreach (string name in order)
                props[name].Key?.Invoke(writer, obj);
        }

        /// <summary>Reads every property element; names the table does not know go to the object's own ReadProp.</summary>
        public void Deserialize(C1ReaderBase reader, T obj)
        {
            while (reader.ReadProp())
            {
                if (props.TryGetValue(reader.PropName, out var p) && p.Value != null)
                    p.Value(reader, obj);
                else if (obj is IC1Serializable s)
                    s.ReadProp(reader);
            }
        }

        void IC1PropsTable.Serialize(C1WriterBase writer, object obj) => Serialize(writer, (T)obj);
        void IC1PropsTable.Deserialize(C1ReaderBase reader, object obj) => Deserialize(reader, (T)obj);
    }

    /// <summary>Version of a definition format, "major.minor[.build.revision]".</summary>
    public class C1FormatVersion
    {
        public C1FormatVersion(string version, string minVersion)
        {
            Version = new Version(version);
        }

        public Version Version { get; }

        /// <summary>Returns null for text that is not a version, unless asked to throw.</summary>
        public static C1FormatVersion Parse(string text, bool throwOnError)
        {
            if (Version.TryParse((text ?? string.Empty).Trim(), out var v))
                return new C1FormatVersion(v.ToString(), null);
            if (throwOnError)
                throw new FormatException(text);
            return null;
        }

        public override string ToString() => Version.ToString();
    }

    /// <summary>Conversions shared by the writer and the reader: invariant culture, colours as #AARRGGBB.</summary>
    internal static class SerializationFormat
    {
        private static readonly Dictionary<string, Type> typeCache = new Dictionary<string, Type>();

        public static string ColorToString(Color c)
        {
            if (c.IsEmpty)
                return string.Empty;
            if (c.IsNamedColor)
                return c.Name;
            return "#" + c.ToArgb().ToString("X8", CultureInfo.InvariantCulture);
        }

        public static Color ParseColor(string s)
        {
            s = (s ?? string.Empty).Trim();
            if (s.Length == 0)
                return Color.Empty;
            if (s[0] == '#')
            {
                uint argb = uint.Parse(s.Substring(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                if (s.Length == 7)
                    argb |= 0xFF000000;
                return Color.FromArgb(unchecked((int)argb));
            }
            return Color.FromName(s);
        }

        public static string ToText(object value)
        {
            switch (value)
            {
                case null: return null;
                case string s: return s;
                case bool b: return b ? "True" : "False";
                case Color c: return ColorToString(c);
                case DateTime d: return d.ToString("o", CultureInfo.InvariantCulture);
                case IFormattable f: return f.ToString(null, CultureInfo.InvariantCulture);
                case byte[] bytes: return Convert.ToBase64String(bytes);
            }
            return value.ToString();
        }

        public static object FromText(string text, Type type)
        {
            if (type == null || type == typeof(string) || type == typeof(object))
                return text;
            Type t = Nullable.GetUnderlyingType(type) ?? type;
            if (t.IsEnum)
                return Enum.Parse(t, text, true);
            if (t == typeof(Color))
                return ParseColor(text);
            if (t == typeof(DateTime))
                return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            if (t == typeof(byte[]))
                return Convert.FromBase64String(text);
            if (t == typeof(bool))
                return text == "1" || text == "-1" || string.Equals(text, "true", StringComparison.OrdinalIgnoreCase);
            if (typeof(IConvertible).IsAssignableFrom(t))
                return Convert.ChangeType(text, t, CultureInfo.InvariantCulture);
            var converter = TypeDescriptor.GetConverter(t);
            return converter.ConvertFromInvariantString(text);
        }

        public static string TypeName(Type t) => t.FullName;

        /// <summary>Finds a type by its full name in every assembly loaded.</summary>
        public static Type FindType(string name)
        {
            if (string.IsNullOrEmpty(name))
                return null;
            lock (typeCache)
            {
                if (typeCache.TryGetValue(name, out var cached))
                    return cached;
                Type found = Type.GetType(name, false);
                if (found == null)
                {
                    foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        found = a.GetType(name, false);
                        if (found != null)
                            break;
                    }
                }
                if (found != null)
                    typeCache[name] = found;
                return found;
            }
        }
    }

    /// <summary>Writes properties as child elements of the current element.</summary>
    public abstract class C1WriterBase
    {
        protected internal const string TypeAttribute = "type";

        protected abstract void StartElement(string name, string typeName);
        protected abstract void EndElement();
        protected abstract void Text(string text);

        private void WriteValue(string name, string text, string typeName = null)
        {
            StartElement(name, typeName);
            if (!string.IsNullOrEmpty(text))
                Text(text);
            EndElement();
        }

        public void WriteString(string name, string value)
        {
            if (value != null)
                WriteValue(name, value);
        }

        public void WriteString(string name, string value, string defaultValue)
        {
            if (value != defaultValue)
                WriteString(name, value ?? string.Empty);
        }

        public void WriteIfNotNullOrEmpty(string name, string value)
        {
            if (!string.IsNullOrEmpty(value))
                WriteValue(name, value);
        }

        public void WriteInt(string name, int value) => WriteValue(name, SerializationFormat.ToText(value));

        public void WriteInt(string name, int value, int defaultValue)
        {
            if (value != defaultValue)
                WriteInt(name, value);
        }

        public void WriteBool(string name, bool value) => WriteValue(name, SerializationFormat.ToText(value));

        public void WriteBool(string name, bool value, bool defaultValue)
        {
            if (value != defaultValue)
                WriteBool(name, value);
        }

        public void WriteNullableBool(string name, bool? value)
        {
            if (value.HasValue)
                WriteBool(name, value.Value);
        }

        public void WriteDouble(string name, double value) => WriteValue(name, SerializationFormat.ToText(value));

        public void WriteDouble(string name, double value, double defaultValue)
        {
            if (!value.Equals(defaultValue))
                WriteDouble(name, value);
        }

        public void WriteFloat(string name, float value) => WriteValue(name, SerializationFormat.ToText(value));

        public void WriteFloat(string name, float value, float defaultValue)
        {
            if (!value.Equals(defaultValue))
                WriteFloat(name, value);
        }

        public void WriteChar(string name, char value, char defaultValue)
        {
            if (value != defaultValue)
                WriteInt(name, value);
        }

        public void WriteEnum(string name, Enum value) => WriteValue(name, value.ToString());

        public void WriteEnum<TEnum>(string name, TEnum value) where TEnum : struct => WriteValue(name, value.ToString());

        public void WriteEnum<TEnum>(string name, TEnum value, TEnum defaultValue) where TEnum : struct
        {
            if (!value.Equals(defaultValue))
                WriteEnum(name, value);
        }

        public void WriteNullableEnum<TEnum>(string name, TEnum? value) where TEnum : struct
        {
            if (value.HasValue)
                WriteValue(name, value.Value.ToString());
        }

        public void WriteColor(string name, Color value) => WriteValue(name, SerializationFormat.ColorToString(value));

        public void WriteColor(string name, Color value, Color defaultValue)
        {
            if (value.ToArgb() != defaultValue.ToArgb() || value.IsEmpty != defaultValue.IsEmpty)
                WriteColor(name, value);
        }

        public void WriteNullableColor(string name, Color? value)
        {
            if (value.HasValue)
                WriteColor(name, value.Value);
        }

        public void WriteCultureInfo(string name, CultureInfo culture, CultureInfo defaultCulture)
        {
            if (culture != null && !Equals(culture, defaultCulture))
                WriteCultureInfo(name, culture);
        }

        public void WriteCultureInfo(string name, CultureInfo culture)
        {
            if (culture != null)
                WriteValue(name, culture.Name);
        }

        public void WriteBytesIfNotEmpty(string name, byte[] value)
        {
            if (value != null && value.Length > 0)
                WriteValue(name, Convert.ToBase64String(value));
        }

        /// <summary>Writes bit <paramref name="flag"/> of <paramref name="flags"/> unless it equals the default.</summary>
        public void WriteFlag(string name, int flags, int flag, bool defaultValue)
        {
            WriteBool(name, (flags & flag) != 0, defaultValue);
        }

        /// <summary>
        /// Writes an object as an element with its type name: a serializable object writes its own properties
        /// inside, any other value is written as text.
        /// </summary>
        public void WriteObject(string name, object value, bool bIndirect = false, bool bSetCollectionOwner = false, bool writeEmpty = false)
        {
            if (value == null)
                return;
            if (value is IC1Serializable s)
            {
                StartElement(name, SerializationFormat.TypeName(value.GetType()));
                s.Serialize(this);
                EndElement();
            }
            else
            {
                WriteValue(name, SerializationFormat.ToText(value), SerializationFormat.TypeName(value.GetType()));
            }
        }

        /// <summary>Writes the public read/write fields and properties of a value, one element each.</summary>
        public void WriteStruct(string name, object value)
        {
            if (value == null)
                return;
            StartElement(name, SerializationFormat.TypeName(value.GetType()));
            foreach (var member in StructMembers(value.GetType()))
            {
                object v = member is FieldInfo f ? f.GetValue(value) : ((PropertyInfo)member).GetValue(value, null);
                if (v != null)
                    WriteObject(member.Name, v);
            }
            EndElement();
        }

        internal static IEnumerable<MemberInfo> StructMembers(Type t)
        {
            foreach (var f in t.GetFields(BindingFlags.Public | BindingFlags.Instance))
                yield return f;
            foreach (var p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0)
                    yield return p;
        }

        public void WriteBrush(string name, C1Brush brush, Color defaultColor)
        {
            if (brush == null)
                return;
            if (brush is C1SolidBrush solid && solid.Color.ToArgb() == defaultColor.ToArgb())
                return;
            WriteObject(name, brush);
        }

        public void WriteCollection(string name, IEnumerable items)
        {
            WriteCollection(name, items, false, false, false, true);
        }

        public void WriteCollection(string name, IEnumerable items, bool writeTypeName, bool writeItemTypeName, bool writeEmpty, bool writeItemsTypes)
        {
            if (items == null)
                return;
            StartElement(name, null);
            foreach (object item in items)
            {
                if (item == null)
                    continue;
                if (item is IC1Serializable s)
                {
                    StartElement(item.GetType().Name, SerializationFormat.TypeName(item.GetType()));
                    s.Serialize(this);
                    EndElement();
                }
                else
                {
                    WriteObject("Item", item);
                }
            }
            EndElement();
        }

        public void WriteCollection(string name, IEnumerable items, bool writeTypeName, C1TypeNameEncodingMode typeNameMode, bool writeEmpty, C1TypeNameEncodingMode itemTypeNameMode, bool writeItemsTypes)
        {
            WriteCollection(name, items, writeTypeName, false, writeEmpty, writeItemsTypes);
        }

        /// <summary>Writes a dictionary as Entry elements holding a Key and a Value.</summary>
        public void WriteDictionary(string name, IDictionary dictionary, bool writeTypeName, C1TypeNameEncodingMode keyTypeMode, bool writeEmpty, C1TypeNameEncodingMode valueTypeMode)
        {
            if (dictionary == null || (dictionary.Count == 0 && !writeEmpty))
                return;
            StartElement(name, null);
            foreach (DictionaryEntry e in dictionary)
            {
                StartElement("Entry", null);
                WriteObject("Key", e.Key);
                WriteObject("Value", e.Value);
                EndElement();
            }
            EndElement();
        }
    }

    /// <summary>Writes to an <see cref="System.Xml.XmlWriter"/>.</summary>
    public class C1XmlWriter : C1WriterBase
    {
        public C1XmlWriter(XmlWriter writer)
        {
            XmlWriter = writer;
        }

        public XmlWriter XmlWriter { get; }

        protected override void StartElement(string name, string typeName)
        {
            XmlWriter.WriteStartElement(name);
            if (typeName != null)
                XmlWriter.WriteAttributeString(TypeAttribute, typeName);
        }

        protected override void EndElement() => XmlWriter.WriteEndElement();

        protected override void Text(string text) => XmlWriter.WriteString(text);

        /// <summary>Writes an object as the element <paramref name="name"/>, the start of a definition.</summary>
        public void WriteRoot(string name, IC1Serializable obj)
        {
            XmlWriter.WriteStartElement(name);
            obj.Serialize(this);
            XmlWriter.WriteEndElement();
        }
    }

    /// <summary>Reads properties: each call of <see cref="ReadProp"/> moves to the next child element of the current object.</summary>
    public abstract class C1ReaderBase
    {
        /// <summary>Moves to the next property; false when the current object has no more.</summary>
        public abstract bool ReadProp();
        /// <summary>Name of the property the reader stands on.</summary>
        public abstract string PropName { get; }
        /// <summary>Text of the current property.</summary>
        protected abstract string PropText { get; }
        /// <summary>Type name written with the current property, if any.</summary>
        protected abstract string PropTypeName { get; }
        /// <summary>Makes the current property the object being read, until <see cref="LeaveObject"/>.</summary>
        protected abstract void EnterObject();
        protected abstract void LeaveObject();

        public string ReadString() => PropText;

        public int ReadInt() => int.Parse(PropText, NumberStyles.Integer, CultureInfo.InvariantCulture);

        public bool ReadBool() => (bool)SerializationFormat.FromText(PropText, typeof(bool));

        public bool? ReadNullableBool() => string.IsNullOrEmpty(PropText) ? (bool?)null : ReadBool();

        public double ReadDouble() => double.Parse(PropText, NumberStyles.Float, CultureInfo.InvariantCulture);

        public float ReadFloat() => float.Parse(PropText, NumberStyles.Float, CultureInfo.InvariantCulture);

        public char ReadChar() => (char)ReadInt();

        public TEnum ReadEnum<TEnum>() where TEnum : struct => (TEnum)SerializationFormat.FromText(PropText, typeof(TEnum));

        public TEnum? ReadNullableEnum<TEnum>() where TEnum : struct => string.IsNullOrEmpty(PropText) ? (TEnum?)null : ReadEnum<TEnum>();

        public Color ReadColor() => SerializationFormat.ParseColor(PropText);

        public Color? ReadNullableColor() => string.IsNullOrEmpty(PropText) ? (Color?)null : ReadColor();

        public CultureInfo ReadCultureInfo() => PropText == null ? null : CultureInfo.GetCultureInfo(PropText);

        public byte[] ReadBytes() => string.IsNullOrEmpty(PropText) ? null : Convert.FromBase64String(PropText);

        /// <summary>Sets or clears bit <paramref name="flag"/> of <paramref name="flags"/> from the current property.</summary>
        public void ReadFlag(ref int flags, int flag)
        {
            if (ReadBool())
                flags |= flag;
            else
                flags &= ~flag;
        }

        public object ReadObject() => ReadObject(null, null);

        public object ReadObject(object obj) => ReadObject(obj, null);

        /// <summary>
        /// Reads the current property into <paramref name="obj"/>; with no object, one is created from the
        /// type written with it (or <paramref name="type"/>).
        /// </summary>
        public object ReadObject(object obj, Type type)
        {
            if (obj == null)
            {
                type = SerializationFormat.FindType(PropTypeName) ?? type;
                if (type == null)
                    return PropText;
                if (!typeof(IC1Serializable).IsAssignableFrom(type))
                    return SerializationFormat.FromText(PropText, type);
                obj = Activator.CreateInstance(type, true);
            }
            if (obj is IC1Serializable s)
            {
                EnterObject();
                try
                {
                    s.Deserialize(this);
                }
                finally
                {
                    LeaveObject();
                }
            }
            return obj;
        }

        public void ReadStruct<TValue>(ref TValue value)
        {
            value = (TValue)ReadStruct((object)value ?? Activator.CreateInstance(typeof(TValue), true));
        }

        /// <summary>Reads the members written by <see cref="C1WriterBase.WriteStruct"/> into an object.</summary>
        public object ReadStruct(object value)
        {
            Type t = value.GetType();
            EnterObject();
            try
            {
                while (ReadProp())
                {
                    MemberInfo[] m = t.GetMember(PropName, BindingFlags.Public | BindingFlags.Instance);
                    if (m.Length == 0)
                        continue;
                    if (m[0] is FieldInfo f)
                        f.SetValue(value, ReadObject(null, f.FieldType));
                    else if (m[0] is PropertyInfo p && p.CanWrite)
                        p.SetValue(value, ReadObject(null, p.PropertyType), null);
                }
            }
            finally
            {
                LeaveObject();
            }
            return value;
        }

        /// <summary>Reads a brush, replacing the one given and moving the change handler to the new one.</summary>
        public void ReadBrush(ref C1Brush brush, PropertyChangedEventHandler handler)
        {
            object read = ReadObject(null, null);
            if (read is C1Brush b)
            {
                if (brush != null && handler != null)
                    brush.PropertyChanged -= handler;
                brush = b;
                if (handler != null)
                    brush.PropertyChanged += handler;
            }
        }

        public object ReadCollection(IList list) => ReadCollection(list, null, null);

        public object ReadCollection(IList list, Type listType) => ReadCollection(list, listType, null);

        /// <summary>
        /// Reads the items of the current property into <paramref name="list"/> (created from
        /// <paramref name="listType"/> when null). An item whose type cannot be found is handed to
        /// <paramref name="unknownItem"/>, or skipped.
        /// </summary>
        public object ReadCollection(IList list, Type listType, Func<C1ReaderBase, string, object> unknownItem)
        {
            if (list == null && listType != null)
                list = (IList)Activator.CreateInstance(listType);
            Type itemType = ItemType(list);
            EnterObject();
            try
            {
                while (ReadProp())
                {
                    Type type = SerializationFormat.FindType(PropTypeName);
                    object item;
                    if (type == null && PropTypeName == null && itemType != null && !typeof(IC1Serializable).IsAssignableFrom(itemType))
                        item = SerializationFormat.FromText(PropText, itemType);
                    else if (type == null)
                    {
                        if (unknownItem == null)
                            continue;
                        item = unknownItem(this, PropTypeName ?? PropName);
                    }
                    else
                        item = ReadObject(null, type);
                    if (item == null)
                        continue;
                    if (list is IC1SerializableCollection sc)
                        sc.Add(item);
                    else
                        list.Add(item);
                }
            }
            finally
            {
                LeaveObject();
            }
            return list;
        }

        private static Type ItemType(IList list)
        {
            if (list == null)
                return null;
            for (Type t = list.GetType(); t != null; t = t.BaseType)
                if (t.IsGenericType && t.GetGenericArguments().Length == 1)
                    return t.GetGenericArguments()[0];
            return null;
        }

        /// <summary>Reads the Entry elements written by <see cref="C1WriterBase.WriteDictionary"/>.</summary>
        public object ReadDictionary(IDictionary dictionary, Type dictionaryType)
        {
            if (dictionary == null)
                dictionary = (IDictionary)Activator.CreateInstance(dictionaryType);
            EnterObject();
            try
            {
                while (ReadProp())
                {
                    object key = null, value = null;
                    EnterObject();
                    try
                    {
                        while (ReadProp())
                        {
                            if (PropName == "Key")
                                key = ReadObject(null, null);
                            else if (PropName == "Value")
                                value = ReadObject(null, null);
                        }
                    }
                    finally
                    {
                        LeaveObject();
                    }
                    if (key != null)
                        dictionary[key] = value;
                }
            }
            finally
            {
                LeaveObject();
            }
            return dictionary;
        }
    }

    /// <summary>Reads from parsed XML nodes.</summary>
    public class C1XmlNodeReader : C1ReaderBase
    {
        private sealed class Frame
        {
            public XmlNodeWrapperBase Element;
            public IList<XmlNodeWrapperBase> Children;
            public int Index = -1;
        }

        private readonly Stack<Frame> frames = new Stack<Frame>();

        /// <summary>Starts reading the properties of the object stored in <paramref name="element"/>.</summary>
        public C1XmlNodeReader(XmlNodeWrapperBase element)
        {
            frames.Push(new Frame { Element = element, Children = element.Children });
        }

        private Frame Top => frames.Peek();

        /// <summary>The element of the current property (or of the object, before the first property).</summary>
        public XmlNodeWrapperBase CurrentXmlElement => Top.Index >= 0 && Top.Index < Top.Children.Count ? Top.Children[Top.Index] : Top.Element;

        public override bool ReadProp()
        {
            Frame f = Top;
            if (f.Index < f.Children.Count)
                f.Index++;
            return f.Index < f.Children.Count;
        }

        public override string PropName => CurrentXmlElement.Name;

        protected override string PropText => CurrentXmlElement.GetInnerText();

        protected override string PropTypeName
        {
            get
            {
                string t = CurrentXmlElement.GetAttr(TypeAttributeName);
                return string.IsNullOrEmpty(t) ? null : t;
            }
        }

        private const string TypeAttributeName = C1WriterBase.TypeAttribute;

        protected override void EnterObject()
        {
            XmlNodeWrapperBase e = CurrentXmlElement;
            frames.Push(new Frame { Element = e, Children = e.Children });
        }

        protected override void LeaveObject() => frames.Pop();
    }
}
