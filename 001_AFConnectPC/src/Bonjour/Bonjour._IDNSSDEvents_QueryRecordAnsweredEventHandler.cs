/*
 * Declares the callback for an answered record query, which receives the service, flags, interface
 * index, full name, record type and class, record data and ttl.
 */
namespace Bonjour
{
	using System.Runtime.InteropServices;

	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour._IDNSSDEvents_QueryRecordAnsweredEventHandler")]
	public delegate void _IDNSSDEvents_QueryRecordAnsweredEventHandler([In] [MarshalAs(UnmanagedType.Interface)] DNSSDService service, [In] DNSSDFlags flags, [In] uint ifIndex, [In] [MarshalAs(UnmanagedType.BStr)] string fullname, [In] DNSSDRRType rrtype, [In] DNSSDRRClass rrclass, [In] [MarshalAs(UnmanagedType.Struct)] object rdata, [In] uint ttl);
}
