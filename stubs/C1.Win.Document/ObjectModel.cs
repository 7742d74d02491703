// Stand-in for the document engine's object model bases (C1.Win.Document): owned and named collections, parameters,
// links and actions.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using C1.Win.Document.Serialization;
using C1.Win.Interop;

namespace C1.Win.Document
{
    /// <summary>An object kept in one collection at a time.</summary>
    public interface IOwnedObject
    {
        object Owner { get; set; }
    }

    /// <summary>An object that makes a blank copy of itself and copies another's values.</summary>
    public interface ICloneableObject
    {
        object CreateSame();
        void AssignFrom(object source);
    }

    public interface INamedObject
    {
        string Name { get; }
    }

    /// <summary>A holder of named objects that checks new names.</summary>
    public interface INamedObjectOwner
    {
        void CheckName(INamedObject item, string oldName, string newName);
    }

    /// <summary>An object that knows its owner and can be copied.</summary>
    public abstract class OwnedObject : IOwnedObject, ICloneableObject
    {
        private object owner;

        [System.ComponentModel.Browsable(false)]
        public object Owner
        {
            get => owner;
            set => SetOwner(value);
        }

        protected virtual void SetOwner(object value)
        {
            owner = value;
        }

        public abstract object CreateSame();

        public virtual void AssignFrom(object source)
        {
        }
    }

    /// <summary>A collection whose items know it as their owner.</summary>
    public class OwnedCollection<TItem> : Collection<TItem>, IOwnedObject where TItem : IOwnedObject, ICloneableObject
    {
        public object Owner { get; set; }

        protected override void InsertItem(int index, TItem item)
        {
            if (item.Owner != null && !ReferenceEquals(item.Owner, this))
                throw new InvalidOperationException(Strings.ItemAlreadyHasOwner);
            base.InsertItem(index, item);
            item.Owner = this;
        }

        protected override void SetItem(int index, TItem item)
        {
            this[index].Owner = null;
            base.SetItem(index, item);
            item.Owner = this;
        }

        protected override void RemoveItem(int index)
        {
            this[index].Owner = null;
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (TItem item in this)
                item.Owner = null;
            base.ClearItems();
        }

        /// <summary>Replaces the items with copies of the source's items.</summary>
        public virtual void AssignFrom(OwnedCollection<TItem> source)
        {
            Clear();
            foreach (TItem item in source)
            {
                var copy = (TItem)item.CreateSame();
                copy.AssignFrom(item);
                Add(copy);
            }
        }
    }

    /// <summary>An owned collection whose items have unique names (compared without case).</summary>
    public class NamedCollection<TItem> : OwnedCollection<TItem>, INamedObjectOwner where TItem : INamedObject, IOwnedObject, ICloneableObject
    {
        public int IndexByName(string name)
        {
            for (int i = 0; i < Count; i++)
                if (string.Equals(this[i].Name, name, StringComparison.OrdinalIgnoreCase))
                    return i;
            return -1;
        }

        public TItem FindByName(string name)
        {
            int i = IndexByName(name);
            return i < 0 ? default(TItem) : this[i];
        }

        public void CheckName(INamedObject item, string oldName, string newName)
        {
            int i = IndexByName(newName);
            if (i >= 0 && !ReferenceEquals(this[i], item))
                throw new ArgumentException(string.Format(Strings.NameAlreadyExists, typeof(TItem).Name, newName));
        }

        protected override void InsertItem(int index, TItem item)
        {
            if (!string.IsNullOrEmpty(item.Name))
                CheckName(item, null, item.Name);
            base.InsertItem(index, item);
        }
    }

    /// <summary>A named object kept in a named collection.</summary>
    public abstract class NamedObject : INamedObject, IOwnedObject, ICloneableObject
    {
        private string name;

        public string Name
        {
            get => name;
            set
            {
                if (name == value)
                    return;
                (Owner as INamedObjectOwner)?.CheckName(this, name, value);
                SetName(value);
            }
        }

        protected virtual void SetName(string value)
        {
            name = value;
        }

        public object Owner { get; set; }

        public abstract object CreateSame();

        public virtual void AssignFrom(object source)
        {
            if (source is NamedObject n)
                name = n.name;
        }
    }

    /// <summary>A document parameter.</summary>
    public class Parameter : NamedObject
    {
        private object value;
        private ParameterType dataType;
        private bool allowBlank, multiValue, nullable;
        private string prompt;

        /// <summary>A property table for a parameter type.</summary>
        public class PropsTable<T> : C1PropsTable<T> where T : Parameter
        {
            public PropsTable()
            {
                RegisterProp("Name", (w, o) => w.WriteIfNotNullOrEmpty("Name", o.Name), (r, o) => o.Name = r.ReadString());
                RegisterProp("DataType", (w, o) => w.WriteEnum("DataType", o.dataType, ParameterType.String), (r, o) => o.dataType = r.ReadEnum<ParameterType>());
                RegisterProp("Prompt", (w, o) => w.WriteIfNotNullOrEmpty("Prompt", o.prompt), (r, o) => o.prompt = r.ReadString());
                RegisterProp("AllowBlank", (w, o) => w.WriteBool("AllowBlank", o.allowBlank, false), (r, o) => o.allowBlank = r.ReadBool());
                RegisterProp("MultiValue", (w, o) => w.WriteBool("MultiValue", o.multiValue, false), (r, o) => o.multiValue = r.ReadBool());
                RegisterProp("Nullable", (w, o) => w.WriteBool("Nullable", o.nullable, false), (r, o) => o.nullable = r.ReadBool());
                RegisterProp("Value", (w, o) => w.WriteObject("Value", o.value), (r, o) => o.value = r.ReadObject(null, null));
            }
        }

