/*
 * Starts the program by hooking both crash handlers to a crash report dialog, then running an
 * update check that can end startup before anything else is set up. It then sets up the
 * notification icon, fills in a default root directory on first run, and starts the server. The
 * message loop runs only if the server did not set its exit flag, opening the welcome form first
 * when that setting is on.
 */
using System;
using System.Windows.Forms;

namespace AFConnectPC
{
    static class Program
    {
        internal const string UpdateURL = "http://updates.example/awesomefiles/afc-upgrade.php";

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            var cr = new MPCrashReporter.CrashReporter((Exception)e.ExceptionObject);
            cr.ShowDialog();
        }

        private static void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            var cr = new MPCrashReporter.CrashReporter(e.Exception);
            cr.ShowDialog();
        }

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Crash reporting
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // ThreadException covers exceptions on the Windows Forms UI thread, while the
            // AppDomain handler below catches those from other threads.
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);

            AppDomain.CurrentDomain.UnhandledException +=new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);

            var u = new MPUpdater.Updater();
            if (u.shouldCheckForUpdatesOnStart())
                u.checkUrlForUpdate(UpdateURL);
            // This flag is read even when no check ran on start, so the updater's own default
            // decides that case.
            if (u.shouldCloseProgram)
            {
                Application.Exit();
                return;
            }

            NotifyIconHandler.SetupIcon();

            // Make sure the rootdir is set first time run
            var rootDir = Properties.Settings.Default.RootDir;
            // A null or empty setting falls back to the user profile folder and is saved, so later
            // runs skip this block.
            if (rootDir == null || rootDir.Length == 0) {
                rootDir = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                Properties.Settings.Default.RootDir = rootDir;
                Properties.Settings.Default.Save();
            }

            AFCServer.StartServer();
            
            if (!AFCServer.b_programShouldExit)
            {
                if (Properties.Settings.Default.WelcomeOnStartup)
                {
                    Application.Run(new Welcome());
                }
                else
                {
                    // With no form, Run keeps a message loop going without any main window.
                    Application.Run();
                }
            }
        }
    }
}
