// Stand-in for the outside licence library: there is no licence server, so it always refuses: no licence, no trial, no update.
using System;
using System.Windows.Forms;

namespace GeostruLicenseWP
{
    public class Class_WPActivation
    {
        /// <summary>Whether a local trial runs: never.</summary>
        public bool trial { get; set; }
        public int CountDown { get { return 0; } }
        public string ActivationCode { get { return ""; } }
        public string Email { get; set; } = "";
        public string NameUser { get { return ""; } }
        public string version { get { return ""; } }
        public string VersionExpire { get { return ""; } }
        public bool UpdateAvailable { get; private set; }
        public string UpdateVersion { get { return ""; } }
        public string UpdateVersionForUser { get { return ""; } }
        public string UpdateLinkExe { get { return ""; } }
        public bool UpdateMinor { get { return false; } }
        public bool UserCanUpdate { get { return false; } }
        public DateTime ExpirationForuser { get { return DateTime.MinValue; } }
        /// <summary>No activation, so no expiry date.</summary>
        public DateTime ExpirationDateReturnedActivation { get { return DateTime.MinValue; } }
        public string LastCheckResult { get; private set; } = "";
        /// <summary>Where this licence's updates are published: nowhere.</summary>
        public string Urn { get { return ""; } }

        /// <summary>Asks the licence server for the state of this copy: refused (status 0, no update, no maintenance).</summary>
        public void CheckUpdateUserCor(string code, ref short status, ref bool canUpdate, ref bool maintenanceExpired)
        {
            status = 0;
            canUpdate = false;
            maintenanceExpired = false;
        }

        public bool IsWebConnected(string address) { return false; }

        public void CheckUpdates()
        {
            UpdateAvailable = false;
            LastCheckResult = "";
        }

        public bool DeActivate() { return false; }

        /// <summary>The activation window: the server refuses every key.</summary>
        public void ShowWindowActivation(string productName, Class_WPActivation licence)
        {
            MessageBox.Show("No licence server: activation refused.", productName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public void ShowAbout(Class_WPActivation licence, int mode)
        {
            MessageBox.Show(Application.ProductName + " " + Application.ProductVersion + Environment.NewLine + "DEMO", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
