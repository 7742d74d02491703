/*
 * Holds licensing values fixed at construction and reports them through read-only properties and
 * GetLicenseStatus. The only state changed afterwards is the optional license object:
 * ReleaseLicense disposes it and clears the field, so later calls do nothing.
 */
using System;
using System.Reflection;

using ComponentModelLicense = System.ComponentModel.License;

internal class LicenseHolder
{
    private string	_defaultLicenseString = "none";
    private bool	_IsDesignTime;
    private ComponentModelLicense _license;

    private bool	_showWatermark = true;

    internal LicenseHolder()
    {
    }

    internal LicenseHolder(string licenseString)
    {
        _defaultLicenseString = licenseString;
    }

    /// <summary>
    /// The watermark flag is true unless this constructor sets it, and IsEnabled reports it.
    /// </summary>
    internal LicenseHolder(bool showWatermark)
    {
        _showWatermark = showWatermark;
    }

    internal bool IsEnabled 
    {
        get { return _showWatermark; }
    }

    internal bool IsLicensed
    {
        get { return _IsDesignTime; }
    }

    internal void ValidateType(Type type, object instance)
    {
        this.ValidateTypeInAssembly(type, instance, null);
    }

    internal void ValidateTypeInAssembly(Type type, object instance, Assembly asm)
    {
    }

    internal string GetLicenseStatus()
    {
        return _defaultLicenseString;
    }

    internal void ReleaseLicense()
    {
        if (_license != null)
        {
            _license.Dispose();
            _license = null;
        }
    }
}
