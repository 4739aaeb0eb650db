/*
 * Runs a small HTTP server on port 8080 that answers GET, HEAD and PROPFIND requests for files
 * under a configured root, and advertises it through Bonjour as an _http._tcp service. StartServer
 * or RestartServerWithRoot create or reuse the single static instance, and RunServer starts the
 * Kayak listener and hosts one OWIN delegate. That delegate checks Basic credentials when a
 * password is set, then dispatches to HandleMethodGET or HandleMethodPROPFIND. PROPFIND reads the
 * request body asynchronously and finishes in propfindBodyDelegate, which builds a 207 reply.
 * Every GET overwrites the static g_requestUri, g_respond and g_error, and getResponseLock
 * serializes file body hand-offs.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Kayak;
using System.Net;
using System.Windows.Forms;
using Bonjour;

namespace AFConnectPC
{
    /// <summary>
    /// Holds one Kayak server and one Bonjour registration. The static members keep the single
    /// instance shared by the start and restart entry points.
    /// </summary>
    internal class AFCServer
    {
        #region Private ivars
        /// <summary>
        /// A new server is created by each RunServer and dropped by StopServer.
        /// </summary>
        private DotNetServer server;
        /// <summary>
        /// Disposable returned by server.Start. Disposing it stops listening, which is done by
        /// StopServer or at the top of RunServer.
        /// </summary>
        private IDisposable pipe;
        /// <summary>
        /// Guards the pipe disposal in RunServer and StopServer, so stopping twice does nothing the
        /// second time.
        /// </summary>
        private bool isRunning;
        #endregion

        #region Statics
        /// <summary>
        /// URI of the latest GET. Each call to HandleMethodGET overwrites it before using it.
        /// </summary>
        private static string g_requestUri = null;
        private static int g_debugState = 0;

        /// <summary>
        /// Respond callback of the latest GET. HandleMethodGET answers through this field rather
        /// than its parameter.
        /// </summary>
        private static Action<string, IDictionary<string, IList<string>>, IEnumerable<object>> g_respond;
        private static Action<Exception> g_error;

        /// <summary>
        /// The one instance used by StartServer and RestartServerWithRoot.
        /// </summary>
        private static AFCServer g_server = null;

        /// <summary>
        /// Held while a file item is handed to respond, so at most one GET body hand-off runs at a
        /// time.
        /// </summary>
        private static object getResponseLock = new object();
        /// <summary>
        /// Raised by RunServer when the listener fails to start. Nothing in this class reads it.
        /// </summary>
        public static bool b_programShouldExit = false;
        #endregion

        #region Bonjour
        /// <summary>
        /// Receives every Bonjour callback. It is passed to Register and Browse so their results
        /// reach the handlers wired in the constructor.
        /// </summary>
        private DNSSDEventManager m_eventManager;
        private DNSSDService m_service;
        private DNSSDService m_registrar;
        private DNSSDService m_browser;
        private DNSSDService m_resolver;
        /// <summary>
        /// Service name reported back by ServiceRegistered.
        /// </summary>
        private string m_name;
        #endregion

        /// <summary>
        /// All six Bonjour handlers are attached here, before RunServer issues any Register call,
        /// so a registration result cannot arrive unhandled.
        /// </summary>
        public AFCServer()
        {
            m_service = new DNSSDService();
            m_eventManager = new DNSSDEventManager();
            m_eventManager.ServiceRegistered += new _IDNSSDEvents_ServiceRegisteredEventHandler(this.ServiceRegistered);
            m_eventManager.ServiceFound += new _IDNSSDEvents_ServiceFoundEventHandler(this.ServiceFound);
            m_eventManager.ServiceLost += new _IDNSSDEvents_ServiceLostEventHandler(this.ServiceLost);
            m_eventManager.ServiceResolved += new _IDNSSDEvents_ServiceResolvedEventHandler(this.ServiceResolved);
            m_eventManager.QueryRecordAnswered += new _IDNSSDEvents_QueryRecordAnsweredEventHandler(this.QueryAnswered);
            m_eventManager.OperationFailed += new _IDNSSDEvents_OperationFailedEventHandler(this.OperationFailed);
        }

        /// <summary>
        /// On the first call this creates the instance. On later calls it stops the existing
        /// listener before running again, so the port is free when RunServer binds it.
        /// </summary>
        public static void StartServer()
        {
            if (AFCServer.g_server == null)
                AFCServer.g_server = new AFCServer();
            else
                AFCServer.g_server.StopServer();

            AFCServer.g_server.RunServer();
        }

        /// <summary>
        /// The steps run in a fixed order: stop the listener, save the new root setting, call
        /// AFCFileItem.ResetRoot, then run again. No request is served between the stop and the
        /// point where the new root is in place.
        /// </summary>
        public static void RestartServerWithRoot(string rootDir)
        {
            if (AFCServer.g_server != null)
                AFCServer.g_server.StopServer();

            Properties.Settings.Default.RootDir = rootDir;
            Properties.Settings.Default.Save();
            AFCFileItem.ResetRoot();

            if (AFCServer.g_server == null)
                AFCServer.g_server = new AFCServer();
            AFCServer.g_server.RunServer();
        }

        /// <summary>
        /// Builds the HTTP header date form with English names hard-coded, so the output does not
        /// depend on the current culture. For example, a Tuesday, day 5 of month 3, at 9:07:03 UTC
        /// gives "Tue, 05 Mar &lt;year&gt; 09:07:03 GMT".
        /// </summary>
        private static string httpFormattedDate(DateTime date)
        {
            // Converted to UTC first because the zone is always written as GMT. A value whose Kind
            // is already Utc is returned unchanged by ToUniversalTime.
            date = date.ToUniversalTime();
            string day = "Sun";
            switch (date.DayOfWeek)
            {
                case DayOfWeek.Sunday:
                    day = "Sun";
                    break;
                case DayOfWeek.Monday:
                    day = "Mon";
                    break;
                case DayOfWeek.Tuesday:
                    day = "Tue";
                    break;
                case DayOfWeek.Wednesday:
                    day = "Wed";
                    break;
                case DayOfWeek.Thursday:
                    day = "Thu";
                    break;
                case DayOfWeek.Friday:
                    day = "Fri";
                    break;
                case DayOfWeek.Saturday:
                    day = "Sat";
                    break;
            }

            string month = "Jan";
            switch (date.Month)
            {
                case 1:
                    month = "Jan";
                    break;
                case 2:
                    month = "Feb";
                    break;
                case 3:
                    month = "Mar";
                    break;
                case 4:
                    month = "Apr";
                    break;
                case 5:
                    month = "May";
                    break;
                case 6:
                    month = "Jun";
                    break;
                case 7:
                    month = "Jul";
                    break;
                case 8:
                    month = "Aug";
                    break;
                case 9:
                    month = "Sep";
                    break;
                case 10:
                    month = "Oct";
                    break;
                case 11:
                    month = "Nov";
                    break;
                case 12:
                    month = "Dec";
                    break;
            }

            // Day, hour, minute and second are zero-padded to two digits, so 5 becomes "05" and 12
            // stays "12". The year is written as-is.
            string dayOfMonth;
            if (date.Day < 10)
                dayOfMonth = string.Format("0{0}", date.Day);
            else
                dayOfMonth = string.Format("{0}", date.Day);

            string hour;
            if (date.Hour < 10)
                hour = string.Format("0{0}", date.Hour);
            else
                hour = string.Format("{0}", date.Hour);

            string minute;
            if (date.Minute < 10)
                minute = string.Format("0{0}", date.Minute);
            else
                minute = string.Format("{0}", date.Minute);

            string second;
            if (date.Second < 10)
                second = string.Format("0{0}", date.Second);
            else
                second = string.Format("{0}", date.Second);
            
            string timeZone = "GMT";

            string year = string.Format("{0}", date.Year);

            return string.Format("{0}, {1} {2} {3} {4}:{5}:{6} {7}", day, dayOfMonth, month,
                year, hour, minute, second, timeZone);
        }

        /// <summary>
        /// Checks a Basic Authorization value against the saved client username and password. It
        /// looks for "Basic" anywhere (case-insensitive), skips the first six characters as the
        /// scheme prefix, decodes base64 as ASCII and splits at the first colon. Any parse failure
        /// returns false rather than throwing.
        /// </summary>
        private static bool DoesAuthPass(string wholeAuthStr)
        {
            if (wholeAuthStr.IndexOf("Basic", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                string base64Str = wholeAuthStr.Substring(6).Trim();

                if (base64Str != null && base64Str.Length != 0)
                {
                    byte[] base64Bytes = null;
                    // An invalid base64 payload leaves base64Bytes null and falls through to
                    // false.
                    try { base64Bytes = Convert.FromBase64String(base64Str); } catch (FormatException) { }

                    if (base64Bytes != null)
                    {
                        string asciiStr = Encoding.ASCII.GetString(base64Bytes);
                        if (asciiStr != null)
                        {
                            int colonIndex = asciiStr.IndexOf(':');
                            // A colon is required with at least one character after it. "user:" is
                            // rejected, while ":pw" passes with an empty username, so an empty
                            // password can never match here.
                            if (colonIndex >= 0 && colonIndex < (asciiStr.Length - 1))
                            {
                                string username = null;
                                if (colonIndex > 0)
                                {
                                    username = asciiStr.Substring(0, colonIndex);
                                }
                                else
                                {
                                    username = "";
                                }
                                // The password is everything after the first colon, so it may
                                // itself contain colons.
                                string password = asciiStr.Substring(colonIndex + 1, asciiStr.Length - colonIndex - 1);

                                // Null settings are treated as empty strings, so an unset username
                                // matches only an empty username in the header.
                                string cusername = Properties.Settings.Default.ClientUsername;
                                if (cusername == null)
                                {
                                    cusername = "";
                                }
                                string cpassword = Properties.Settings.Default.Password;
                                if (cpassword == null)
                                {
                                    cpassword = "";
                                }

                                // Both parts are compared with ordinal, case-sensitive string
                                // equality.
                                if (cusername != username)
                                {
                                    return false;
                                }

                                if (cpassword != password)
                                {
                                    return false;
                                }

                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        public void RunServer()
        {
            // An already running instance disposes its old pipe first, releasing the port before a
            // new server tries to bind it.
            if (this.isRunning == true)
            {
                this.pipe.Dispose();
            }
            this.isRunning = true;
            // Listens on all local interfaces. The port must match the one given to the Bonjour
            // registration below.
            this.server = new DotNetServer(new IPEndPoint(IPAddress.Any, 8080));
            try
            {
                this.pipe = server.Start();
            }
            catch (Exception exc)
            {                
                MessageBox.Show("Could not start Awesome Files Connect because the port 8080 was not available.  Make sure that Awesome Files Connect is not already running and that other programs are not using that port.  Error Code = " + exc.ToString());
                AFCServer.b_programShouldExit = true;
            }
			// Runs once per request. The settings are read on every call, so a password change
			// applies to the next request. A null or empty password skips authentication entirely.
			this.server.Host(new OwinApplication(delegate(IDictionary<string, object> env, Action<string, IDictionary<string, IList<string>>, IEnumerable<object>> respond, Action<Exception> error)
			{
                string cusername = Properties.Settings.Default.ClientUsername;
                if (cusername == null)
                {
                    cusername = "";
                }
                string npassword = Properties.Settings.Default.Password;
                if (npassword == null)
                {
                    npassword = "";
                }
                if (npassword.Length > 0)
                {
                    bool authed = false;
                    // Only the first value of the Authorization header is checked.
                    IDictionary<string, IList<string>> reqHeaders = (IDictionary<string, IList<string>>)env["Owin.RequestHeaders"];
                    if (reqHeaders.ContainsKey("Authorization"))
                    {
                        string auth = reqHeaders["Authorization"][0];

                        authed = DoesAuthPass(auth);
                    }
                    if (authed == false)
                    {
                        // A 401 reply carrying WWW-Authenticate asks the client to retry with
                        // Basic credentials. The body is empty, which matches the Content-Length
                        // of 0.
                        Dictionary<string, IList<string>> headers = new Dictionary<string, IList<string>>() { 
                { "Server", new[]{ "AFConnect,1.000" } },
                { "Date", new[]{ AFCServer.httpFormattedDate(DateTime.Now) } },
                { "Content-Length", new[] { "0" } },
                { "WWW-Authenticate", new[] { "Basic realm=\"support@vendor.example\"" } }
            };
                        // A sequence holding one null element is the form this class uses for
                        // every empty body.
                        respond("401 Unauthorized", headers, new[] { (object)null });
                        return;
                    }
                }
				// The method name is matched case-sensitively. HEAD goes through the GET handler
				// with headOnly set, so both build the same headers.
				string method = env["Owin.RequestMethod"] as string;
				if (method == "GET")
				{
					HandleMethodGET(env, respond, error, false);
					return;
				}
				if (method == "HEAD")
				{
					HandleMethodGET(env, respond, error, true);
					return;
				}
				if (method == "PROPFIND")
				{
					HandleMethodPROPFIND(env, respond, error);
					return;
				}
				Console.Error.WriteLine("Unhandled method, {0}", method);
                // Any other method gets a 405 reply whose Allow header lists the three methods
                // handled above.
                respond("405 Method Not Allowed", new Dictionary<string, IList<string>>() {
                    { "Allow", new[] { "GET, HEAD, PROPFIND" } }, { "Content-Length", new[] { "0" } }, { "Server", new[]{ "AFConnect,1.000" } } }, new object[] { null });
			}));
            try
            {
                Console.Out.WriteLine("Attempting to start the Bonjour service...");
                // Advertises the service under the current Windows user name on port 8080. Success
                // arrives in ServiceRegistered and failure in OperationFailed. If Register throws,
                // the application exits after showing a message.
                this.m_registrar = m_service.Register(0, 0, Environment.UserName, "_http._tcp", null, null, 8080, null, this.m_eventManager);
            }
            catch
            {
                MessageBox.Show("Bonjour service is not available. Please insure that the latest Bonjour service is installed and running, viewable from the Control Panel. Then try again.", "Error");
                Application.Exit();
            }

        }

        /// <summary>
        /// Does nothing when not running. Otherwise it disposes the pipe to stop listening and
        /// drops the server, so the next RunServer builds a fresh one.
        /// </summary>
        public void StopServer()
        {
            if (this.isRunning == true)
            {
                this.isRunning = false;

                this.pipe.Dispose();
                this.pipe = null;
                this.server = null;
            }
        }

        /// <summary>
        /// Resolves the URI to an item in one of three ways. A URI ending in "aficonrequest" asks
        /// for the icon of the path before that suffix. The exact "/afbackgroundimage" asks for the
        /// desktop background. Anything else is a file path. A missing item gets 404, a directory
        /// gets an empty 200, and a file gets octet-stream with its size.
        /// </summary>
        public static void HandleMethodGET(IDictionary<string, object> env, Action<string,
            IDictionary<string, IList<string>>, IEnumerable<object>> respond, Action<Exception> error, bool headOnly)
        {
            IDictionary<string, IList<string>> reqHeaders = (IDictionary<string, IList<string>>)env["Owin.RequestHeaders"];
            g_requestUri = (string)env["Owin.RequestUri"];
            g_respond = respond;
            g_error = error;

            AFCFileItem requestedItem = null;

            if (g_requestUri.EndsWith("aficonrequest"))
            {
                // 13 is the length of "aficonrequest", so "/Docs/a.txtaficonrequest" becomes
                // "/Docs/a.txt".
                g_requestUri = g_requestUri.Substring(0, g_requestUri.Length - 13);
                string iconPath = unescapeTempClientFix(g_requestUri);
                AFCFileItem icon = IsPathWithinRoot(iconPath) ? AFCFileItem.GetItemByPath(iconPath) : null;
                if (icon == null)
                {
                    // A rejected or unknown path still gets the generic icon, so an icon request
                    // returns 404 only when GenericIcon itself returns null.
                    requestedItem = AFCIconManager.GenericIcon(null);
                }
                else
                {
                    requestedItem = icon.Icon;
                }
            }
            else if (g_requestUri == "/afbackgroundimage")
            {
                requestedItem = AFCFileItem.GetDesktopBG();
            }
            else
            {
                string itemPath = unescapeTempClientFix(g_requestUri);
                requestedItem = IsPathWithinRoot(itemPath) ? AFCFileItem.GetItemByPath(itemPath) : null;
            }
            if (requestedItem == null)
            {
                Console.Out.WriteLine("Could not find item for {0}", g_requestUri);
                Dictionary<string, IList<string>> headers = new Dictionary<string, IList<string>>() { 
                { "Server", new[]{ "AFConnect,1.000" } }
            };
                g_respond("404 Not Found", headers, new object[] { null });
                return;
            }

            // A directory answers 200 with no body. Listings are produced only through PROPFIND.
            if (requestedItem.IsDirectory)
            {
                Console.Out.WriteLine("Responding for a directory in GET...");
                g_respond("200 OK", new Dictionary<string, IList<string>>() {
                    { "Content-Length", new[] { "0" } }, { "Server", new[]{ "AFConnect,1.000" } } }, new object[] { null });
                return;
            }

            {
                Dictionary<string, IList<string>> headers = new Dictionary<string, IList<string>>() { 
                { "Content-Type", new[]{ "application/octet-stream" } },
                { "Content-Length", new[] { string.Format("{0}", requestedItem.FileSize) } },
                { "Connection", new[] { "keep-alive" } },
                { "Server", new[]{ "AFConnect,1.000" } },
                { "Date", new[]{ AFCServer.httpFormattedDate(DateTime.Now) } }
            };

                // HEAD sends the same headers as GET but replaces Content-Length with 0 and sends
                // no item.
                if (headOnly == true)
                {
                    headers["Content-Length"] = new[] { "0" };
                    g_respond("200 OK", headers, new object[] { null });
                    return;
                }

                lock (AFCServer.getResponseLock)
                {
                    // The item itself is passed as the body sequence, because AFCFileItem is used
                    // where an IEnumerable of object is expected.
                    g_respond("200 OK", headers, requestedItem);
                }
            }
        }

        /// <summary>
        /// Unescapes the path once for every slash it contains. "/a%2520b" has one slash and
        /// becomes "/a%20b". "/x/a%2520b" has two slashes and becomes "/x/a b". A pass over text
        /// with no % escapes leaves it unchanged.
        /// </summary>
        private static string unescapeTempClientFix(string path)
        {
            int numSlashes = 0;
            for (int i = 0; i < path.Length; i++)
            {
                if (path[i] == '/')
                    numSlashes++;
            }

            for (int i = 0; i < numSlashes; i++)
            {
                path = Uri.UnescapeDataString(path);
            }
            return path;
        }

        /// <summary>
        /// Splits on both slash kinds and rejects a segment containing ':', such as "C:". It also
        /// rejects a segment made only of dots and spaces that contains "..", such as ".." or " ...
        /// ". A single "." and names such as "a..b" pass.
        /// </summary>
        private static bool IsPathWithinRoot(string path)
        {
            foreach (string segment in path.Split('/', '\\'))
            {
                string trimmed = segment.Trim();
                if (segment.IndexOf(':') >= 0)
                    return false;
                if (trimmed.Contains("..") && trimmed.Trim('.', ' ').Length == 0)
                    return false;
            }
            return true;
        }

        public static void HandleMethodPROPFIND(IDictionary<string, object> env, Action<string,
            IDictionary<string, IList<string>>, IEnumerable<object>> respond, Action<Exception> error)
        {
            // The request's values stay with this request until its body has arrived, however
            // many other requests are answered meanwhile.
            IDictionary<string, IList<string>> headers = (IDictionary<string, IList<string>>)env["Owin.RequestHeaders"];
            string requestUri = (string)env["Owin.RequestUri"];
            // The depth defaults to "0" when the header is absent or has no values, so only the
            // requested item is described.
            string requestDepth = "0";

            if (headers.ContainsKey("Depth"))
            {
                IList<string> val = headers["Depth"];
                if (val.Count > 0)
                    requestDepth = val[0];
            }
            long reqBodyLen = 0;
            if (headers.ContainsKey("Content-Length"))
            {
                string str = headers["Content-Length"][0];
                // An unparsable Content-Length leaves reqBodyLen at 0 through TryParse, so the
                // body is treated as empty.
                long.TryParse(str, out reqBodyLen);
            }
            byte[] buffer = new byte[reqBodyLen];
            if (reqBodyLen > 0)
            {
                // The body is read through the OWIN callback. Its completion callback receives the
                // byte count, which becomes the parse length in propfindBodyDelegate.
                Action<byte[], int, int, Action<int>, Action<Exception>> bodyCallback = (Action<byte[], int, int, Action<int>, Action<Exception>>)env["Owin.RequestBody"];
                bodyCallback(buffer, 0, (int)reqBodyLen,
                    (int bytesWritten) => AFCServer.propfindBodyDelegate(buffer, bytesWritten, requestUri, requestDepth, respond, error),
                    (Exception exc) =>
                    {
                        Kayak.Extensions.WriteException(Console.Error, exc);
                        error(exc);
                    }
                    );
            }
            else
            {
                // With no body, the parser gets an empty buffer and a length of 0, and the reply
                // is built right away.
                AFCServer.propfindBodyDelegate(buffer, buffer.Length, requestUri, requestDepth, respond, error);
            }
        }

        /// <summary>
        /// Parses the requested property names from the body and collects the items to describe. It
        /// fills one value dictionary per item, keyed by relative Unix path, then serializes them
        /// and sends 207 Multi-Status. Any exception here is logged and passed to the error
        /// callback instead of a reply.
        /// </summary>
        private static void propfindBodyDelegate(byte[] buffer, int bytesWritten, string requestUri, string requestDepth, Action<string,
            IDictionary<string, IList<string>>, IEnumerable<object>> respond, Action<Exception> error)
        {
            try
            {
                string[] props = XMLPropfindParser.ParseXML(buffer, bytesWritten);
                List<AFCFileItem> fileList = new List<AFCFileItem>(80);
                string requestPath = unescapeTempClientFix(requestUri);
                AFCFileItem requestedItem = IsPathWithinRoot(requestPath) ? AFCFileItem.GetItemByPath(requestPath) : null;
                if (requestedItem == null)
                {
                    Console.Error.WriteLine("Could not find a root item!!!");
                    error(new Exception("Could not find a root item!!!"));
                    return;
                }
                // "0" must match exactly. Any value containing "1" adds the direct children, and
                // "infinity" also adds only direct children. "noroot" leaves out the requested
                // item, so "1,noroot" lists the children alone. Any other value yields an empty
                // list that still gets a 207 reply.
                if (requestDepth == "0")
                {
                    fileList.Add(requestedItem);
                }
                else if (requestDepth.Contains("1"))
                {
                    if (requestDepth.Contains("noroot") == false)
                        fileList.Add(requestedItem);
                    foreach (AFCFileItem child in requestedItem.Children)
                    {
                        fileList.Add(child);
                    }
                }
                else if (requestDepth.Contains("infinity"))
                {
                    if (requestDepth.Contains("noroot") == false)
                        fileList.Add(requestedItem);
                    foreach (AFCFileItem child in requestedItem.Children)
                    {
                        fileList.Add(child);
                    }
                }
                Dictionary<string, Dictionary<string, string>> items = new Dictionary<string, Dictionary<string, string>>();
                foreach (AFCFileItem item in fileList)
                {
                    Dictionary<string, string> dict = new Dictionary<string, string>();
                    // Only the properties named in the request are filled. If the parser returns
                    // no names, each item maps to an empty dictionary.
                    if (Array.IndexOf(props, "D:displayname") >= 0)
                        dict["D:displayname"] = item.Filename;

                    if (Array.IndexOf(props, "D:getcontentlength") >= 0)
                        dict["D:getcontentlength"] = string.Format("{0}", item.FileSize);

                    if (Array.IndexOf(props, "D:getcontenttype") >= 0)
                        dict["D:getcontenttype"] = item.ContentType;

                    if (Array.IndexOf(props, "D:getcreationdate") >= 0)
                        dict["D:getcreationdate"] = httpFormattedDate(item.CreationDate);

                    if (Array.IndexOf(props, "D:getlastmodified") >= 0)
                        dict["D:getlastmodified"] = httpFormattedDate(item.LastModified);

                    // Lock discovery is always reported as empty.
                    if (Array.IndexOf(props, "D:lockdiscovery") >= 0)
                        dict["D:lockdiscovery"] = "";

                    if (Array.IndexOf(props, "D:quota-available-bytes") >= 0)
                        dict["D:quota-available-bytes"] = string.Format("{0}", item.DriveAvailableSpace);

                    if (Array.IndexOf(props, "D:quota-used-bytes") >= 0)
                        dict["D:quota-used-bytes"] = string.Format("{0}", item.DriveUsedSpace);

                    // Directories get a collection element and files get an empty resourcetype
                    // element, both as raw XML text.
                    if (Array.IndexOf(props, "D:resourcetype") >= 0)
                        if (item.IsDirectory)
                            dict["D:resourcetype"] = "<D:collection/>";
                        else
                            dict["D:resourcetype"] = "<D:resourcetype/>";

                    // Keyed by relative Unix path, so a later item with the same path replaces an
                    // earlier one.
                    items[item.RelativeUnixPath] = dict;
                }

                object[] objArray = new object[1];

                // Content-Length is taken from the serialized bytes, so it matches the body
                // exactly.
                byte[] objResponse = XMLPropfindParser.BuildPropfindResponse(items);
                objArray[0] = objResponse;

                Dictionary<string, IList<string>> headers = new Dictionary<string, IList<string>>()
                {
                    { "Content-Type", new[]{ "text/plain" } },
                    { "Content-Length", new[] { string.Format("{0}", objResponse.Length) } },
                    { "Server", new[]{ "AFConnect,1.000" } },
                    { "Date", new[]{ AFCServer.httpFormattedDate(DateTime.Now) } },
                    { "Last-Modified", new[]{ AFCServer.httpFormattedDate(requestedItem.LastModified) } },
                };

                respond("207 Multi-Status", headers, objArray);
            }
            catch (Exception exc)
            {
                Console.Error.WriteLine("Caught an exception while trying to respond to a PROPFIND");
                Kayak.Extensions.WriteException(Console.Error, exc);
                error(exc);
            }
        }

        /// <summary>
        /// Once registration succeeds, this starts browsing the same service type. Browse results
        /// are only logged, in ServiceFound and ServiceLost.
        /// </summary>
        public void ServiceRegistered(DNSSDService service, DNSSDFlags flags, string name, string regType, string domain)
        {
            m_name = name;
            Console.Out.WriteLine("Registration success!! name={0}", name);
            try
            {
                this.m_browser = m_service.Browse(0, 0, "_http._tcp", null, m_eventManager);
            }
            catch
            {
                MessageBox.Show("Browse Failed", "Error");
                Application.Exit();
            }
        }

        public void ServiceFound(DNSSDService sref, DNSSDFlags flags, uint ifIndex, string serviceName, string regType, string domain)
        {
            Console.Out.WriteLine("ServiceFound, name={0}, regType={1}, domain={2}", serviceName, regType, domain);
        }

        public void ServiceLost(DNSSDService sref, DNSSDFlags flags, uint ifIndex, string serviceName, string regType, string domain)
        {
            Console.Out.WriteLine("ServiceLost");
        }

        /// <summary>
        /// Stops the resolve operation and clears the field after logging the result.
        /// </summary>
        public void ServiceResolved(DNSSDService sref, DNSSDFlags flags, uint ifIndex, String fullName, string hostName, UInt16 port, TXTRecord txtRecord)
        {
            Console.Out.WriteLine("ServiceResolved, fullName={0}, hostName={1}", fullName, hostName);
            m_resolver.Stop();
            m_resolver = null;
        }

        public void QueryAnswered(DNSSDService service, DNSSDFlags flags, uint ifIndex, string fullName, DNSSDRRType rrtype, DNSSDRRClass rrclass, object rdata, uint ttl)
        {
            Console.Out.WriteLine("QueryAnswered");
            m_resolver.Stop();
            m_resolver = null;
        }

        /// <summary>
        /// Any failed Bonjour operation is reported in a message box. The HTTP listener keeps
        /// running and nothing is retried.
        /// </summary>
        public void OperationFailed(DNSSDService service, DNSSDError error)
        {
            MessageBox.Show("Operation returned an error code " + error, "Error");
        }
    }
}
