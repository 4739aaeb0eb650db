/*
 * Drives the WinForms windows on the test thread: the Welcome dialog's root change and OK button,
 * the tray menu with an update check served by a local fake proxy, and the crash reporter. Dialogs
 * and Application.Run block the thread, so WhenShown starts a timer that polls the open forms and
 * acts on the expected one once it is visible. Private fields and methods are reached by
 * reflection. The class shares ServerFixture and restores settings and root afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AFConnectPC;
using Xunit;

namespace AFConnectPC.Tests
{
    [Collection("server")]
    public class WindowTests
    {
        private readonly ServerFixture fixture;

        public WindowTests(ServerFixture fixture)
        {
            this.fixture = fixture;
        }

        /// <summary>
        /// Searches nested controls too; Single throws unless exactly one control has the name.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        // Once a visible form of type T is open, runs the action on the newest from this thread's message loop.
        private static void WhenShown<T>(Action<T> action) where T : Form
        {
            // A Forms timer ticks on the thread's message loop, so it fires only while one is
            // running, such as a modal dialog or Application.Run.
            var timer = new System.Windows.Forms.Timer() { Interval = 50 };
            timer.Tick += delegate
            {
                T form = Application.OpenForms.OfType<T>().LastOrDefault(f => f.Visible);
                if (form != null)
                {
                    // Disposing before the action keeps the timer from firing again while the
                    // action opens or runs another loop.
                    timer.Dispose();
                    action(form);
                }
            };
            timer.Start();
        }

        [Fact]
        public void Welcome_ChangeServesTheFolder_OkSavesTheSettings()
        {
            string other = ServerFixture.NewFolder();
            File.WriteAllText(Path.Combine(other, "other.txt"), "changed root");
            using (var welcome = new Welcome())
            {
                try
                {
                    welcome.Show();
                    // The change takes effect at once, before OK, so the server already serves the
                    // new folder.
                    welcome.ChangeRootDir(other);
                    Assert.Equal("changed root", HttpResult.Send("GET", "/other.txt").Text);
                    Assert.Equal(other, Find<TextBox>(welcome, "tb_rootDir").Text);

                    Find<TextBox>(welcome, "tb_username").Text = "me";
                    Find<TextBox>(welcome, "tb_password").Text = "pw";
                    Find<CheckBox>(welcome, "cb_showAtStartup").Checked = false;
                    // OK should hide the form and save; Reload reads the stored values back,
                    // showing they were saved and not just changed in memory.
                    Find<Button>(welcome, "btn_ok").PerformClick();

                    Assert.False(welcome.Visible);
                    Properties.Settings.Default.Reload();
                    Assert.Equal("me", Properties.Settings.Default.ClientUsername);
                    Assert.Equal("pw", Properties.Settings.Default.Password);
                    Assert.False(Properties.Settings.Default.WelcomeOnStartup);
                }
                finally
                {
                    // Reset returns settings to their defaults, then the root is moved back to the
                    // fixture's folder.
                    Properties.Settings.Default.Reset();
                    AFCServer.RestartServerWithRoot(fixture.Root);
                }
            }
        }

        [Fact]
        public void TrayMenu_SettingsShowsWelcome_CheckSaysUpToDate_QuitOrDownloadNowEndsTheLoop()
        {
            NotifyIconHandler.SetupIcon();
            // Reads the tray icon from a private static field, since the handler doesn't expose
            // it.
            var icon = (NotifyIcon)typeof(NotifyIconHandler).GetField("g_notifyIcon", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var items = icon.ContextMenuStrip.Items.Cast<ToolStripItem>().ToArray();
            Assert.Equal(new[] { "Settings...", "Check for Updates...", "Quit" }, items.Select(i => i.Text));
            Assert.True(icon.Visible);

            // Settings... opens Welcome without blocking, so it is visible by the next line.
            items[0].PerformClick();
            Assert.Contains(Application.OpenForms.OfType<Welcome>(), w => w.Visible);

            // An older version answered at the update address: the check says up to date.
            IWebProxy direct = WebRequest.DefaultWebProxy;
            // The update check fetches this path; its first line gives a version the check treats
            // as older, so it should report up to date.
            var answers = new Dictionary<string, byte[]> { { "/awesomefiles/afc-upgrade.php", Encoding.ASCII.GetBytes("0.9.0.0\n") } };
            // Points the default web proxy at a local listener, so the app's web requests are
            // answered from the dictionary.
            TcpListener proxy = AnswerAsProxy(answers);
            try
            {
                string said = null;
                // The result is shown in a modal box; its text is read from a private field and
                // the box is closed so the click can return.
                WhenShown<Form>(box =>
                {
                    said = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                    box.Close();
                });
                // PerformClick returns only after the box closes, so said is set by then.
                items[1].PerformClick();
                Assert.Contains("is up to date", said);

                // Quit is clicked from inside the running loop, ends it and hides the icon.
                WhenShown<Welcome>(w => items[2].PerformClick());
                Application.Run();
                Assert.False(icon.Visible);

                // A newer version answered: Download Now from the menu ends the loop too.
                icon.Visible = true;
                items[0].PerformClick();
                // Now the answer names a newer version and a download address whose path the proxy
                // also serves, with the zip below.
                answers["/awesomefiles/afc-upgrade.php"] = Encoding.ASCII.GetBytes("999.0.0.0\nhttp://updates.example/afc-update.zip\n");
                answers["/afc-update.zip"] = ZipOfMarker();
                // Once the loop runs, Welcome appears and the check is clicked; the updater form
                // then shows and Download Now is pressed.
                WhenShown<MPUpdater.Updater>(u => Find<Button>(u, "btn_downloadNow").PerformClick());
                WhenShown<Welcome>(w => items[1].PerformClick());
                // After 20 seconds this ends the loop if the download path never does, so the test
                // can't hang.
                var deadline = new System.Windows.Forms.Timer() { Interval = 20000 };
                deadline.Tick += delegate { Application.ExitThread(); };
                deadline.Start();
                Application.Run();
                deadline.Dispose();
            }
            finally
            {
                // Stopping the listener makes the pending accept throw, ending the proxy thread;
                // the old default proxy is then put back.
                proxy.Stop();
                WebRequest.DefaultWebProxy = direct;
            }
            Assert.False(icon.Visible);
        }

        /// <summary>
        /// Builds an in-memory zip with one entry named AFCMarker.exe holding the bytes of
        /// Marker.exe from the test folder.
        /// </summary>
        private static byte[] ZipOfMarker()
        {
            var zip = new MemoryStream();
            using (var zipOut = new ICSharpCode.SharpZipLib.Zip.ZipOutputStream(zip))
            {
                // Keeps the MemoryStream open when zipOut is disposed, so ToArray still works once
                // disposal has finished writing the zip.
                zipOut.IsStreamOwner = false;
                zipOut.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("AFCMarker.exe"));
                byte[] exe = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Marker.exe"));
                zipOut.Write(exe, 0, exe.Length);
            }
            return zip.ToArray();
        }

        // Until stopped, answers as this process's web proxy with the bytes kept for each path.
        private static TcpListener AnswerAsProxy(Dictionary<string, byte[]> files)
        {
            // Port 0 lets the system pick a free port, which is read back for the proxy setting.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            new Thread(() =>
            {
                try
                {
                    while (true)
                        using (var client = listener.AcceptTcpClient())
                        {
                            var stream = client.GetStream();
                            var reader = new StreamReader(stream);
                            // A request sent through a proxy carries the absolute URI in its first
                            // line, so the path is taken from that URI.
                            string path = new Uri(reader.ReadLine().Split(' ')[1]).AbsolutePath;
                            // Headers are read and dropped up to the blank line before answering.
                            while (reader.ReadLine().Length > 0) { }
                            byte[] body = files[path];
                            byte[] head = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK\r\nContent-Length: " + body.Length + "\r\n\r\n");
                            stream.Write(head, 0, head.Length);
                            stream.Write(body, 0, body.Length);
                        }
                }
                catch (SocketException)
                {
                    // stopped
                }
            }) { IsBackground = true }.Start();
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", ((IPEndPoint)listener.LocalEndpoint).Port);
            return listener;
        }

        [Fact]
        public void CrashReporter_ShowsTheUnhandledException()
        {
            var exception = new InvalidOperationException("boom");
            string message = null, details = null;
            WhenShown<MPCrashReporter.CrashReporter>(report =>
            {
                message = Find<Label>(report, "lbl_message").Text;
                details = Find<TextBox>(report, "tb_details").Text;
                Find<Button>(report, "btn_close").PerformClick();
            });

            // Calls the private thread-exception handler directly with a null sender; it opens the
            // crash reporter, which WhenShown reads and then closes.
            typeof(Program).GetMethod("Application_ThreadException", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { null, new ThreadExceptionEventArgs(exception) });

            Assert.Equal("boom", message);
            Assert.Equal(exception.ToString(), details);
        }
    }
}
