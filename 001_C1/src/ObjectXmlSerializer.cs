/*
 * Serializes object graphs to XML by reflection and reads them back. Writing visits public fields
 * and readable properties and emits XmlAttribute-marked members as attributes before child
 * elements. DesignerSerializationVisibility, DefaultValue and TypeSerialization attributes and
 * ShouldSerialize methods decide what is skipped, how collections expand and whether a type
 * attribute appears. Values with a dedicated string TypeConverter become text, and images become
 * base64. Other objects recurse member by member, and collections give one element per item.
 * Reading maps attribute and element names to fields, then to properties. It creates targets
 * lazily, fills existing collections in place, and resolves item types from a type attribute or an
 * IFunctionCollection.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;
#pragma warning disable 649
#pragma warning disable 169

internal class ObjectXmlSerializer
{
    /// <summary>
    /// Defaults to Formatting.None, so output is unindented unless this is set; Indentation matters
    /// only with Formatting.Indented.
    /// </summary>
    private Formatting formatting;

    private int indentation = 4;

    /// <summary>
    /// When set, WriteMembers also considers non-public properties, and ReadValue also binds
    /// non-public properties by name; fields stay public-only.
    /// </summary>
    private bool includeNonPublic;

    /// <summary>
    /// Type-name prefixes. ReadSimpleValue hands a TypeDescriptorContext to the converter of any
    /// type whose full name starts with one of them.
    /// </summary>
    private string[] excludedPrefixes;

    /// <summary>
    /// Parameter list used to find parameterless ShouldSerialize methods.
    /// </summary>
    private Type[] emptyTypes = new Type[0];

    public Formatting OutputFormatting
    {
        get
        {
            return this.formatting;
        }
        set
        {
            this.formatting = value;
        }
    }

    public int Indentation
    {
        get
        {
            return this.indentation;
        }
        set
        {
            this.indentation = value;
        }
    }

    public bool IncludeNonPublic
    {
        get
        {
            return this.includeNonPublic;
        }
        set
        {
            this.includeNonPublic = value;
        }
    }

    /// <summary>
    /// The getter joins the prefixes with ';', so prefixes A and B read back as "A;B"; with none
    /// set it returns null.
    /// </summary>
    public string ExcludedPrefixes
    {
        get
        {
            if (this.excludedPrefixes != null)
            {
                string str = "";
                for (int i = 0; i < this.excludedPrefixes.Length; i++)
                {
                    if (i > 0)
                    {
                        str = str + ";";
                    }
                    str = str + this.excludedPrefixes[i];
                }
                return str;
            }
            return null;
        }
        set
        {
            // Setting null is ignored and keeps the current prefixes; any other value is split on
            // ';', e.g. "A;B" gives two prefixes.
            if (value != null)
            {
                this.excludedPrefixes = value.Split(new char[] { ';' }, StringSplitOptions.None);
            }
        }
    }

    private SerializationOwner Owner
    {
        get
        {
            return this.owner;
        }
        set
        {
            this.owner = value;
        }
    }

    /// <summary>
    /// When set, OnValue is called once for every non-null value written and for every value read
    /// with a non-null type.
    /// </summary>
    private SerializationOwner owner;

    /// <summary>
    /// Context given to type converters of excluded-prefix types. It has no container, instance or
    /// property descriptor, and it supplies services by creating them.
    /// </summary>
    public class TypeDescriptorContext : ITypeDescriptorContext, IServiceProvider
    {
        private Assembly assembly;

        public TypeDescriptorContext()
        {
            this.assembly = Assembly.GetExecutingAssembly();
        }

        public IContainer Container => null;

        public object Instance => null;

        public void OnComponentChanged()
        {
        }

        public bool OnComponentChanging() => true;

        public PropertyDescriptor PropertyDescriptor => null;

        /// <summary>
        /// Creates a new instance of the requested type, looked up by full name without regard to
        /// case in the executing assembly, through a public or non-public constructor; a type not
        /// defined there yields null.
        /// </summary>
        public object GetService(Type serviceType)
        {
            BindingFlags flags = BindingFlags.CreateInstance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;
            return this.assembly.CreateInstance(serviceType.ToString(), true, flags, null, null, null, null);
        }
    }

    private string ImageToString(Image image)
    {
        if (image == null)
        {
            return null;
        }
        try
        {
            MemoryStream memoryStream = new MemoryStream();
            // MemoryBmp has no encoder, so such in-memory bitmaps are saved as PNG; other images
            // keep their original format.
            ImageFormat format = image.RawFormat.Equals(ImageFormat.MemoryBmp) ? ImageFormat.Png : image.RawFormat;
            image.Save(memoryStream, format);
            int length = (int)memoryStream.Length;
            if (length == 0)
            {
                return null;
            }
            // GetBuffer can be longer than the data written, so only the first Length bytes are
            // encoded.
            string result = Convert.ToBase64String(memoryStream.GetBuffer(), 0, length);
            memoryStream.Close();
            return result;
        }
        catch (Exception)
        {
        }
        // Any encoding failure yields null, and WriteValue then writes nothing for the image.
        return null;
    }

    private Image StringToImage(string text)
    {
        byte[] bytes = Convert.FromBase64String(text);
        MemoryStream memoryStream = new MemoryStream();
        memoryStream.Write(bytes, 0, bytes.Length);
        memoryStream.Flush();
        memoryStream.Seek(0L, SeekOrigin.Begin);
        // The stream stays open: GDI+ reads from it for as long as the image lives.
        Image result = Image.FromStream(memoryStream);
        return result;
    }

    /// <summary>
    /// Compares by StartsWith against the full type name; e.g. the prefix "System.Drawing" matches
    /// System.Drawing.Color.
    /// </summary>
    private bool HasExcludedPrefix(Type type)
    {
        if (this.excludedPrefixes == null)
        {
            return false;
        }
        string typeName = type.ToString();
        for (int i = 0; i < this.excludedPrefixes.Length; i++)
        {
            if (typeName.StartsWith(this.excludedPrefixes[i]))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// The writer is handed back open, so the caller can keep writing or close it.
    /// </summary>
    public void WriteToStreamWithWriter(Stream stream, object value, XmlSerializerNamespaces namespaces, out XmlTextWriter writer)
    {
        this.WriteDocument(stream, value, null, namespaces, out writer);
    }

    public void WriteToStream(Stream stream, object value, XmlSerializerNamespaces namespaces)
    {
        this.WriteDocumentAndClose(stream, value, null, namespaces);
    }

    public void WriteToWriter(XmlTextWriter writer, object value, XmlSerializerNamespaces namespaces)
    {
        this.WriteObject(writer, value, null, namespaces);
    }

    public void WriteDocument(Stream stream, object value, MemberInfo member, XmlSerializerNamespaces namespaces, out XmlTextWriter writer)
    {
        writer = new XmlTextWriter(stream, null);
        writer.Formatting = this.OutputFormatting;
        writer.Indentation = this.Indentation;
        // An empty collection produces no output, not even the XML declaration. The writer is
        // still returned so callers can close it, and SerializeToString then yields an empty
        // string.
        if (value is ICollection collection && collection.Count < 1)
        {
            return;
        }
        writer.WriteStartDocument();
        this.WriteObject(writer, value, member, namespaces);
        writer.WriteEndDocument();
        // Flush moves buffered text into the stream, so the caller can read it before the writer
        // is closed.
        writer.Flush();
    }

    public void WriteDocumentAndClose(Stream stream, object value, MemberInfo member, XmlSerializerNamespaces namespaces)
    {
        XmlTextWriter xmlTextWriter;
        this.WriteDocument(stream, value, member, namespaces, out xmlTextWriter);
        xmlTextWriter.Close();
    }

    public void WriteObject(XmlTextWriter writer, object value, MemberInfo member, XmlSerializerNamespaces namespaces)
    {
        if (value != null)
        {
            // With a member, the value is written as an element named after its runtime type under
            // that member's attributes. Without one, a root element carries the namespaces and the
            // value's members.
            if (member != null)
            {
                Type type = value.GetType();
                this.WriteValue(writer, value, type.Name, member.GetCustomAttributes(inherit: true), null, namespaces);
            }
            else
            {
                writer.WriteStartElement(value.GetType().Name);
                this.WriteNamespaces(writer, namespaces);
                this.WriteMembers(writer, value);
                writer.WriteEndElement();
            }
        }
    }

    public string SerializeToString(object value, MemberInfo member, XmlSerializerNamespaces namespaces)
    {
        string result = "";
        XmlTextWriter writer;
        MemoryStream memoryStream = new MemoryStream();
        this.WriteDocument(memoryStream, value, member, namespaces, out writer);
        if (memoryStream.Length > 0)
        {
            // Writing left the position at the end, so reading starts over from the beginning.
            memoryStream.Position = 0L;
            StreamReader streamReader = new StreamReader(memoryStream);
            result = streamReader.ReadToEnd();
            streamReader.Close();
        }
        writer.Close();
        memoryStream.Close();
        return result;
    }

    private void WriteNamespaces(XmlTextWriter writer, XmlSerializerNamespaces namespaces)
    {
        if (namespaces != null)
        {
            XmlQualifiedName[] names = namespaces.ToArray();
            for (int i = 0; i < names.Length; i++)
            {
                // Each name loses its first six characters, and the rest becomes the prefix of an
                // xmlns declaration for that namespace.
                writer.WriteAttributeString("xmlns", names[i].Name.Remove(0, 6), null, names[i].Namespace);
            }
        }
    }

    /// <summary>
    /// Only the first attribute whose type is exactly DesignerSerializationVisibilityAttribute
    /// counts; an empty array, or an array without one, means serializable.
    /// </summary>
    private bool IsSerializable(object[] attributes)
    {
        bool result = true;
        for (int i = 0; i < attributes.Length; i++)
        {
            object attribute = attributes[i];
            if (attribute.GetType().Equals(typeof(DesignerSerializationVisibilityAttribute)))
            {
                result = ((DesignerSerializationVisibilityAttribute)attribute).Visibility != DesignerSerializationVisibility.Hidden;
                break;
            }
        }
        return result;
    }

    private bool ShouldSerializeProperty(object target, PropertyInfo property)
    {
        // A public parameterless method named ShouldSerialize plus the property name vetoes the
        // property by returning false; e.g. ShouldSerializeColor() returning false skips Color.
        // Without such a method the property is written.
        MethodInfo method = target.GetType().GetMethod("ShouldSerialize" + property.Name, emptyTypes);
        if (method == null)
        {
            return true;
        }
        return (bool)method.Invoke(target, null);
    }

    private object[] GetPropertyAttributes(PropertyInfo property)
    {
        object[] attributes = null;
        try
        {
            // If reading all attributes throws, the five attribute types WriteValue inspects are
            // queried one at a time and merged, so the property can still be written.
            return property.GetCustomAttributes(inherit: true);
        }
        catch
        {
            ArrayList arrayList = new ArrayList();
            attributes = property.GetCustomAttributes(typeof(TypeSerializationAttribute), inherit: true);
            if (attributes != null && attributes.Length != 0)
            {
                arrayList.AddRange(attributes);
            }
            attributes = property.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), inherit: true);
            if (attributes != null && attributes.Length != 0)
            {
                arrayList.AddRange(attributes);
            }
            attributes = property.GetCustomAttributes(typeof(XmlAttributeAttribute), inherit: true);
            if (attributes != null && attributes.Length != 0)
            {
                arrayList.AddRange(attributes);
            }
            attributes = property.GetCustomAttributes(typeof(XmlElementAttribute), inherit: true);
            if (attributes != null && attributes.Length != 0)
            {
                arrayList.AddRange(attributes);
            }
            attributes = property.GetCustomAttributes(typeof(DefaultValueAttribute), inherit: true);
            if (attributes != null && attributes.Length != 0)
            {
                arrayList.AddRange(attributes);
            }
            return arrayList.ToArray();
        }
    }

    private void WriteMembers(XmlTextWriter writer, object value)
    {
        if (value == null)
        {
            return;
        }
        Type type = value.GetType();
        // GetFields returns public instance and static fields; the static ones are skipped below.
        FieldInfo[] fields = type.GetFields();
        PropertyInfo[] properties = null;
        // Without includeNonPublic, only public properties are used, both instance and static.
        if (!this.includeNonPublic)
        {
            properties = type.GetProperties();
        }
        if (this.includeNonPublic)
        {
            // With includeNonPublic the full list holds public and non-public properties.
            // Non-public ones are then kept only when they declare a
            // DesignerSerializationVisibilityAttribute themselves.
            BindingFlags bindingAttr = BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic;
            PropertyInfo[] nonPublicProperties = type.GetProperties(bindingAttr);
            bindingAttr |= BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;
            properties = type.GetProperties(bindingAttr);
            if (nonPublicProperties.Length != 0)
            {
                int index = 0;
                int nonPublicIndex = 0;
                int removedCount = 0;
                // Both arrays are walked in step, moving through the non-public list on each
                // match. E.g. full [A, b, C, d], with b and d non-public and only d marked, nulls
                // b.
                for (; index < properties.Length && nonPublicIndex < nonPublicProperties.Length; index++)
                {
                    if (properties[index].Equals(nonPublicProperties[nonPublicIndex]))
                    {
                        if (nonPublicProperties[nonPublicIndex].GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), inherit: false).Length == 0)
                        {
                            properties[index] = null;
                            removedCount++;
                        }
                        nonPublicIndex++;
                    }
                }
                // Nulled entries are squeezed out: [A, null, C, d] becomes [A, C, d].
                if (removedCount > 0)
                {
                    nonPublicProperties = (PropertyInfo[])properties.Clone();
                    properties = new PropertyInfo[nonPublicProperties.Length - removedCount];
                    index = 0;
                    nonPublicIndex = 0;
                    for (; nonPublicIndex < nonPublicProperties.Length; nonPublicIndex++)
                    {
                        if (nonPublicProperties[nonPublicIndex] != null)
                        {
                            properties[index] = nonPublicProperties[nonPublicIndex];
                            index++;
                        }
                    }
                }
            }
        }
        // Attribute members go first because XmlTextWriter accepts an attribute only before any
        // content of the current element.
        int fieldCount = fields.Length;
        for (int i = 0; i < fieldCount; i++)
        {
            FieldInfo fieldInfo = fields[i];
            if (!fieldInfo.IsStatic && fieldInfo.GetCustomAttributes(typeof(XmlAttributeAttribute), inherit: true).Length != 0)
            {
                object[] fieldAttributes = fieldInfo.GetCustomAttributes(inherit: true);
                this.WriteValue(writer, fieldInfo.GetValue(value), fieldInfo.Name, fieldAttributes, null);
            }
        }
        int propertyCount = properties.Length;
        for (int i = 0; i < propertyCount; i++)
        {
            PropertyInfo propertyInfo = properties[i];
            // An attribute property must be readable and writable, pass the visibility check, and
            // not be vetoed by a ShouldSerialize method.
            if (propertyInfo.CanRead && propertyInfo.CanWrite && propertyInfo.GetCustomAttributes(typeof(XmlAttributeAttribute), inherit: true).Length != 0)
            {
                object[] customAttributes = propertyInfo.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), inherit: true);
                if (IsSerializable(customAttributes) && ShouldSerializeProperty(value, propertyInfo))
                {
                    customAttributes = GetPropertyAttributes(propertyInfo);
                    WriteValue(writer, propertyInfo.GetValue(value, null), propertyInfo.Name, customAttributes, null);
                }
            }
        }
        // A value that is an IFunctionCollection supplies type names for its element members.
        IFunctionCollection functions = null;
        if (value is IFunctionCollection collection)
        {
            functions = collection;
        }
        for (int i = 0; i < fieldCount; i++)
        {
            FieldInfo fieldInfo2 = fields[i];
            if (!fieldInfo2.IsStatic && fieldInfo2.GetCustomAttributes(typeof(XmlAttributeAttribute), inherit: true).Length == 0)
            {
                object[] fieldAttributes2 = fieldInfo2.GetCustomAttributes(inherit: true);
                WriteValue(writer, fieldInfo2.GetValue(value), fieldInfo2.Name, fieldAttributes2, functions);
            }
        }
        for (int i = 0; i < propertyCount; i++)
        {
            PropertyInfo propertyInfo2 = properties[i];
            // Skipped here: unreadable properties, XmlAttribute ones already written, and
            // read-only ones unless they are a non-array ICollection, whose contents can still be
            // filled in place on reading.
            if (!propertyInfo2.CanRead || !(propertyInfo2.CanWrite || !propertyInfo2.PropertyType.IsArray && propertyInfo2.PropertyType.GetInterface("ICollection") != null) || propertyInfo2.GetCustomAttributes(typeof(XmlAttributeAttribute), inherit: true).Length != 0)
            {
                continue;
            }
            object[] customAttributes2 = propertyInfo2.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), inherit: true);
            if (IsSerializable(customAttributes2) && ShouldSerializeProperty(value, propertyInfo2))
            {
                customAttributes2 = GetPropertyAttributes(propertyInfo2);
                WriteValue(writer, propertyInfo2.GetValue(value, null), propertyInfo2.Name, customAttributes2, functions);
            }
        }
    }

    /// <summary>
    /// A name from the IFunctionCollection wins. Otherwise FullName or the short assembly-qualified
    /// form is used, as the setting asks, and None or an unmapped Custom writes no attribute.
    /// </summary>
    private void WriteTypeAttribute(XmlTextWriter writer, object value, TypeSerialization serialization, IFunctionCollection functions)
    {
        string typeName = null;
        if (functions != null)
        {
            typeName = functions.TypeToString(value);
        }
        if (typeName == null)
        {
            if (serialization == TypeSerialization.FullName)
            {
                typeName = value.GetType().FullName;
            }
            else if (serialization == TypeSerialization.AssemblyQualifiedName)
            {
                typeName = GetAssemblyQualifiedName(value.GetType());
            }
        }
        if (typeName != null)
        {
            writer.WriteAttributeString("type", typeName);
        }
    }

    private void WriteValue(XmlTextWriter writer, object value, string name, object[] attributes, IFunctionCollection functions)
    {
        this.WriteValue(writer, value, name, attributes, functions, null);
    }

    private void WriteValue(XmlTextWriter writer, object value, string name, object[] attributes, IFunctionCollection functions, XmlSerializerNamespaces namespaces)
    {
        // A null value leaves no trace, so on reading the member keeps whatever the new or
        // existing object already holds.
        if (value == null)
        {
            return;
        }
        if (Owner != null)
        {
            Owner.OnValue();
        }
        bool asAttribute = false;
        object defaultValue = null;
        string ns = null;
        DesignerSerializationVisibility designerSerializationVisibility = DesignerSerializationVisibility.Visible;
        TypeSerialization typeSerialization = TypeSerialization.None;
        // Arrays and collections default to Content, so their items are expanded unless an
        // attribute says otherwise.
        if (value.GetType().IsArray || value.GetType().GetInterface("ICollection") != null)
        {
            designerSerializationVisibility = DesignerSerializationVisibility.Content;
        }
        // Attributes apply in array order, so a later XmlAttribute or XmlElement overrides an
        // earlier one.
        for (int i = 0; i < attributes.Length; i++)
        {
            object attribute = attributes[i];
            Type type = attribute.GetType();
            if (type.Equals(typeof(TypeSerializationAttribute)))
            {
                typeSerialization = ((TypeSerializationAttribute)attribute).Serialization;
            }
            else if (type.Equals(typeof(DesignerSerializationVisibilityAttribute)))
            {
                designerSerializationVisibility = ((DesignerSerializationVisibilityAttribute)attribute).Visibility;
            }
            else if (type.Equals(typeof(XmlAttributeAttribute)))
            {
                asAttribute = true;
                ns = ((XmlAttributeAttribute)attribute).Namespace;
            }
            else if (type.Equals(typeof(XmlElementAttribute)))
            {
                asAttribute = false;
                ns = ((XmlElementAttribute)attribute).Namespace;
            }
            else if (type.Equals(typeof(DefaultValueAttribute)))
            {
                defaultValue = ((DefaultValueAttribute)attribute).Value;
            }
        }
        if (designerSerializationVisibility == DesignerSerializationVisibility.Hidden)
        {
            return;
        }
        // A value equal to its DefaultValue is omitted.
        if (value.Equals(defaultValue))
        {
            return;
        }
        // An enum value is also omitted when the default is an int equal to its numeric value,
        // e.g. DefaultValue(0) with the enum member whose value is zero.
        if (value.GetType().IsEnum && defaultValue != null && defaultValue.GetType().Equals(typeof(int)) && (int)value == (int)defaultValue)
        {
            return;
        }
        if (designerSerializationVisibility == DesignerSerializationVisibility.Visible)
        {
            // Type naming through functions applies only under Custom.
            if (typeSerialization != TypeSerialization.Custom)
            {
                functions = null;
            }
            TypeConverter typeConverter = null;
            try
            {
                typeConverter = TypeDescriptor.GetConverter(value);
            }
            catch
            {
                typeConverter = null;
            }
            // The base TypeConverter, ComponentConverter and ExpandableObjectConverter are passed
            // over, so such values are written member by member rather than as text.
            if (typeConverter != null && !typeConverter.GetType().Equals(typeof(TypeConverter)) && !typeConverter.GetType().Equals(typeof(ComponentConverter)) && !typeConverter.GetType().Equals(typeof(ExpandableObjectConverter)) && typeConverter.CanConvertTo(null, typeof(string)))
            {
                // Text uses the invariant culture, so numbers read back the same on any machine;
                // e.g. 1.5 never becomes 1,5. Images go through ImageToString as base64.
                string text = ((!(value is Image image)) ? typeConverter.ConvertToString(null, System.Globalization.CultureInfo.InvariantCulture, value) : this.ImageToString(image));
                // Null text, such as a failed image encoding, writes nothing at all.
                if (text != null)
                {
                    if (asAttribute)
                    {
                        writer.WriteAttributeString(name, ns, text);
                        return;
                    }
                    writer.WriteStartElement(name, ns);
                    WriteNamespaces(writer, namespaces);
                    WriteTypeAttribute(writer, value, typeSerialization, functions);
                    writer.WriteString(text);
                    writer.WriteEndElement();
                }
            }
            else
            {
                // A complex value gets an element with a type attribute, where one applies, and
                // its members inside.
                writer.WriteStartElement(name, ns);
                WriteNamespaces(writer, namespaces);
                WriteTypeAttribute(writer, value, typeSerialization, functions);
                WriteMembers(writer, value);
                writer.WriteEndElement();
            }
        }
        else if (designerSerializationVisibility == DesignerSerializationVisibility.Content && !(value is ICollection))
        {
            // Content on a value that is not a collection writes its members inside an element,
            // without a type attribute.
            writer.WriteStartElement(name, ns);
            WriteNamespaces(writer, namespaces);
            WriteMembers(writer, value);
            writer.WriteEndElement();
        }
        else if (designerSerializationVisibility == DesignerSerializationVisibility.Content && ((ICollection)value).Count > 0)
        {
            // Only a collection with at least one item gets an element; an empty one is omitted.
            writer.WriteStartElement(name, ns);
            WriteNamespaces(writer, namespaces);
            IFunctionCollection itemFunctions = null;
            // With None or Custom, and a collection that is an IFunctionCollection, each item
            // element is named by TypeToString; otherwise it is named by the item's short type
            // name.
            if (typeSerialization == TypeSerialization.None || typeSerialization == TypeSerialization.Custom)
            {
                if (value is IFunctionCollection collection)
                {
                    itemFunctions = collection;
                }
            }
            // Each item inherits the collection's TypeSerialization, so FullName gives every item
            // element a type attribute. Items get no functions, so a Custom item carries its type
            // only in its element name.
            object[] itemAttributes = new object[1] { new TypeSerializationAttribute(typeSerialization) };
            foreach (object item in (ICollection)value)
            {
                string itemName = ((itemFunctions == null) ? item.GetType().Name : itemFunctions.TypeToString(item));
                WriteValue(writer, item, itemName, itemAttributes, null);
            }
            writer.WriteEndElement();
        }
    }

    public object ReadFromStream(Stream stream, Type type)
    {
        XmlTextReader xmlTextReader = new XmlTextReader(stream);
        // With no resolver, DTDs and external entities are not fetched. Whitespace nodes are
        // dropped, so any Text node is a real value, and MoveToContent puts the reader on the root
        // element.
        xmlTextReader.XmlResolver = null;
        xmlTextReader.WhitespaceHandling = WhitespaceHandling.None;
        xmlTextReader.MoveToContent();
        object result = ReadObject(xmlTextReader, type);
        xmlTextReader.Close();
        return result;
    }

    /// <summary>
    /// The reader must be on the element of the value; no existing target is given, so one is
    /// created when needed.
    /// </summary>
    public object ReadObject(XmlTextReader reader, Type type)
    {
        return ReadValue(reader, null, type, null);
    }

    /// <summary>
    /// Returns the filled target, a new instance, a converted simple value, or null when nothing in
    /// the XML sets anything.
    /// </summary>
    public object ReadValue(XmlTextReader reader, object target, Type type, Type itemType)
    {
        if (type == null)
        {
            return null;
        }
        if (Owner != null)
        {
            Owner.OnValue();
        }
        BindingFlags bindingFlags = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;
        if (includeNonPublic)
        {
            bindingFlags |= BindingFlags.NonPublic;
        }
        // Arrays are read into a temporary list and copied into a new array of the element type;
        // an existing array is never reused.
        if (type.IsArray)
        {
            ArrayList arrayList = new ArrayList();
            ReadItems(reader, type.GetElementType(), arrayList);
            return arrayList.ToArray(type.GetElementType());
        }
        // An IList is filled in place. When there is no target, one is created with the
        // parameterless constructor.
        if (type.GetInterface("IList") != null)
        {
            if (target == null)
            {
                target = Activator.CreateInstance(type);
            }
            if (itemType == null)
            {
                // Without a SerializedType, the item type comes from the enumerator's Current
                // property; e.g. an ArrayList enumerator gives object.
                PropertyInfo property = ((IEnumerable)target).GetEnumerator().GetType().GetProperty("Current", bindingFlags);
                itemType = ((!(property != null)) ? typeof(object) : property.PropertyType);
            }
            ReadItems(reader, itemType, (IList)target);
            return target;
        }
        FieldInfo field;
        PropertyInfo propertyInfo;
        // Attributes come first; each is matched to a public field, then to a property.
        if (reader.NodeType == XmlNodeType.Element)
        {
            while (reader.MoveToNextAttribute())
            {
                field = type.GetField(reader.LocalName);
                if (field != null)
                {
                    if (target == null)
                    {
                        target = Activator.CreateInstance(type);
                    }
                    field.SetValue(target, ReadSimpleValue(reader, field.FieldType));
                    continue;
                }
                // Looking at declared-only properties first avoids the AmbiguousMatchException
                // that GetProperty raises when a derived class hides an inherited property of the
                // same name.
                propertyInfo = type.GetProperty(reader.LocalName, bindingFlags | BindingFlags.DeclaredOnly);
                if (propertyInfo == null)
                {
                    propertyInfo = type.GetProperty(reader.LocalName, bindingFlags);
                }
                // Read-only properties and unknown names, including type, are ignored. The target
                // is created only when something is set, and for a property a non-public
                // constructor is allowed.
                if (propertyInfo != null && propertyInfo.CanWrite)
                {
                    if (target == null)
                    {
                        target = Activator.CreateInstance(type, nonPublic: true);
                    }
                    propertyInfo.SetValue(target, ReadSimpleValue(reader, propertyInfo.PropertyType), null);
                }
            }
            // Back on the element, so IsEmptyElement and Read work from it.
            reader.MoveToElement();
        }
        // An empty element with nothing set yields ReadSimpleValue's result. That is null for a
        // non-image type, since an empty value gets no converter.
        if (reader.IsEmptyElement)
        {
            if (target == null)
            {
                return ReadSimpleValue(reader, type);
            }
            return target;
        }
        while (reader.Read())
        {
            switch (reader.NodeType)
            {
                case XmlNodeType.Element:
                    // A child element matched to a field gets the field's current value as target,
                    // so existing objects and collections are filled in place; the field is
                    // replaced only by a non-null result.
                    field = type.GetField(reader.LocalName);
                    if (field != null)
                    {
                        if (target == null)
                        {
                            target = Activator.CreateInstance(type);
                        }
                        IFunctionCollection fieldFunctions = null;
                        object[] customAttributes = field.GetCustomAttributes(typeof(TypeSerializationAttribute), inherit: true);
                        // Custom type naming uses the target itself when it is an
                        // IFunctionCollection.
                        if (customAttributes.Length == 1 && ((TypeSerializationAttribute)customAttributes[0]).Serialization == TypeSerialization.Custom && target is IFunctionCollection fieldCollection)
                        {
                            fieldFunctions = fieldCollection;
                        }
                        Type fieldType = ResolveType(reader, field.FieldType, fieldFunctions);
                        Type fieldItemType = null;
                        customAttributes = field.GetCustomAttributes(typeof(SerializedTypeAttribute), inherit: true);
                        if (customAttributes.Length != 0)
                        {
                            fieldItemType = ((SerializedTypeAttribute)customAttributes[0]).SerializedType;
                        }
                        // The recursion consumes this child up to its end tag, so the loop resumes
                        // at the next sibling.
                        object fieldValue = ReadValue(reader, field.GetValue(target), fieldType, fieldItemType);
                        if (fieldValue != null)
                        {
                            field.SetValue(target, fieldValue);
                        }
                    }
                    else
                    {
                        propertyInfo = type.GetProperty(reader.LocalName, bindingFlags);
                        if (propertyInfo != null)
                        {
                            if (target == null)
                            {
                                target = Activator.CreateInstance(type, nonPublic: true);
                            }
                            IFunctionCollection propertyFunctions = null;
                            object[] customAttributes2 = propertyInfo.GetCustomAttributes(typeof(TypeSerializationAttribute), inherit: true);
                            if (customAttributes2.Length != 0 && ((TypeSerializationAttribute)customAttributes2[0]).Serialization == TypeSerialization.Custom && target is IFunctionCollection propertyCollection)
                            {
                                propertyFunctions = propertyCollection;
                            }
                            Type propertyType = ResolveType(reader, propertyInfo.PropertyType, propertyFunctions);
                            Type propertyItemType = null;
                            customAttributes2 = propertyInfo.GetCustomAttributes(typeof(SerializedTypeAttribute), inherit: true);
                            if (customAttributes2.Length != 0)
                            {
                                propertyItemType = ((SerializedTypeAttribute)customAttributes2[0]).SerializedType;
                            }
                            object propertyValue = ReadValue(reader, propertyInfo.GetValue(target, null), propertyType, propertyItemType);
                            // A read-only property still receives content through its existing
                            // value; only writable ones are reassigned.
                            if (propertyInfo.CanWrite && propertyValue != null)
                            {
                                propertyInfo.SetValue(target, propertyValue, null);
                            }
                        }
                        else
                        {
                            // Unknown elements are skipped by counting depth. For
                            // <x><y/><z>1</z></x>, depth starts at 1, stays 1 at <y/>, becomes 2
                            // at <z>, 1 at </z> and 0 at </x>, where the loop stops.
                            int depth = reader.IsEmptyElement ? 0 : 1;
                            while (depth > 0 && reader.Read())
                            {
                                if (reader.NodeType == XmlNodeType.Element && !reader.IsEmptyElement)
                                {
                                    depth++;
                                }
                                else if (reader.NodeType == XmlNodeType.EndElement)
                                {
                                    depth--;
                                }
                                if (depth == 0)
                                {
                                    break;
                                }
                            }
                        }
                    }
                    break;
                case XmlNodeType.Text:
                    // Text content means the element is a simple value; ReadSimpleValue converts
                    // it and moves on to the end tag.
                    return ReadSimpleValue(reader, type);
                case XmlNodeType.EndElement:
                    // The element's own end tag finishes the object.
                    return target;
            }
        }
        return target;
    }

    public object DeserializeFromString(string xml, Type type)
    {
        object result = null;
        // An empty string yields null without any parsing.
        if (xml.Length > 0)
        {
            MemoryStream memoryStream = new MemoryStream();
            StreamWriter streamWriter = new StreamWriter(memoryStream);
            streamWriter.Write(xml);
            streamWriter.Flush();
            memoryStream.Position = 0L;
            result = ReadFromStream(memoryStream, type);
            streamWriter.Close();
            memoryStream.Close();
        }
        return result;
    }

    public object ReadSimpleValue(XmlTextReader reader, Type type)
    {
        object result = null;
        // Only an empty element, a text node or an attribute carries a simple value; in any other
        // position the result is null.
        if (reader.IsEmptyElement || reader.NodeType == XmlNodeType.Text || reader.NodeType == XmlNodeType.Attribute)
        {
            if (type.Equals(typeof(Image)))
            {
                result = this.StringToImage(reader.Value);
            }
            else
            {
                TypeConverter typeConverter = null;
                // An empty element has no value, so it gets no converter, and the result stays
                // null.
                if (!reader.IsEmptyElement || reader.Value != string.Empty)
                {
                    typeConverter = TypeDescriptor.GetConverter(type);
                }
                if (typeConverter != null && !typeConverter.GetType().Equals(typeof(TypeConverter)) && !typeConverter.GetType().Equals(typeof(ComponentConverter)) && !typeConverter.GetType().Equals(typeof(ExpandableObjectConverter)) && typeConverter.CanConvertFrom(null, typeof(string)))
                {
                    string text = string.Empty;
                    if (!reader.IsEmptyElement)
                    {
                        text = reader.Value;
                    }
                    ITypeDescriptorContext context = null;
                    // Types under an excluded prefix get a TypeDescriptorContext; all others are
                    // converted with a null context.
                    if (HasExcludedPrefix(type))
                    {
                        context = new TypeDescriptorContext();
                    }
                    result = typeConverter.ConvertFromString(context, System.Globalization.CultureInfo.InvariantCulture, text);
                }
            }
            // After text, reading runs to the end tag, so the caller resumes past this element.
            if (reader.NodeType == XmlNodeType.Text)
            {
                while (reader.Read() && reader.NodeType != XmlNodeType.EndElement)
                {
                }
            }
        }
        return result;
    }

    /// <summary>
    /// An explicit type attribute is accepted only when it is assignable to the declared type and
    /// is a type this serializer writes (see IsWrittenType); otherwise the function collection may
    /// map the element name, and failing both the declared type is used.
    /// </summary>
    private Type ResolveType(XmlTextReader reader, Type defaultType, IFunctionCollection functions)
    {
        Type type = null;
        if (reader.NodeType == XmlNodeType.Element)
        {
            // Only the first attribute is examined. WriteValue writes the type attribute right
            // after the start tag and any namespace declarations.
            reader.MoveToFirstAttribute();
            if (reader.LocalName == "type")
            {
                if (functions != null)
                {
                    type = functions.StringToType(reader.Value);
                }
                if (type == null)
                {
                    Type namedType = Type.GetType(reader.Value);
                    if (namedType != null && defaultType != null && defaultType.IsAssignableFrom(namedType) && IsWrittenType(namedType, defaultType))
                    {
                        type = namedType;
                    }
                }
            }
            // Back on the element, whose name a function collection may map when no type attribute
            // settled it. This matches how WriteValue names Custom collection items.
            reader.MoveToElement();
            if (type == null && functions != null)
            {
                type = functions.StringToType(reader.Name);
            }
        }
        if (type == null)
        {
            return defaultType;
        }
        return type;
    }

    /// <summary>
    /// The types a type attribute may name, as the serializer writes no others: strings and the
    /// framework's values (numbers, dates, colours, points, ...), this assembly's types, and the
    /// types of an assembly built on it (the 3D chart's) where its member declares one of them.
    /// A file naming any other type does not get it created.
    /// </summary>
    private static bool IsWrittenType(Type type, Type declaredType)
    {
        if (type == typeof(string) || type.IsValueType && (type.Assembly == typeof(object).Assembly || type.Assembly == typeof(Color).Assembly))
        {
            return true;
        }
        Assembly own = typeof(ObjectXmlSerializer).Assembly;
        // The declared type's assembly counts only when it lists this assembly, by simple name,
        // among its references.
        return type.Assembly == own || type.Assembly == declaredType.Assembly && Array.Exists(declaredType.Assembly.GetReferencedAssemblies(), name => name.Name == own.GetName().Name);
    }

    private void ReadItems(XmlTextReader reader, Type itemType, IList items)
    {
        // Only a non-empty element has items. Each child element becomes one item, and the list's
        // end tag stops the loop.
        if (!reader.IsEmptyElement && reader.NodeType == XmlNodeType.Element)
        {
            reader.MoveToElement();
            IFunctionCollection functions = null;
            if (items is IFunctionCollection collection)
            {
                functions = collection;
            }
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        {
                            Type type = ResolveType(reader, itemType, functions);
                            object value = ReadValue(reader, null, type, null);
                            // An item element that yields null is replaced by a default instance,
                            // created even through a non-public constructor, so the count of items
                            // survives.
                            if (value == null)
                            {
                                value = Activator.CreateInstance(type, nonPublic: true);
                            }
                            items.Add(value);
                            break;
                        }
                    case XmlNodeType.EndElement:
                        return;
                }
            }
        }
    }

    internal static string GetAssemblyQualifiedName(Type type)
    {
        // Full type name plus the simple assembly name, e.g. "Ns.Type,Asm", without version,
        // culture or public key token.
        return type.FullName + "," + type.Assembly.GetName().Name;
    }
}
