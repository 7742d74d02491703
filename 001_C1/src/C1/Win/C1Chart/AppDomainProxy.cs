/*
 * Runs an object of type TAppClass inside a separate application domain and exposes it through the
 * Processor field. The domain and the object are made in the constructor. The domain is unloaded
 * on Dispose, by the finalizer, or when the domain that created the proxy unloads.
 */
using System;
using System.Security;
using System.Security.Permissions;

namespace C1.Win.C1Chart
{
  public class AppDomainProxy <TAppClass> : IDisposable
  {
    protected TAppClass Processor;
    private bool IsDisposed = false;
    private AppDomain Domain;

    public AppDomainProxy(string AppName)
    {
      // A null name falls back to the simple type name, for example "MyProcessor" for a class
      // MyProcessor.
      if (AppName == null)
        AppName = typeof(TAppClass).Name;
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
    /// The IsDisposed flag makes every call after the first do nothing, so the unload handler,
    /// Dispose and the finalizer can all reach this method safely.
    /// </summary>
    private void Dispose(bool Disposing)
    {
      if (!IsDisposed)
      {
        IsDisposed = true;
        Processor = default(TAppClass);
        // A new delegate with the same target and method compares equal, so this removes the
        // handler that LoadApplication added.
        AppDomain.CurrentDomain.DomainUnload -= new EventHandler(OnOwnerUnload);
        if (Domain != null)
        {
          // A domain that refuses to unload is left as is; the exception is swallowed and the
          // reference is still cleared.
          try { AppDomain.Unload(Domain); }
          catch (CannotUnloadAppDomainException) { }
          Domain = null;
        }
      }
    }

    /// <summary>
    /// Makes an application domain of the given name, beside this assembly, and the TAppClass
    /// object in it: from the assembly's file, or by the assembly's name.
    /// </summary>
    private bool LoadApplication(string AppName, bool FromFile)
    {
      Type type = typeof(TAppClass);
      string location = type.Assembly.Location;
      AppDomainSetup setup = new AppDomainSetup();
      setup.ApplicationName = AppName;
      setup.ApplicationBase = System.IO.Path.GetDirectoryName(location);
      Domain = AppDomain.CreateDomain(AppName, null, setup);
      // With FromFile, the assembly is loaded from its file path; otherwise it is resolved by full
      // name inside the new domain, whose base directory is the assembly's folder.
      object instance = FromFile
        ? Domain.CreateInstanceFromAndUnwrap(location, type.FullName)
        : Domain.CreateInstanceAndUnwrap(type.Assembly.FullName, type.FullName);
      Processor = (TAppClass)instance;
      // The domain goes with the domain that made it.
      AppDomain.CurrentDomain.DomainUnload += new EventHandler(OnOwnerUnload);
      return Processor != null;
    }

    private void OnOwnerUnload(object sender, EventArgs e)
    {
      Dispose(true);
    }
  }
}
