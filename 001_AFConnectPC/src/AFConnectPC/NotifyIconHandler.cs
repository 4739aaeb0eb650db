using System;
using System.Drawing;
using System.Windows.Forms;

namespace AFConnectPC
{
    /// <summary>
    /// The tray icon and its menu, through which the user reaches the settings, the update check
    /// and Quit while the server runs.
    /// </summary>
    static class NotifyIconHandler
    {
        private static NotifyIcon g_notifyIcon;

        public static void SetupIcon()
        {
            var menu = new ContextMenuStrip();
            menu.Items.Add("Settings...", null, delegate { ShowWelcome(); });
            menu.Items.Add("Check for Updates...", null, delegate
            {
                var updater = new MPUpdater.Updater();
                updater.manualUpdateCheck(Program.UpdateURL);
                if (updater.shouldCloseProgram)
                    Quit();
            });
            menu.Items.Add("Quit", null, delegate { Quit(); });

            g_notifyIcon = new NotifyIcon();
            g_notifyIcon.Icon = SystemIcons.Application;
            g_notifyIcon.Text = "Awesome Files Connect";
            g_notifyIcon.ContextMenuStrip = menu;
            g_notifyIcon.DoubleClick += delegate { ShowWelcome(); };
            g_notifyIcon.Visible = true;
        }

        private static void Quit()
        {
            g_notifyIcon.Visible = false;
            Application.Exit();
        }

        // Shows the open Welcome window, the one that Program runs among them, or a new one.
        private static void ShowWelcome()
        {
            foreach (Form form in Application.OpenForms)
            {
                if (form is Welcome)
                {
                    form.Show();
                    form.Activate();
                    return;
                }
            }
            new Welcome().Show();
        }
    }
}
