namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a field that renders another report (<see cref="Field.Subreport"/>) inside the
    /// report, filtered by the field's text when it is set.
    /// </summary>
    public class SubreportField : Field
    {
        /// <summary>
        /// Creates an empty subreport field (used when copying).
        /// </summary>
        protected internal override ReportObject CreateSame()
        {
            return new SubreportField();
        }
    }
}
