namespace C1.Win.FlexReport
{
    /// <summary>
    /// A hyperlink action that runs a FlexReport script.
    /// </summary>
    public class ExecuteScriptAction : Document.C1DocumentAction
    {
        /// <summary>
        /// Maps the script field to a stored property so the action survives saving and loading of
        /// the document.
        /// </summary>
        private class ExecuteScriptPropsTable : Document.C1DocumentAction.PropsTable<ExecuteScriptAction>
        {
            private const string PropScript = "S";
            public ExecuteScriptPropsTable()
            {
                // A null or empty script is not written, so after loading such an action holds
                // null in either case.
                RegisterProp(PropScript, (w, o) => w.WriteIfNotNullOrEmpty(PropScript, o._script), (r, o) => o._script = r.ReadString());
            }
        }

        private static readonly ExecuteScriptPropsTable _props;
        private string _script;

        static ExecuteScriptAction()
        {
            _props = new ExecuteScriptPropsTable();
            // Registers the type under a short name and number once per process, before any
            // instance is read or written.
            Document.C1DocumentAction.RegisterType(typeof(ExecuteScriptAction), "FRESA", 100);
        }

        internal ExecuteScriptAction()
        {
        }

        /// <summary>
        /// Creates a new instance of <see cref="ExecuteScriptAction"/> class.
        /// </summary>
        public ExecuteScriptAction(string script)
        {
            _script = script;
        }

        /// <summary>
        /// Gets a script to run.
        /// </summary>
        public string Script => _script;

        /// <summary>
        /// Gets the reader-writer object that can store and restore public properties of the object.
        /// </summary>
        /// <returns>The reader-writer object that can store and restore public properties of the object.</returns>
        public override Document.Serialization.IC1PropsTable GetPropsTable()
        {
            return _props;
        }

        public override bool Equals(object obj)
        {
            var action = obj as ExecuteScriptAction;
            if (action == null) return false;
            // Two actions are equal only when their scripts match as strings; two null scripts
            // compare equal.
            return _script == action._script;
        }

        public override int GetHashCode()
        {
            // Equal scripts give equal hash codes, which keeps this consistent with Equals.
            if (_script != null) return _script.GetHashCode();
            return 0;
        }
    }
}