        public object Value
        {
            get => value;
            set
            {
                if (Utils.AreObjectsEqual(this.value, value) && (this.value?.GetType() == value?.GetType()))
                    return;
                this.value = value;
                OnPropertyChanged();
            }
        }

        public ParameterType DataType { get => dataType; set { dataType = value; OnPropertyChanged(); } }
        public bool AllowBlank { get => allowBlank; set { allowBlank = value; OnPropertyChanged(); } }
        public bool MultiValue { get => multiValue; set { multiValue = value; OnPropertyChanged(); } }
        public bool Nullable { get => nullable; set { nullable = value; OnPropertyChanged(); } }

        /// <summary>The values the parameter may take, with their labels; null when any value is allowed.</summary>
        public LabeledValues AllowedValues { get; set; }

        /// <summary>The document source whose parameter collection holds this parameter.</summary>
        public C1DocumentSource DocumentSource => (Owner as ParameterCollection)?.Owner as C1DocumentSource;

        protected virtual IC1PropsTable GetPropsTable() => null;

        protected virtual void OnPropertyChanged()
        {
        }

        public override object CreateSame() => new Parameter();

        public override void AssignFrom(object source)
        {
            base.AssignFrom(source);
            if (source is Parameter p)
            {
                value = p.value;
                dataType = p.dataType;
                prompt = p.prompt;
                allowBlank = p.allowBlank;
                multiValue = p.multiValue;
                nullable = p.nullable;
            }
        }
    }

    /// <summary>The parameters of a document source.</summary>
    public class ParameterCollection : NamedCollection<Parameter>
    {
        public Parameter this[string name] => FindByName(name);
    }

    public class ParameterValidationError
    {
        public ParameterValidationError(Parameter parameter, string message)
        {
            Parameter = parameter;
            Message = message;
        }

        public ParameterValidationError(Parameter parameter, object value, string message)
            : this(parameter, message)
        {
            Value = value;
        }

        /// <summary>The value that failed.</summary>
        public object Value { get; }

        public Parameter Parameter { get; }
        public string Message { get; }
    }

    public class LabeledValue
    {
        public LabeledValue(object value, string label)
        {
            Value = value;
            Label = label;
        }

        public object Value { get; }
        public string Label { get; }
    }

    public class LabeledValues : List<LabeledValue>
    {
        public LabeledValues()
        {
        }

        public LabeledValues(IEnumerable<LabeledValue> values) : base(values)
        {
        }

        public static readonly LabeledValues Empty = new LabeledValues();
    }

    /// <summary>An action run when a link is followed.</summary>
    public abstract class C1DocumentAction
    {
        private static readonly Dictionary<string, Type> types = new Dictionary<string, Type>();

        /// <summary>Registers an action type under a short name and a number (used by saved documents).</summary>
        public static void RegisterType(Type type, string shortName, int id)
        {
            lock (types)
            {
                types[type.FullName] = type;
                types[shortName] = type;
            }
        }

        public class PropsTable<T> : C1PropsTable<T> where T : C1DocumentAction
        {
        }

        public virtual IC1PropsTable GetPropsTable() => null;
    }

    public class C1BookmarkPosition
    {
        public C1BookmarkPosition(int pageIndex, Rect bounds)
        {
            PageIndex = pageIndex;
            Bounds = bounds;
        }

        public int PageIndex { get; }
        public Rect Bounds { get; }
    }

    public abstract class C1LinkTargetBase
    {
    }

    /// <summary>A link to a bookmark in the document, or to an action.</summary>
    public class C1LinkTarget : C1LinkTargetBase
    {
        public C1LinkTarget(C1DocumentAction action, string bookmark)
        {
            Action = action;
            Bookmark = bookmark;
        }

        public C1DocumentAction Action { get; }
        public string Bookmark { get; }
    }

    /// <summary>A link to a file or URL.</summary>
    public class C1LinkTargetFile : C1LinkTargetBase
    {
        public C1LinkTargetFile(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
    }

    public enum HyperlinkKind
    {
        Normal,
        Active,
        Hover,
        Visited,
    }

    public class C1Hyperlink
    {
        public C1Hyperlink(C1LinkTargetBase linkTarget)
        {
            LinkTarget = linkTarget;
        }

        public C1Hyperlink(C1LinkTargetBase linkTarget, string statusText) : this(linkTarget)
        {
            StatusText = statusText;
        }

        public C1LinkTargetBase LinkTarget { get; }
        public string StatusText { get; set; }
        public HyperlinkKind HyperlinkKind { get; set; }
    }
}
