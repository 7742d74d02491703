// Stand-in for the document engine's document source (C1.Win.Document.C1DocumentSource): the base of a component that
// generates pages. It runs generation in the caller's order, reports progress and cancellation, keeps a log and the
// page count, and leaves the work itself to the Internal* members a derived source overrides.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.Net;
using System.Threading;
using System.Threading.Tasks;

namespace C1.Win.Document
{
    /// <summary>Progress and cancellation of a long operation.</summary>
    public interface IExecutionContext
    {
        CancellationToken CancellationToken { get; }
        /// <summary>Reports progress (0..1); false asks the operation to stop.</summary>
        bool OnLongOperation(double progress, bool allowCancel);
    }

    public static class ExecutionContextExtensions
    {
        /// <summary>Reports progress and throws <see cref="OperationCanceledException"/> when the operation is to stop.</summary>
        public static void LongOperationThrowIfCancelled(this IExecutionContext context, double progress)
        {
            context.CancellationToken.ThrowIfCancellationRequested();
            if (!context.OnLongOperation(progress, true))
                throw new OperationCanceledException();
        }
    }

    /// <summary>An operation running in the background, with its progress.</summary>
    public interface IAsyncActionWithProgress<TProgress>
    {
        Task Task { get; }
        TProgress Progress { get; }
        void Cancel();
    }

    public class C1DocumentSourceException : Exception
    {
        public C1DocumentSourceException(string message) : base(message) { }
    }

    /// <summary>What a document source can do.</summary>
    public abstract class C1DocumentSourceFeatures
    {
        public virtual bool SupportsPaginated => true;
        public virtual bool SupportsNonPaginated => false;
        public virtual bool SupportsTextSearchInPaginatedMode => false;
        public virtual bool SupportsTextSelectionInPaginatedMode => false;
    }

    public class LogEntry
    {
        public LogEntry(LogEntrySeverity severity, string message)
        {
            Severity = severity;
            Message = message;
        }

        public LogEntrySeverity Severity { get; }
        public string Message { get; }
    }

    public class PagesLoadedEventArgs : EventArgs
    {
        public PagesLoadedEventArgs(int index, int count)
        {
            Index = index;
            Count = count;
        }

        public int Index { get; }
        public int Count { get; }
    }

    public abstract class C1DocumentSource : Component, IC1PageOwner
    {
        private ParameterCollection parameters;
        private int asyncDepth;
        private C1PageSettings pageSettings = new C1PageSettings();

        protected C1DocumentSource()
        {
            Paginated = true;
            Init();
        }

        /// <summary>Creates the source's state; derived sources create theirs after calling the base.</summary>
        protected virtual void Init()
        {
        }

        protected virtual ParameterCollection CreateParametersCollection() => new ParameterCollection { Owner = this };

        public ParameterCollection Parameters => parameters ?? (parameters = CreateParametersCollection());

        /// <summary>True to generate pages; false for one continuous page.</summary>
        public bool Paginated { get; set; } = true;
        public int PageCount { get; protected set; }
        public bool Dirty { get; set; }

        /// <summary>
        /// True when the pages of this source carry the evaluation (nag) mark: set by a component whose licence
        /// check failed.
        /// </summary>
        public bool AddNagWatermark { get; protected set; }
        public C1DocumentSourceBusyState BusyState { get; private set; }
        public bool IsBusy => BusyState != C1DocumentSourceBusyState.None;
        public List<LogEntry> Log { get; } = new List<LogEntry>();

        public virtual C1PageSettings PageSettings { get => pageSettings; set => pageSettings = value; }
        public virtual C1DocumentSourceFeatures Features => null;
        public virtual NetworkCredential Credential { get; set; }
        public virtual C1Document Document => null;
        public virtual string DocumentName => null;

        public event EventHandler PageCountChanged;
        public event EventHandler<PagesLoadedEventArgs> PagesLoaded;
        public event EventHandler<AsyncCompletedEventArgs> GenerateCompleted;

        public void AddToLog(LogEntrySeverity severity, string message) => Log.Add(new LogEntry(severity, message));

        protected void ResetPageCount()
        {
            PageCount = 0;
            FirePageCountChanged();
        }

        protected void FirePageCountChanged() => PageCountChanged?.Invoke(this, EventArgs.Empty);

