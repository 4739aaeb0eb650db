// Stand-in for the Bonjour service's DNSSDEventManager: carries the events of the in-process
// DNSSDService stand-in.
namespace Bonjour
{
    /// <summary>
    /// Holds the handlers that one caller passes to Register or Browse; DNSSDService raises them
    /// through the internal Raise methods synchronously, on the thread of the call that set them
    /// off, and with no lock held.
    /// </summary>
    public class DNSSDEventManager
    {
        public event _IDNSSDEvents_ServiceRegisteredEventHandler ServiceRegistered;
        public event _IDNSSDEvents_ServiceFoundEventHandler ServiceFound;
        public event _IDNSSDEvents_ServiceLostEventHandler ServiceLost;
        public event _IDNSSDEvents_ServiceResolvedEventHandler ServiceResolved;
        public event _IDNSSDEvents_QueryRecordAnsweredEventHandler QueryRecordAnswered;
        public event _IDNSSDEvents_OperationFailedEventHandler OperationFailed;

        internal void RaiseServiceRegistered(DNSSDService service, DNSSDFlags flags, string name, string regType, string domain)
        {
            // With no handler attached the event is simply dropped, so a caller must subscribe
            // before calling Register or Browse or it misses what was raised during that call.
            if (ServiceRegistered != null)
                ServiceRegistered(service, flags, name, regType, domain);
        }

        internal void RaiseServiceFound(DNSSDService browser, DNSSDFlags flags, uint ifIndex, string name, string regType, string domain)
        {
            if (ServiceFound != null)
                ServiceFound(browser, flags, ifIndex, name, regType, domain);
        }

        internal void RaiseServiceLost(DNSSDService browser, DNSSDFlags flags, uint ifIndex, string name, string regType, string domain)
        {
            if (ServiceLost != null)
                ServiceLost(browser, flags, ifIndex, name, regType, domain);
        }

        /// <summary>
        /// Raised by Register when the registration type is rejected; that registration is never
        /// added to the active list.
        /// </summary>
        internal void RaiseOperationFailed(DNSSDService service, DNSSDError error)
        {
            if (OperationFailed != null)
                OperationFailed(service, error);
        }
    }
}
