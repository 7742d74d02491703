/*
 * Common base for link targets. Each concrete target supplies its own props table, activation
 * hooks and CreateSame. This class holds the owner link, forwards script-context lookups and
 * change notifications upward, and routes both serialization paths through PropsTable().
 * AssignTarget is how holders update a target: the holder's field keeps pointing at an instance
 * the holder owns, and values are copied into it.
 */
namespace C1.Win.FlexReport
{
    /// <summary>
    /// Base class for implementations of the target of a link (navigation) within a BraneLia.
    /// </summary>
    public abstract class ReportLinkTargetBase : C1.Win.Document.ICloneableObject, IScriptOwner, C1.Win.Document.Serialization.IC1Serializable
    {
        /// <summary>
        /// The hyperlink or other holder. While it is null, notifications are dropped and
        /// ScriptContext returns null.
        /// </summary>
        IScriptOwner _owner;

        /// <summary>
        /// Protected constructor.
        /// </summary>
        protected ReportLinkTargetBase()
        {
        }

        #region Abstract and virtual members

        internal abstract bool ShouldSerialize();
        
        /// <summary>
        /// Copies the properties of another <see cref="ReportLinkTargetBase"/> to this instance.
        /// </summary>
        public virtual void AssignFrom(ReportLinkTargetBase source)
        {
        }
        internal abstract C1.Win.Document.Serialization.IC1PropsTable PropsTable();

        internal virtual void Serialize(C1.Win.Document.Serialization.C1WriterBase a)
        {
            PropsTable().Serialize(a, this);
        }

        internal virtual void Deserialize(C1.Win.Document.Serialization.C1ReaderBase a)
        {
            PropsTable().Deserialize(a, this);
        }

        internal abstract void Deactivate();

        internal abstract void Refresh();
        internal abstract void Activate();

        /// <summary>
        /// Must return a new, empty instance of the same concrete type; AssignTarget relies on this
        /// to switch types.
        /// </summary>
        internal abstract ReportLinkTargetBase CreateSame();
        object C1.Win.Document.ICloneableObject.CreateSame()
        {
            return CreateSame();
        }

        void C1.Win.Document.ICloneableObject.AssignFrom(object a)
        {
            AssignFrom((ReportLinkTargetBase)a);
        }

        #endregion

        internal void NotifyOwner()
        {
            if (_owner != null)
                _owner.NotifyChanged(this);
        }

        /// <summary>
        /// Both arguments must be non-null. Example: the holder has a ReportLinkTargetUrl and
        /// newValue is a ReportLinkTargetBookmark, so a new empty bookmark target is made, given
        /// the old target's owner, then filled from newValue. With matching types, the existing
        /// object is filled in place. Either way, newValue itself is never stored.
        /// </summary>
        internal static void AssignTarget(ref ReportLinkTargetBase target, ReportLinkTargetBase newValue)
        {
            if (target.GetType() != newValue.GetType())
            {
                IScriptOwner o = target._owner;
                target = newValue.CreateSame();
                target._owner = o;
            }
            target.AssignFrom(newValue);
        }

        internal IScriptOwner Owner
        {
            get { return _owner; }
            set { _owner = value; }
        }

        #region IScriptOwner members

        C1.Win.FlexReport.ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
        {
            get
            {
                if (_owner != null)
                    return _owner.ScriptContext;
                else
                    return null;
            }
        }

        void IScriptOwner.NotifyChanged(object origin)
        {
            NotifyOwner();
        }

        #endregion

        #region IC1Serializable member

        /// <summary>
        /// Same path as the internal Serialize; both depend on PropsTable() from the concrete
        /// class.
        /// </summary>
        void C1.Win.Document.Serialization.IC1Serializable.Serialize(C1.Win.Document.Serialization.C1WriterBase a)
        {
            PropsTable().Serialize(a, this);
        }

        void C1.Win.Document.Serialization.IC1Serializable.Deserialize(C1.Win.Document.Serialization.C1ReaderBase a)
        {
            PropsTable().Deserialize(a, this);
        }

        void C1.Win.Document.Serialization.IC1Serializable.ReadProp(C1.Win.Document.Serialization.C1ReaderBase r)
        {

        }

        #endregion

        /// <summary>
        /// Empty generic base that limits each target's props table to a ReportLinkTargetBase type.
        /// </summary>
        internal class LinkTargetPropsTable<T> : C1.Win.Document.Serialization.C1PropsTable<T>
            where T : ReportLinkTargetBase
        {
        }
    }
}
