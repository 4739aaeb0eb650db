/*
 * Prepares the shared setup for the "server" test collection: a temporary root folder with known
 * files, settings that point at it with no password, one running server, and a raw-socket HTTP
 * client used by every test. xUnit builds ServerFixture once for the collection and disposes it
 * after the last test. The assembly attribute turns off parallel test runs, so tests don't collide
 * on the one port or the shared settings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;
using AFConnectPC;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AFConnectPC.Tests
{
    /// <summary>
    /// Starts the server once, as Program does, on a temporary root folder holding a few files.
    /// </summary>
    public class ServerFixture : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so the folder exists before the
        /// files are written into it.
        /// </summary>
        public readonly string Root = NewFolder();
        public readonly byte[] BigFile = new byte[150000];

        public ServerFixture()
        {
            // A fixed seed gives the same bytes on every run; the same array is written to disk
            // and kept for comparing.
            new Random(7).NextBytes(BigFile);
            File.WriteAllBytes(Path.Combine(Root, "big.bin"), BigFile);
            File.WriteAllText(Path.Combine(Root, "empty.txt"), "");
            File.WriteAllText(Path.Combine(Root, "with space.txt"), "spaced");
            // The non-ASCII name is what the UTF-8 displayname test asks for.
            File.WriteAllText(Path.Combine(Root, "caf\u00e9.txt"), "accent");
            Directory.CreateDirectory(Path.Combine(Root, "sub"));
            File.WriteAllText(Path.Combine(Root, "sub", "child.txt"), "child");

            // Order matters here: settings first, then ResetRoot, then StartServer, so the server
            // starts on this root with an empty password.
            Properties.Settings.Default.RootDir = Root;
            Properties.Settings.Default.Password = "";
            AFCFileItem.ResetRoot();
            AFCServer.StartServer();
        }

        public void Dispose()
        {
            // Recursive delete removes the root and everything in it; folders that tests make
            // through NewFolder are not deleted here.
            Directory.Delete(Root, true);
        }

        public static string NewFolder()
        {
            // The "N" format gives 32 hex digits without hyphens, a unique name under the temp
            // path.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }
    }

    [CollectionDefinition("server")]
    public class ServerCollection : ICollectionFixture<ServerFixture>
    {
    }

    public class HttpResult
    {
        public string Status;
        /// <summary>
        /// Case-insensitive keys let tests look up "Content-Length" whatever casing the server
        /// uses.
        /// </summary>
        public Dictionary<string, string> Headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public byte[] Body;

        public string Text
        {
            get { return Encoding.UTF8.GetString(Body); }
        }

        /// <summary>
        /// Sends one request to 127.0.0.1:8080 and reads the answer until the server closes.
        /// </summary>
        public static HttpResult Send(string method, string target, string headers = "", string body = "")
        {
            using (var client = new TcpClient("127.0.0.1", 8080))
            {
                var stream = client.GetStream();
                // Content-Length counts characters, which equal bytes because the request is
                // encoded as ASCII.
                if (body.Length > 0)
                    headers += "Content-Length: " + body.Length + "\r\n";
                byte[] request = Encoding.ASCII.GetBytes(method + " " + target + " HTTP/1.1\r\nHost: 127.0.0.1\r\n" + headers + "\r\n" + body);
                stream.Write(request, 0, request.Length);
                var answer = new MemoryStream();
                // CopyTo reads until the server closes the connection, so this returns only once
                // the whole answer has been sent.
                stream.CopyTo(answer);
                byte[] all = answer.ToArray();

                string text = Encoding.ASCII.GetString(all);
                // The first blank line ends the headers; everything before it is the status line
                // and headers.
                int end = text.IndexOf("\r\n\r\n");
                string[] lines = text.Substring(0, end).Split(new[] { "\r\n" }, StringSplitOptions.None);
                // Substring(9) skips "HTTP/1.1 ", so "HTTP/1.1 200 OK" gives "200 OK".
                var result = new HttpResult() { Status = lines[0].Substring(9) };
                for (int i = 1; i < lines.Length; i++)
                {
                    int colon = lines[i].IndexOf(':');
                    // Each header splits at its first colon with the value trimmed; a repeated
                    // header keeps the last value.
                    result.Headers[lines[i].Substring(0, colon)] = lines[i].Substring(colon + 1).Trim();
                }
                // The body is what follows the four bytes of the blank line: 100 bytes with the
                // blank line at 60 leave 36 body bytes.
                result.Body = new byte[all.Length - end - 4];
                Array.Copy(all, end + 4, result.Body, 0, result.Body.Length);
                return result;
            }
        }
    }
}
