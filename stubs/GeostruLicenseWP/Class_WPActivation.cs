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

        /// <summary>The activation window: it asks for the user's e-mail, kept in Email when it closes; the server refuses every key.</summary>
        public void ShowWindowActivation(string productName, Class_WPActivation licence)
        {
            using (var w = new Form { Text = productName, FormBorderStyle = FormBorderStyle.FixedDialog, MaximizeBox = false, MinimizeBox = false, StartPosition = FormStartPosition.CenterScreen, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink })
            {
                var email = new TextBox { Name = "Email", Text = licence.Email, Width = 240 };
                var key = new TextBox { Name = "Key", Width = 240 };
                var result = new Label { Name = "Result", AutoSize = true };
                var activate = new Button { Name = "Activate", Text = "Activate", AutoSize = true };
                var close = new Button { Name = "Close", Text = "Close", AutoSize = true, DialogResult = DialogResult.Cancel };
                var table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Padding = new Padding(8) };
                table.Controls.Add(new Label { Text = "E-mail", AutoSize = true, Anchor = AnchorStyles.Left });
                table.Controls.Add(email);
                table.Controls.Add(new Label { Text = "Activation key", AutoSize = true, Anchor = AnchorStyles.Left });
                table.Controls.Add(key);
                table.Controls.Add(result);
                table.SetColumnSpan(result, 2);
                table.Controls.Add(activate);
                table.Controls.Add(close);
                w.Controls.Add(table);
                w.AcceptButton = activate;
                w.CancelButton = close;
                activate.Click += (s, e) => result.Text = "No licence server: activation refused.";
                w.FormClosed += (s, e) => licence.Email = email.Text.Trim();
                w.ShowDialog();
            }
        }

        public void ShowAbout(Class_WPActivation licence, int mode)
        {
            MessageBox.Show(Application.ProductName + " " + Application.ProductVersion + Environment.NewLine + "DEMO", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
