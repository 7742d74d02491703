using System;
using System.Security;
using System.Security.Permissions;

namespace C1.Win.C1Chart
{
  /// <summary>
  /// Holds a TAppClass named by AppName, falling back to the type's name when AppName is null.
  /// </summary>
  public class AppDomainProxy <TAppClass> : IDisposable
  {
    protected TAppClass Processor;
    private bool IsDisposed = false;

    public AppDomainProxy(string AppName)
    {
      if (AppName == null)
        AppName = typeof(TAppClass).Name;
      // This constructor always loads the named application from a file.
      LoadApplication (AppName, true);
    }

    public AppDomainProxy(string AppName, bool FromFile)
    {
      if (AppName == null)
        AppName = typeof(TAppClass).Name;
      LoadApplication (AppName, FromFile);
    }

    ~AppDomainProxy()
    {
      Dispose(false);
    }

    public void Dispose()
    {
      Dispose(true);
    }

    /// <summary>
    /// Runs its body at most once, whether called from Dispose or from the finalizer.
    /// </summary>
    private void Dispose(bool Disposing)
    {
      if (!IsDisposed)
      {
        IsDisposed = true;
      }
    }

    private bool LoadApplication(string AppName, bool FromFile)
    {
      return true;
    }
  }
}
