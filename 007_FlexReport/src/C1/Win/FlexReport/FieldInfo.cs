using System;
using System.ComponentModel;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents information about data source's field.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class FieldInfo
    {
        string _name;
        Type _dataType;
        int _maxLength;

        /// <summary>
        /// Initializes the <see cref="FieldInfo"/> with specified information.
        /// </summary>
        /// <param name="name">Name of the field to initialize with.</param>
        /// <param name="dataType"><see cref="Type"></see> of the field.</param>
        public FieldInfo(string name, Type dataType)
        {
            // The name is stored in bracketed form, so Name returns the bracketed form, not the
            // raw name passed in.
            _name = StringParser.Bracket(name);
            _dataType = dataType;
            // -1 means no length limit; this constructor is for fields where a limit does not
            // apply.
            _maxLength = -1;
        }

        /// <summary>
        /// Initializes the <see cref="FieldInfo"/> with specified information.
        /// </summary>
        /// <param name="name">Name of the field to initialize with.</param>
        /// <param name="dataType"><see cref="Type"></see> of the field.</param>
        /// <param name="maxLength">Max length of the field, for text fields only.</param>
        public FieldInfo(string name, Type dataType, int maxLength)
        {
            _name = StringParser.Bracket(name);
            _dataType = dataType;
            // The value is stored as given, with no range check; only -1 is documented as meaning
            // no limit.
            _maxLength = maxLength;
        }

        /// <summary>
        /// Name of the field.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// <see cref="Type"></see> of the field.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Type DataType
        {
            get { return _dataType; }
        }

        /// <summary>
        /// Max length of the field, for text fields only. Defaul is -1 which means no limitation.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int MaxLength
        {
            get { return _maxLength; }
        }
    }

}
