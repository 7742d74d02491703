using System;
using System.Collections.Generic;
using System.Linq;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// A hyperlink action that renders report and activates a document.
    /// </summary>
    public class RenderReportAction : Document.C1DocumentAction
    {
        private class RenderReportPropsTable : Document.C1DocumentAction.PropsTable<RenderReportAction>
        {
            private const string PropReportTemplate = "RT";
            private const string PropParameterValues = "PV";

            public RenderReportPropsTable()
            {
                // An empty or null template is not written, so after loading either case comes
                // back as the reader's default.
                RegisterProp(PropReportTemplate, (w, o) => w.WriteBytesIfNotEmpty(PropReportTemplate, o._reportTemplate), (r, o) => o._reportTemplate = r.ReadBytes());
                // The dictionary is written with shortened type names for values, so each value's
                // type can be restored on load.
                RegisterProp(PropParameterValues,
                             (w, o) =>
                             w.WriteDictionary(PropParameterValues, o._parameterValues, false,
                             C1TypeNameEncodingMode.None, true, C1TypeNameEncodingMode.Shortened),
                             (r, o) => o._parameterValues = (Dictionary<string, object>)r.ReadDictionary(o._parameterValues, typeof(Dictionary<string, object>)));
            }
        }

        private static readonly RenderReportPropsTable _props;
        private byte[] _reportTemplate;
        private Dictionary<string, object> _parameterValues;

        static RenderReportAction()
        {
            _props = new RenderReportPropsTable();
            Document.C1DocumentAction.RegisterType(typeof(RenderReportAction), "FRRRA", 101);
        }

        internal RenderReportAction()
        {
        }

        /// <summary>
        /// Creates a new instance of <see cref="RenderReportAction"/> class.
        /// </summary>
        /// <param name="reportTemplate">A report template to render report from.</param>
        /// <param name="parameterValues">A values of parameters for rendering report.
        /// If null, parameters will be loaded from the report template or from the library report.</param>
        public RenderReportAction(byte[] reportTemplate, Dictionary<string, object> parameterValues)
        {
            _reportTemplate = reportTemplate;
            _parameterValues = parameterValues;
        }

        /// <summary>
        /// Gets a report template to render report from.
        /// </summary>
        public byte[] ReportTemplate
        {
            get { return _reportTemplate; }
        }

        /// <summary>
        /// Gets a values of parameters for rendering report.
        /// </summary>
        public Dictionary<string, object> ParameterValues
        {
            get { return _parameterValues; }
        }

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
            var action = obj as RenderReportAction;
            if (action == null) return false;
            // A null template counts as length zero, so null and an empty array compare equal.
            var count1 = _reportTemplate == null ? 0 : _reportTemplate.Length;
            var count2 = action._reportTemplate == null ? 0 : action._reportTemplate.Length;
            if (count1 != count2) return false;
            if (_reportTemplate != null && action._reportTemplate != null)
            {
                // Bytes are compared only when both arrays exist; lengths already matched above.
                if (!_reportTemplate.SequenceEqual(action._reportTemplate)) return false;
            }
            // A null dictionary counts as empty, so null and an empty dictionary compare equal.
            count1 = _parameterValues == null ? 0 : _parameterValues.Count;
            count2 = action._parameterValues == null ? 0 : action._parameterValues.Count;
            if (count1 != count2) return false;
            if (_parameterValues != null && action._parameterValues != null)
            {
                // With equal counts, finding every key of this dictionary in the other with an
                // equal value proves the two hold the same pairs.
                foreach (var item in _parameterValues)
                {
                    object value;
                    if (!action._parameterValues.TryGetValue(item.Key, out value)) return false;
                    if (!Document.Utils.AreObjectsEqual(item.Value, value)) return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Only counts and lengths are mixed in, since these are the only values that stay equal
        /// when Equals holds under the null-equals-empty rule. For example, a 10-byte template with
        /// 2 parameters gives 2 XOR 10 = 8.
        /// </summary>
        public override int GetHashCode()
        {
            var hashCode = 0;
            if (_parameterValues != null) hashCode ^= _parameterValues.Count;
            if (_reportTemplate != null) hashCode ^= _reportTemplate.Length;
            return hashCode;
        }
    }
}