        protected void OnPagesLoaded(int index, int count) => PagesLoaded?.Invoke(this, new PagesLoadedEventArgs(index, count));

        protected bool IsAsyncOperationActive() => asyncDepth > 0;

        /// <summary>Called with the progress of a long operation; false stops it.</summary>
        protected virtual bool OnLongOperation(double complete, bool canCancel) => true;

        private sealed class SourceContext : IExecutionContext
        {
            private readonly C1DocumentSource source;

            public SourceContext(C1DocumentSource source, CancellationToken token)
            {
                this.source = source;
                CancellationToken = token;
            }

            public CancellationToken CancellationToken { get; }
            public double Progress { get; private set; }

            public bool OnLongOperation(double progress, bool allowCancel)
            {
                Progress = progress;
                return source.OnLongOperation(progress, allowCancel) || !allowCancel;
            }
        }

        public virtual void BeginGenerate()
        {
            Log.Clear();
            ResetPageCount();
        }

        public virtual void InternalGenerate(IExecutionContext context)
        {
        }

        public virtual void InternalValidateParameters(List<ParameterValidationError> errors, IExecutionContext context)
        {
        }

        /// <summary>Generates the document: validation, pages and the completed event.</summary>
        public void Generate() => Run(C1DocumentSourceBusyState.Generating, CancellationToken.None, c => InternalGenerate(c), true);

        public Task GenerateAsync() => GenerateAsyncEx().Task;

        public IAsyncActionWithProgress<double> GenerateAsyncEx() => RunAsync(C1DocumentSourceBusyState.Generating, c => InternalGenerate(c), true);

        /// <summary>Runs a document operation with its busy state and progress; generation also begins and completes.</summary>
        protected void Run(C1DocumentSourceBusyState state, CancellationToken token, Action<IExecutionContext> action, bool generate)
        {
            var context = new SourceContext(this, token);
            Exception error = null;
            bool cancelled = false;
            BusyState = state;
            try
            {
                if (generate)
                    BeginGenerate();
                action(context);
                context.OnLongOperation(1, false);
            }
            catch (OperationCanceledException)
            {
                cancelled = true;
            }
            catch (Exception ex)
            {
                error = ex;
            }
            finally
            {
                BusyState = C1DocumentSourceBusyState.None;
            }
            if (generate)
                GenerateCompleted?.Invoke(this, new AsyncCompletedEventArgs(error, cancelled, null));
            if (error != null)
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(error).Throw();
        }

        private sealed class AsyncAction : IAsyncActionWithProgress<double>
        {
            public CancellationTokenSource Cancellation = new CancellationTokenSource();
            public Task Task { get; set; }
            public double Progress { get; set; }
            public void Cancel() => Cancellation.Cancel();
        }

        protected IAsyncActionWithProgress<double> RunAsync(C1DocumentSourceBusyState state, Action<IExecutionContext> action, bool generate)
        {
            var op = new AsyncAction();
            Interlocked.Increment(ref asyncDepth);
            op.Task = Task.Run(() =>
            {
                try
                {
                    Run(state, op.Cancellation.Token, action, generate);
                }
                finally
                {
                    Interlocked.Decrement(ref asyncDepth);
                }
            });
            return op;
        }

        public virtual C1Page InternalGetPage(int pageIndex, IExecutionContext context) => null;

        /// <summary>A page already generated, or null.</summary>
        public virtual C1Page GetLoadedPage(int pageIndex) => null;

        public virtual void GetPageMetafile(int pageIndex, out Metafile metafile, out bool disposeMetafile)
        {
            metafile = null;
            disposeMetafile = false;
        }

        public virtual void InternalClearContent()
        {
        }

        public virtual C1BookmarkPosition InternalExecuteAction(C1DocumentAction action, IExecutionContext context) => null;

        public virtual C1BookmarkPosition InternalGetLinkTargetPosition(C1LinkTargetBase linkTarget, IExecutionContext context) => null;

        public virtual void InternalPrint(C1PrintOptions options, IExecutionContext context)
        {
        }

        public void Print(C1PrintOptions options) => Run(C1DocumentSourceBusyState.Rendering, CancellationToken.None, c => InternalPrint(options, c), false);
    }
}
