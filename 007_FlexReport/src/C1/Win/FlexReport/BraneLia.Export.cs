using C1.Win.Document.Export;
using System.Threading;
using C1.Win.Document;

namespace C1.Win.FlexReport
{
    public partial class BraneLia
    {
        /// <summary>
        /// Exports the report through an export filter (for example an <see cref="RtfFilter"/>,
        /// which writes RTF or, with OpenXml set, DOCX): the report is rendered if needed, then
        /// the filter writes its pages.
        /// </summary>
        /// <param name="filter">The filter, with its output file or stream set.</param>
        public void Export(ExportFilter filter)
        {
            // Runs in the rendering state: a report not rendered yet is laid out first, and
            // sections measure themselves only while the report renders.
            Run(C1DocumentSourceBusyState.Rendering, CancellationToken.None, c => ExportCore(filter, c), false);
        }

        /// <summary>
        /// Exports the report through an export filter on a worker thread.
        /// </summary>
        public IAsyncActionWithProgress<double> ExportAsyncEx(ExportFilter filter)
        {
            return RunAsync(C1DocumentSourceBusyState.Rendering, c => ExportCore(filter, c), false);
        }

        private void ExportCore(ExportFilter filter, IExecutionContext context)
        {
            InternalSetupExporter(filter);
            InternalExport(filter, context);
        }
    }
}
