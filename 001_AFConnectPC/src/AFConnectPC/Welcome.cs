/*
 * A settings window that fills its fields from the user-scoped Settings when built, writes the
 * user name, password and startup flag back and saves them on OK, and hands a newly picked folder
 * straight to AFCServer.RestartServerWithRoot. The folder itself is never written to Settings
 * here; the read-only text box only mirrors it. A user close hides the window rather than
 * disposing it, so NotifyIconHandler can find and show the same instance again.
 */
using System;
using System.Windows.Forms;

namespace AFConnectPC
{
    public partial class Welcome : Form
    {
        public Welcome()
        {
            InitializeComponent();

            tb_rootDir.Text = Properties.Settings.Default.RootDir;
            tb_username.Text = Properties.Settings.Default.ClientUsername;
            tb_password.Text = Properties.Settings.Default.Password;
            cb_showAtStartup.Checked = Properties.Settings.Default.WelcomeOnStartup;
        }

        private void btn_change_Click(object sender, EventArgs e)
        {
            using (var dialog = new FolderBrowserDialog())
            {
                dialog.SelectedPath = tb_rootDir.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    ChangeRootDir(dialog.SelectedPath);
                }
            }
        }

        // Saves the new shared folder and restarts the server on it.
        internal void ChangeRootDir(string rootDir)
        {
            AFCServer.RestartServerWithRoot(rootDir);
            // The text box changes only after the restart call returns, so if that call throws,
            // the box keeps showing the old folder.
            tb_rootDir.Text = rootDir;
        }

        private void btn_ok_Click(object sender, EventArgs e)
        {
            Properties.Settings.Default.ClientUsername = tb_username.Text;
            Properties.Settings.Default.Password = tb_password.Text;
            Properties.Settings.Default.WelcomeOnStartup = cb_showAtStartup.Checked;
            // Without Save the three values would last only for this process and be gone on the
            // next start.
            Properties.Settings.Default.Save();
            Hide();
        }

        // The program keeps serving from the tray: closing the window only hides it, until Quit.
        private void Welcome_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Other close reasons, such as the ApplicationExitCall that Quit causes or a Windows
            // shutdown, are let through so the process can end.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
        }
    }
}
