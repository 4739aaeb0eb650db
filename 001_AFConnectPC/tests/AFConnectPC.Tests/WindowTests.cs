using System;
using System.IO;
using System.Linq;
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

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        // Once a visible form of type T is open, runs the action on the newest from this thread's message loop.
        private static void WhenShown<T>(Action<T> action) where T : Form
        {
            var timer = new System.Windows.Forms.Timer() { Interval = 50 };
            timer.Tick += delegate
            {
                T form = Application.OpenForms.OfType<T>().LastOrDefault(f => f.Visible);
                if (form != null)
                {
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
                    welcome.ChangeRootDir(other);
                    Assert.Equal("changed root", HttpResult.Send("GET", "/other.txt").Text);
                    Assert.Equal(other, Find<TextBox>(welcome, "tb_rootDir").Text);

                    Find<TextBox>(welcome, "tb_username").Text = "me";
                    Find<TextBox>(welcome, "tb_password").Text = "pw";
                    Find<CheckBox>(welcome, "cb_showAtStartup").Checked = false;
                    Find<Button>(welcome, "btn_ok").PerformClick();

                    Assert.False(welcome.Visible);
                    Properties.Settings.Default.Reload();
                    Assert.Equal("me", Properties.Settings.Default.ClientUsername);
                    Assert.Equal("pw", Properties.Settings.Default.Password);
                    Assert.False(Properties.Settings.Default.WelcomeOnStartup);
                }
                finally
                {
                    Properties.Settings.Default.Reset();
                    AFCServer.RestartServerWithRoot(fixture.Root);
                }
            }
        }

        [Fact]
        public void TrayMenu_SettingsShowsWelcome_CheckSaysUpToDate_QuitEndsTheLoop()
        {
            NotifyIconHandler.SetupIcon();
            var icon = (NotifyIcon)typeof(NotifyIconHandler).GetField("g_notifyIcon", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var items = icon.ContextMenuStrip.Items.Cast<ToolStripItem>().ToArray();
            Assert.Equal(new[] { "Settings...", "Check for Updates...", "Quit" }, items.Select(i => i.Text));
            Assert.True(icon.Visible);

            items[0].PerformClick();
            Assert.Contains(Application.OpenForms.OfType<Welcome>(), w => w.Visible);

            string said = null;
            WhenShown<Form>(box =>
            {
                said = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                box.Close();
            });
            items[1].PerformClick();
            Assert.Contains("is up to date", said);

            WhenShown<Welcome>(w => items[2].PerformClick());
            Application.Run();
            Assert.False(icon.Visible);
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

            typeof(Program).GetMethod("Application_ThreadException", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { null, new ThreadExceptionEventArgs(exception) });

            Assert.Equal("boom", message);
            Assert.Equal(exception.ToString(), details);
        }
    }
}
