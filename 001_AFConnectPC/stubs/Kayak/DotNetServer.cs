// Stand-in for the Kayak web server's DotNetServer, which no package registry serves: a small HTTP
// server on a TcpListener that hands each request, one at a time, to the hosted OwinApplication
// and closes the connection once it is answered.
namespace Kayak
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Net.Sockets;
    using System.Text;
    using System.Threading;
    using AFConnectPC;

    /// <summary>
    /// Start binds the socket, Host stores the application and starts one background thread that
    /// accepts and serves connections in turn, and Dispose stops the listener, which ends that
    /// thread at its next accept. Host must follow Start: on a listener not yet started the first
    /// accept throws and the thread exits at once.
    /// </summary>
    public class DotNetServer : IDisposable
    {
        private readonly TcpListener listener;
        private OwinApplication application;

        public DotNetServer(IPEndPoint endPoint)
        {
            listener = new TcpListener(endPoint);
            // Lets the endpoint be bound again soon after an earlier socket on it has closed.
            listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
        }

        // Binds and listens; throws when the port is taken. Disposing the result stops listening.
        public IDisposable Start()
        {
            listener.Start();
            return this;
        }

        public void Dispose()
        {
            listener.Stop();
        }

        public void Host(OwinApplication application)
        {
            this.application = application;
            // A background thread does not by itself keep the process alive once the UI has
            // exited.
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        private void AcceptLoop()
        {
            while (true)
            {
                TcpClient client;
                try
                {
                    client = listener.AcceptTcpClient();
                }
                catch (Exception)
                {
                    return; // stopped, or never started
                }
                // One connection at a time: a slow client holds up all others until its request is
                // answered and the socket is closed.
                using (client)
                {
                    try
                    {
                        Serve(client.GetStream());
                    }
                    catch (Exception exc)
                    {
                        // An error on one connection is logged and the loop moves on to the next
                        // client.
                        Extensions.WriteException(Console.Error, exc);
                    }
                }
            }
        }

        private void Serve(Stream stream)
        {
            string requestLine = ReadLine(stream);
            // A connection closed before sending any byte yields null and is dropped with no
            // answer.
            if (string.IsNullOrEmpty(requestLine))
                return;
            // Split on single spaces: "GET /a?b=1 HTTP/1.1" gives method GET and URI "/a?b=1"; the
            // query stays in the URI and the version is ignored.
            string[] parts = requestLine.Split(' ');
            var headers = new Dictionary<string, IList<string>>(StringComparer.OrdinalIgnoreCase);
            // Read until the blank line; a line with no colon, or one starting with a colon, is
            // skipped, and repeated names collect their values in order under one case-insensitive
            // key.
            for (string line = ReadLine(stream); !string.IsNullOrEmpty(line); line = ReadLine(stream))
            {
                int colon = line.IndexOf(':');
                if (colon <= 0)
                    continue;
                string name = line.Substring(0, colon).Trim();
                IList<string> values;
                if (!headers.TryGetValue(name, out values))
                    headers[name] = values = new List<string>();
                // Both sides are trimmed: "X-A:  1 " stores name "X-A" with value "1".
                values.Add(line.Substring(colon + 1).Trim());
            }

            // The body is not read here; the application pulls it through Owin.RequestBody, which
            // runs synchronously on this thread and reads straight from the socket.
            var env = new Dictionary<string, object>()
            {
                { "Owin.RequestMethod", parts[0] },
                { "Owin.RequestUri", parts.Length > 1 ? parts[1] : "/" },
                { "Owin.RequestHeaders", headers },
                { "Owin.RequestBody", new Action<byte[], int, int, Action<int>, Action<Exception>>(
                    (buffer, offset, count, done, fail) => ReadBody(stream, buffer, offset, count, done, fail)) },
            };

            bool responded = false;
            // Nothing adds Content-Length or chunking, so unless the application sets a length the
            // client learns where the body ends only when the connection closes.
            Action<string, IDictionary<string, IList<string>>, IEnumerable<object>> respond = (status, responseHeaders, body) =>
            {
                // The body is started before anything is written, so that one that cannot start
                // (a file that cannot be opened) still gets an error answer.
                IEnumerator<object> chunks = body == null ? null : body.GetEnumerator();
                responded = true;
                var head = new StringBuilder("HTTP/1.1 ").Append(status).Append("\r\n");
                foreach (var header in responseHeaders)
                    foreach (string value in header.Value)
                        head.Append(header.Key).Append(": ").Append(value).Append("\r\n");
                // ASCII encoding turns any non-ASCII character in a status or header value into
                // '?'.
                byte[] headBytes = Encoding.ASCII.GetBytes(head.Append("\r\n").ToString());
                stream.Write(headBytes, 0, headBytes.Length);
                if (chunks == null)
                    return;
                // Each chunk is written before the next is asked for.
                using (chunks)
                {
                    while (chunks.MoveNext())
                    {
                        // Chunks that are not byte arrays are skipped without error.
                        byte[] data = chunks.Current as byte[];
                        if (data != null)
                            stream.Write(data, 0, data.Length);
                    }
                }
            };
            // Logs, and answers 500 with an empty body only if nothing has been sent; once respond
            // has begun, the client gets just what was written before the connection closes.
            Action<Exception> error = exc =>
            {
                Extensions.WriteException(Console.Error, exc);
                if (!responded)
                    respond("500 Internal Server Error", new Dictionary<string, IList<string>>() { { "Content-Length", new[] { "0" } } }, null);
            };

            try
            {
                // The application must call respond or error before it returns, since AcceptLoop
                // then disposes the client and closes its stream.
                application(env, respond, error);
            }
            catch (Exception exc)
            {
                // A throw from the application takes the same path as a reported error.
                error(exc);
            }
        }

        private static void ReadBody(Stream stream, byte[] buffer, int offset, int count, Action<int> done, Action<Exception> fail)
        {
            // Loops until count bytes are read or the stream ends, so done may get fewer than
            // count, or 0 at end of stream. No Content-Length is consulted, so asking for more
            // than the client sends waits until it sends more or closes.
            int read = 0;
            try
            {
                while (read < count)
                {
                    int n = stream.Read(buffer, offset + read, count - read);
                    if (n == 0)
                        break;
                    read += n;
                }
            }
            catch (Exception exc)
            {
                // On a read error done is not called; bytes read before it stay in the buffer.
                fail(exc);
                return;
            }
            done(read);
        }

        // Reads one header line byte by byte, so that the body stays unread in the stream.
        private static string ReadLine(Stream stream)
        {
            var line = new StringBuilder();
            // Each byte becomes one char, so header bytes above 127 come through as Latin-1
            // characters.
            for (int b = stream.ReadByte(); b != '\n'; b = stream.ReadByte())
            {
                // At end of stream a partial line is returned as it stands and an empty one as
                // null, which Serve treats as no request or end of headers.
                if (b < 0)
                    return line.Length > 0 ? line.ToString() : null;
                if (b != '\r')
                    line.Append((char)b);
            }
            return line.ToString();
        }
    }
}
