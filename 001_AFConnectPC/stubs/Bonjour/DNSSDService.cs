// Stand-in for the Bonjour service's DNSSDService, a system service that this machine lacks:
// registrations and browses are kept in this process, and each browse hears of the services of
// its type that are registered here.
namespace Bonjour
{
    using System.Collections.Generic;
    using System.Text.RegularExpressions;

    /// <summary>
    /// The caller's instance acts as a factory: each Register or Browse returns a new instance that
    /// is the handle for that registration or browse, and its Stop ends it.
    /// </summary>
    public class DNSSDService
    {
        /// <summary>
        /// Every registration and browse still running in the process, shared by all instances;
        /// every access to it is under a lock on the list itself.
        /// </summary>
        private static readonly List<DNSSDService> g_active = new List<DNSSDService>();

        private bool m_isBrowse;
        private string m_name;
        private string m_regType;
        private string m_domain;
        private DNSSDEventManager m_eventManager;

        public DNSSDService Register(DNSSDFlags flags, uint ifIndex, string name, string regType, string domain, string host, ushort port, TXTRecord record, DNSSDEventManager eventManager)
        {
            // A null domain becomes "local." so found and lost events carry a concrete domain;
            // browses keep the domain as given and match on type alone.
            var registration = new DNSSDService() { m_name = name, m_regType = regType, m_domain = domain ?? "local.", m_eventManager = eventManager };
            // One underscore label, then _tcp or _udp: "_http._tcp" passes, while "http._tcp",
            // "_http._tcp." and "_a.b._tcp" fail and only OperationFailed is raised.
            if (regType == null || !Regex.IsMatch(regType, @"^_[^._]+\._(tcp|udp)$"))
            {
                eventManager.RaiseOperationFailed(registration, DNSSDError.kDNSSDError_BadParam);
                return registration;
            }
            // Collecting browses and adding the registration happen in one locked step, so a
            // browse started at the same time either finds this registration in its own Add or is
            // in this list, exactly one of the two.
            List<DNSSDService> browsers = Add(registration, true);
            eventManager.RaiseServiceRegistered(registration, flags, name, regType, registration.m_domain);
            foreach (DNSSDService browser in browsers)
                browser.m_eventManager.RaiseServiceFound(browser, 0, ifIndex, name, regType, registration.m_domain);
            return registration;
        }

        public DNSSDService Browse(DNSSDFlags flags, uint ifIndex, string regType, string domain, DNSSDEventManager eventManager)
        {
            var browser = new DNSSDService() { m_isBrowse = true, m_regType = regType, m_domain = domain, m_eventManager = eventManager };
            // The new browse hears of every matching registration already active, one ServiceFound
            // each, before Browse returns.
            foreach (DNSSDService registration in Add(browser, false))
                eventManager.RaiseServiceFound(browser, 0, ifIndex, registration.m_name, regType, registration.m_domain);
            return browser;
        }

        public void Stop()
        {
            List<DNSSDService> browsers;
            lock (g_active)
            {
                // Stopping twice, stopping the factory instance or stopping a failed registration
                // finds nothing to remove and raises nothing; stopping a browse removes it without
                // events.
                if (!g_active.Remove(this) || m_isBrowse)
                    return;
                browsers = Matching(true);
            }
            // Lost events go to the browses that matched at the moment of removal, with flags and
            // interface index 0.
            foreach (DNSSDService browser in browsers)
                browser.m_eventManager.RaiseServiceLost(browser, 0, 0, m_name, m_regType, m_domain);
        }

        // Adds the service and returns the active ones of its type on the other side: the browses
        // or the registrations.
        private List<DNSSDService> Add(DNSSDService service, bool browses)
        {
            lock (g_active)
            {
                List<DNSSDService> others = service.Matching(browses);
                g_active.Add(service);
                return others;
            }
        }

        private List<DNSSDService> Matching(bool browses)
        {
            // Caller must hold the g_active lock. Types compare by ordinal equality, so
            // "_http._tcp" and "_HTTP._tcp" do not match.
            return g_active.FindAll(s => s.m_isBrowse == browses && s.m_regType == m_regType);
        }
    }
}
