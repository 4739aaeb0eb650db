using System;
using System.Collections.Generic;
using System.Text;

namespace AFConnectPC
{
    class XMLPropfindParser
    {
        // The possible props that can be requested in a PROPFIND request
        // I'm only interested in these props because I'll be defaulting to a text/html type of reply
        public const string GetLastModified = "D:getlastmodified";
        public const string GetCreationDate = "D:getcreationdate";
        public const string GetContentLength = "D:getcontentlength";
        public const string GetContentType = "D:getcontenttype";
        public const string ResourceType = "D:resourcetype";
        public const string AllProps = "D:allprop";
        public const string AllNames = "D:allnames";
        public const string DisplayName = "D:displayname";
        public const string LockScope = "D:lockscope";
        public const string LockType = "D:locktype";
        public const string LockDiscovery = "D:lockdiscovery";
        public const string QuotaAvailableBytes = "D:quota-available-bytes";
        public const string QuotaUsedBytes = "D:quota-used-bytes";
        public const string GetETag = "D:getetag";

        public static string[] ParseXML(byte[] xmlData, int count)
        {
            var s = System.Text.Encoding.ASCII.GetString(xmlData, 0, count);
            return XMLPropfindParser.ParseXML(s);
        }

        // I know it's not going to be completely accurate to do string search because it could include other namespaces
        // But I'll risk it for simplicity
        public static string[] ParseXML(string xmlString)
        {
            var l = new List<string>(12);
            bool allProps = false;
            // First parse the allprops part
            if (xmlString.Contains(XMLPropfindParser.AllProps))
            {
                allProps = true;
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.GetLastModified)) {
                l.Add(GetLastModified);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.GetCreationDate)) {
                l.Add(GetCreationDate);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.GetContentLength)) {
                l.Add(GetContentLength);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.GetContentType)) {
                l.Add(GetContentType);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.ResourceType))
            {
                l.Add(ResourceType);
            }
            if (xmlString.Contains(XMLPropfindParser.AllNames)) {
                l.Add(AllNames);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.DisplayName)) {
                l.Add(DisplayName);
            }
            if (xmlString.Contains(XMLPropfindParser.LockScope)) {
                l.Add(LockScope);
            }
            if (xmlString.Contains(XMLPropfindParser.LockType)) {
                l.Add(LockType);
            }
            if (allProps || xmlString.Contains(XMLPropfindParser.LockDiscovery)) {
                l.Add(LockDiscovery);
            }
            if (xmlString.Contains(XMLPropfindParser.QuotaAvailableBytes)) {
                l.Add(QuotaAvailableBytes);
            }
            if (xmlString.Contains(XMLPropfindParser.QuotaUsedBytes)) {
                l.Add(QuotaUsedBytes);
            }
            if (xmlString.Contains(XMLPropfindParser.GetETag)) {
                l.Add(GetETag);
            }

            // Just in case, we didn't get any values, then we send back the entire list
            if (l.Count == 0) {
                l.Add(GetLastModified);
                l.Add(GetCreationDate);
                l.Add(GetContentLength);
                l.Add(GetContentType);
                l.Add(ResourceType);
                l.Add(AllNames);
                l.Add(DisplayName);
                l.Add(LockScope);
                l.Add(LockType);
                l.Add(LockDiscovery);
                l.Add(QuotaAvailableBytes);
                l.Add(QuotaUsedBytes);
                l.Add(GetETag);
            }

            return l.ToArray();
        }

        public static byte[] BuildPropfindResponse(Dictionary<string, Dictionary<string, string>> allPathProps)
        {
            var sb = new StringBuilder(8192);
            sb.Append("<?xml version=\"1.0\" encoding=\"utf-8\" ?>\n");
            sb.Append("<D:multistatus xmlns:D=\"DAV:\">");
            
            // For each path, output a response block
            foreach (var key in allPathProps.Keys)
            {
                sb.Append("<D:response>\n");
                sb.AppendFormat("<D:href>{0}</D:href>\n", key);
                sb.Append("<D:propstat>\n");
                sb.Append("<D:prop>\n");

                var p = allPathProps[key];
                // Add in each of the props
                foreach (string k in p.Keys)
                {
                    var val = p[k];
                    sb.AppendFormat("<{0}>{1}</{0}>\n", k, val);
                }

                sb.Append("</D:prop>\n");
                sb.Append("<D:status>HTTP/1.1 200 OK</D:status>\n");
                sb.Append("</D:propstat>\n");
                sb.Append("</D:response>\n");
            }

            sb.Append("</D:multistatus>\n");

            // Couldn't work out why the response wasn't working, it was usually around any files with the char %
            // So, here's a hack to make sure I catch any that happen.
            var s = sb.ToString();
            if (s.Contains("%"))
            {
                Console.Out.WriteLine("WARNING: found a % in the xml: {0}", s);
            }
            return System.Text.Encoding.UTF8.GetBytes(sb.ToString());
        }
        
    }
}
