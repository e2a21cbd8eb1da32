// Stand-in for the maker's forms and licensing library (CynorenComputing.ApplicationForms), which is
// not to be had. Only the members the project calls. The licence server behind it is a host that
// isn't here, so this stand-in always refuses: no key is valid, registration never succeeds and the
// splash never reports registered. The trial runs from InstallDate and, with IsFixedTrialDate, ends on
// FixedTrialEndDate. The maker's version service isn't here either: latestVersionOnWeb answers "N/A".
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CynorenComputing.ApplicationForms
{
    /// <summary>
    /// pcOSVersion reads Environment.OSVersion. pcSplash takes the trial end from FixedTrialEndDate
    /// or from InstallDate plus 30 days, and counts the days left rounded up and never below zero.
    /// ShowSplash shows a small form that MainProgramIsReady closes, at once when
    /// waitForMainProgram is false. The register dialog's button only reports the key as not
    /// accepted, and the about box is shown modally over its owner.
    /// </summary>
    public class pcOSVersion
    {
        // Windows NT 6 or later.
        public bool isRunningOnVista()
        {
            OperatingSystem os = Environment.OSVersion;
            return os.Platform == PlatformID.Win32NT && os.Version.Major >= 6;
        }

        // Windows NT 5.1.
        public bool IsRunningOnXP
        {
            get
            {
                OperatingSystem os = Environment.OSVersion;
                return os.Platform == PlatformID.Win32NT && os.Version.Major == 5 && os.Version.Minor == 1;
            }
        }
    }

    public class pcLicence
    {
        public pcLicence(string userName, string licenceKey)
        {
            UserName = userName;
            LicenceKey = licenceKey;
        }

        public string UserName { get; private set; }
        public string LicenceKey { get; private set; }
        public string ApplicationName { get; set; }

        // The licence server refuses every key.
        public bool isValidKey()
        {
            return false;
        }
    }

    public class pcAvailableVersions
    {
        public string latestVersionOnWeb(string productName)
        {
            return "N/A";
        }
    }

    public class pcSplash
    {
        // Trial length when no fixed end date is set.
        private const int TrialDays = 30;
        private Form m_splash;

        public DateTime InstallDate { get; set; }
        public bool IsFixedTrialDate { get; set; }
        public DateTime FixedTrialEndDate { get; set; }
        public string UserName { get; set; }
        public string LicenceKey { get; set; }
        public string PurchaseLink { get; set; }
        public string ApplicationName { get; set; }

        public string MachineName
        {
            get { return Environment.MachineName; }
        }

        public DateTime TrialExpires
        {
            get { return IsFixedTrialDate ? FixedTrialEndDate.Date : InstallDate.Date.AddDays(TrialDays); }
        }

        public int TrialPeriodLeft
        {
            get { return Math.Max(0, (int)Math.Ceiling((TrialExpires - DateTime.Now).TotalDays)); }
        }

        public bool isTrial
        {
            get { return !isRegistered && TrialPeriodLeft > 0; }
        }

        // The licence server never confirms a registration.
        public bool isRegistered
        {
            get { return false; }
        }

        public void ShowSplash(IWin32Window owner, string version, string title, bool waitForMainProgram)
        {
            m_splash = new Form();
            m_splash.FormBorderStyle = FormBorderStyle.FixedDialog;
            m_splash.StartPosition = FormStartPosition.CenterScreen;
            m_splash.ClientSize = new Size(320, 90);
            m_splash.Text = title;
            Label text = new Label();
            text.Dock = DockStyle.Fill;
            text.TextAlign = ContentAlignment.MiddleCenter;
            text.Text = title + Environment.NewLine + "Version " + version;
            m_splash.Controls.Add(text);
            m_splash.Show();
            Application.DoEvents();
            if (!waitForMainProgram)
            {
                MainProgramIsReady();
            }
        }

        public void MainProgramIsReady()
        {
            if (m_splash != null)
            {
                m_splash.Close();
                m_splash = null;
            }
        }
    }

    public class pcRegisterApplication : Form
    {
        private readonly TextBox m_userName = new TextBox();
        private readonly TextBox m_licenceKey = new TextBox();

        public pcRegisterApplication()
        {
            Text = "Register";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(340, 130);
            Controls.Add(new Label { Text = "User name:", Location = new Point(10, 14), AutoSize = true });
            Controls.Add(new Label { Text = "Licence key:", Location = new Point(10, 44), AutoSize = true });
            m_userName.SetBounds(100, 10, 220, 20);
            m_licenceKey.SetBounds(100, 40, 220, 20);
            Controls.Add(m_userName);
            Controls.Add(m_licenceKey);
            Button register = new Button { Text = "Register", Location = new Point(150, 90) };
            register.Click += delegate
            {
                MessageBox.Show(this, "The licence key was not accepted.", Text);
            };
            Button cancel = new Button { Text = "Cancel", Location = new Point(240, 90), DialogResult = DialogResult.Cancel };
            Controls.Add(register);
            Controls.Add(cancel);
            CancelButton = cancel;
        }

        public string wwwHost { get; set; }
        public string PurchaseLink { get; set; }
        public string ApplicationName { get; set; }

        public string UserName
        {
            get { return m_userName.Text; }
        }

        public string LicenceKey
        {
            get { return m_licenceKey.Text; }
        }

        // The licence server never confirms a registration.
        public bool isRegistered
        {
            get { return false; }
        }
    }

    public class pcAbout
    {
        public string wwwHost { get; set; }

        public void ShowAboutBox(IWin32Window owner, string version, string productName, string licenceDescription)
        {
            using (Form about = new Form())
            {
                about.Text = "About " + productName;
                about.FormBorderStyle = FormBorderStyle.FixedDialog;
                about.StartPosition = FormStartPosition.CenterParent;
                about.ClientSize = new Size(320, 120);
                Label text = new Label();
                text.Dock = DockStyle.Fill;
                text.TextAlign = ContentAlignment.MiddleCenter;
                text.Text = productName + Environment.NewLine + "Version " + version + Environment.NewLine + licenceDescription + Environment.NewLine + wwwHost;
                about.Controls.Add(text);
                about.ShowDialog(owner);
            }
        }
    }
}
