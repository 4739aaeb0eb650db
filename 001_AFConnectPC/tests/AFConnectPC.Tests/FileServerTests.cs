/*
 * Checks the file server end to end over raw TCP through HttpResult.Send: GET and HEAD bodies and
 * statuses, refusal of paths outside the root, PROPFIND depth and property choice, Basic
 * authentication, the icon and wallpaper endpoints, Bonjour registration and switching the served
 * root. Every test talks to the one server that ServerFixture starts for the "server" collection.
 * Tests that change process-wide settings or the root put them back in a finally block so later
 * tests still see the fixture's state. One test calls AFCServer.HandleMethodPROPFIND directly with
 * hand-built request dictionaries so it controls when the request body arrives.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using AFConnectPC;
using Bonjour;
using Xunit;

namespace AFConnectPC.Tests
{
    /// <summary>
    /// Joining this collection hands the class the shared ServerFixture instead of a fresh server
    /// per test, and with parallel runs disabled the tests take turns on the same port and
    /// settings.
    /// </summary>
    [Collection("server")]
    public class FileServerTests
    {
        /// <summary>
        /// Gives the tests the root folder path and the exact bytes written to big.bin, for
        /// comparing against what the server sends.
        /// </summary>
        private readonly ServerFixture fixture;

        public FileServerTests(ServerFixture fixture)
        {
            this.fixture = fixture;
        }

        /// <summary>
        /// Reads a picture from the Images folder beside the test binaries; icon answers are
        /// compared byte for byte against these files.
        /// </summary>
        private static byte[] Image(string name)
        {
            return File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Images", name));
        }

        private static string[] Hrefs(HttpResult result)
        {
            return Hrefs(result.Text);
        }

        private static string[] Hrefs(string text)
        {
            // The lazy group keeps each href separate even when several sit on one line, and the
            // matches keep document order, so callers compare ordered arrays.
            return Regex.Matches(text, "<D:href>(.*?)</D:href>").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
        }

        [Fact]
        public void Get_SendsTheFileBytes_OrFailsWhenItCannotBeRead()
        {
            // big.bin holds the 150000 random bytes written by the fixture; the whole body and the
            // Content-Length header must both match that size.
            var big = HttpResult.Send("GET", "/big.bin");
            Assert.Equal("200 OK", big.Status);
            Assert.Equal(fixture.BigFile, big.Body);
            Assert.Equal("150000", big.Headers["Content-Length"]);

            var empty = HttpResult.Send("GET", "/empty.txt");
            Assert.Equal("200 OK", empty.Status);
            Assert.Empty(empty.Body);

            // The percent-encoded space must be decoded so the request finds "with space.txt" on
            // disk.
            Assert.Equal("spaced", HttpResult.Send("GET", "/with%20space.txt").Text);

            // Opening the file with FileShare.None holds an exclusive lock until the using ends,
            // so the server's read fails and the answer must be 500 rather than a short or empty
            // body.
            using (new FileStream(Path.Combine(fixture.Root, "with space.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None))
                Assert.Equal("500 Internal Server Error", HttpResult.Send("GET", "/with%20space.txt").Status);
        }

        /// <summary>
        /// The second target climbs above the root with "..", and the third puts a drive-style
        /// segment inside a folder path; both must get 404 just like a file that doesn't exist.
        /// </summary>
        [Theory]
        [InlineData("/missing.txt")]
        [InlineData("/sub/../../etc/passwd")]
        [InlineData("/sub/C:/child.txt")]
        public void Get_MissingOrOutsideTheRoot_Gives404(string target)
        {
            Assert.Equal("404 Not Found", HttpResult.Send("GET", target).Status);
        }

        /// <summary>
        /// A HEAD on a file and a GET on a folder both answer with headers only and a
        /// Content-Length of "0".
        /// </summary>
        [Theory]
        [InlineData("HEAD", "/big.bin")]
        [InlineData("GET", "/sub")]
        public void HeadOrFolderGet_Gives200WithContentLengthZero(string method, string target)
        {
            var result = HttpResult.Send(method, target);
            Assert.Equal("200 OK", result.Status);
            Assert.Equal("0", result.Headers["Content-Length"]);
            Assert.Empty(result.Body);
        }

        [Fact]
        public void OtherMethods_Give405()
        {
            // OPTIONS isn't served, and the Allow header must name exactly the three methods the
            // server handles, in this order.
            var result = HttpResult.Send("OPTIONS", "/");
            Assert.Equal("405 Method Not Allowed", result.Status);
            Assert.Equal("GET, HEAD, PROPFIND", result.Headers["Allow"]);
        }

        /// <summary>
        /// Depth 0 lists only the folder, while 1 adds its one child. The ",noroot" suffix drops
        /// the folder's own entry, leaving just the child. Infinity gives the same two entries as 1
        /// because sub holds no deeper folders.
        /// </summary>
        [Theory]
        [InlineData("0", "/sub")]
        [InlineData("1", "/sub /sub/child.txt")]
        [InlineData("1,noroot", "/sub/child.txt")]
        [InlineData("infinity", "/sub /sub/child.txt")]
        public void Propfind_Depth_ChoosesTheItems(string depth, string hrefs)
        {
            var result = HttpResult.Send("PROPFIND", "/sub", "Depth: " + depth + "\r\n");
            Assert.Equal("207 Multi-Status", result.Status);
            Assert.Equal(hrefs.Split(' '), Hrefs(result));
        }

        [Fact]
        public void Propfind_GivesThePropsAskedFor_AllWhenNone_NamesInUtf8()
        {
            // A propfind body that asks for displayname alone, so the answer should hold only that
            // property.
            string body = "<?xml version=\"1.0\"?><D:propfind xmlns:D=\"DAV:\"><D:prop><D:displayname/></D:prop></D:propfind>";
            var named = HttpResult.Send("PROPFIND", "/sub/child.txt", "Depth: 0\r\n", body);
            Assert.Contains("<D:displayname>child.txt</D:displayname>", named.Text);
            Assert.DoesNotContain("D:getcontentlength", named.Text);

            // With no body every property comes back: child.txt holds "child", so getcontentlength
            // is 5.
            var all = HttpResult.Send("PROPFIND", "/sub/child.txt", "Depth: 0\r\n");
            Assert.Contains("<D:displayname>child.txt</D:displayname>", all.Text);
            Assert.Contains("<D:getcontentlength>5</D:getcontentlength>", all.Text);
            Assert.Contains("<D:resourcetype><D:resourcetype/></D:resourcetype>", all.Text);
            Assert.Contains("<D:getlastmodified>", all.Text);

            // The two percent-encoded bytes are UTF-8 for é; the name must be decoded to find the
            // file and come back as UTF-8 text in displayname.
            Assert.Contains("<D:displayname>caf\u00e9.txt</D:displayname>", HttpResult.Send("PROPFIND", "/caf%C3%A9.txt", "Depth: 0\r\n").Text);
        }

        [Fact]
        public void Propfind_AnswersEachRequestForItsOwnPath_WhileABodyIsStillComing()
        {
            // Holds the completion callback that the handler passes when it asks to read a body;
            // the fake body never delivers bytes on its own, so the request waits until the test
            // calls it.
            Action<int> bodyArrived = null;
            var answers = new Dictionary<string, string>();
            // Builds the three request entries the handler reads: the path, the Depth and
            // Content-Length headers, and a body reader that only records its completion callback.
            Func<string, string, IDictionary<string, object>> request = (uri, length) => new Dictionary<string, object>()
            {
                { "Owin.RequestUri", uri },
                { "Owin.RequestHeaders", new Dictionary<string, IList<string>>() { { "Depth", new[] { "0" } }, { "Content-Length", new[] { length } } } },
                { "Owin.RequestBody", new Action<byte[], int, int, Action<int>, Action<Exception>>((buffer, offset, count, done, fail) => bodyArrived = done) },
            };
            // Both requests start before any body has arrived; the first declares 5 body bytes, so
            // its answer can't be written yet.
            AFCServer.HandleMethodPROPFIND(request("/sub", "5"), (status, headers, body) => answers["/sub"] = Encoding.UTF8.GetString((byte[])body.First()), null);
            AFCServer.HandleMethodPROPFIND(request("/empty.txt", "0"), (status, headers, body) => answers["/empty.txt"] = Encoding.UTF8.GetString((byte[])body.First()), null);
            // Completing the pending read with zero bytes lets the waiting request finish; each
            // answer must then list only its own path, showing that a later request did not
            // overwrite the earlier one's path.
            bodyArrived(0);

            Assert.Equal(new[] { "/sub" }, Hrefs(answers["/sub"]));
            Assert.Equal(new[] { "/empty.txt" }, Hrefs(answers["/empty.txt"]));
        }

        [Fact]
        public void Propfind_MissingPath_Gives500()
        {
            // A missing path under PROPFIND gives 500, unlike GET, which answers 404.
            Assert.Equal("500 Internal Server Error", HttpResult.Send("PROPFIND", "/missing", "Depth: 0\r\n").Status);
        }

        [Fact]
        public void BasicAuth_OnlyTheRightUserAndPasswordPass()
        {
            // Settings are process-wide and shared with every other test, so they are set here and
            // blanked again in finally; the fixture runs with an empty password.
            Properties.Settings.Default.ClientUsername = "user";
            Properties.Settings.Default.Password = "secret";
            try
            {
                // Builds the header from the ASCII bytes of "user:password" in Base64, for example
                // "user:secret".
                Func<string, string> withAuth = pair => "Authorization: Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes(pair)) + "\r\n";

                var none = HttpResult.Send("GET", "/empty.txt");
                Assert.Equal("401 Unauthorized", none.Status);
                Assert.StartsWith("Basic realm=", none.Headers["WWW-Authenticate"]);
                // A wrong password and a wrong user name are each refused; only the pair that
                // matches both settings passes.
                Assert.Equal("401 Unauthorized", HttpResult.Send("GET", "/empty.txt", withAuth("user:wrong")).Status);
                Assert.Equal("401 Unauthorized", HttpResult.Send("GET", "/empty.txt", withAuth("other:secret")).Status);
                Assert.Equal("200 OK", HttpResult.Send("GET", "/empty.txt", withAuth("user:secret")).Status);
            }
            finally
            {
                Properties.Settings.Default.ClientUsername = "";
                Properties.Settings.Default.Password = "";
            }
        }

        [Fact]
        public void IconRequest_GivesTheGenericFileOrFolderIcon()
        {
            // Appending "aficonrequest" straight onto a path asks for an icon instead of the
            // content: files get File.png and folders get Folder.png.
            var file = HttpResult.Send("GET", "/empty.txtaficonrequest");
            Assert.Equal("200 OK", file.Status);
            Assert.Equal(Image("File.png"), file.Body);
            Assert.Equal(Image("Folder.png"), HttpResult.Send("GET", "/subaficonrequest").Body);
            // A path that does not exist still gets the file icon rather than 404.
            Assert.Equal(Image("File.png"), HttpResult.Send("GET", "/missing.txtaficonrequest").Body);
        }

        [Fact]
        public void BackgroundImage_IsTheWallpaperNamedInTheRegistry()
        {
            // The server takes the wallpaper path from the current user's Control Panel\Desktop
            // WallPaper value and sends that file, so the test points the value at a four-byte
            // temp file.
            string wallpaper = Path.Combine(ServerFixture.NewFolder(), "wallpaper.jpg");
            File.WriteAllBytes(wallpaper, new byte[] { 1, 2, 3, 4 });
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Control Panel\\Desktop"))
            {
                key.SetValue("WallPaper", wallpaper);
            }

            var result = HttpResult.Send("GET", "/afbackgroundimage");
            Assert.Equal("200 OK", result.Status);
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, result.Body);
        }

        [Fact]
        public void Bonjour_RegistersTheServerAndBrowseFindsIt()
        {
            // StartServer reports Bonjour registration and browse results on the console, so
            // output is redirected to capture them and restored even if the start throws.
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            try
            {
                // This start runs while the fixture's server is already up; the last assert checks
                // that files are still served afterwards.
                AFCServer.StartServer();
            }
            finally
            {
                Console.SetOut(console);
            }

            Assert.Contains("Registration success!! name=" + Environment.UserName, output.ToString());
            Assert.Contains("ServiceFound, name=" + Environment.UserName + ", regType=_http._tcp, domain=local.", output.ToString());
            Assert.Equal("200 OK", HttpResult.Send("GET", "/empty.txt").Status);
        }

        [Fact]
        public void RestartServerWithRoot_ServesTheNewRoot()
        {
            string other = ServerFixture.NewFolder();
            File.WriteAllText(Path.Combine(other, "other.txt"), "other root");
            try
            {
                // The restart both serves from the new folder and saves it as RootDir, and the two
                // asserts check each effect.
                AFCServer.RestartServerWithRoot(other);
                Assert.Equal("other root", HttpResult.Send("GET", "/other.txt").Text);
                Assert.Equal(other, Properties.Settings.Default.RootDir);
            }
            finally
            {
                // Puts the fixture's root back so later tests find their files.
                AFCServer.RestartServerWithRoot(fixture.Root);
            }
        }
    }
}
