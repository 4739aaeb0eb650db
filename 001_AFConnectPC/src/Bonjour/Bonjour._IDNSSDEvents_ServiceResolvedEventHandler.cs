namespace Bonjour
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// Raised by the Bonjour COM object when a service is resolved to its host, port and TXT
	/// record.
	/// </summary>
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour._IDNSSDEvents_ServiceResolvedEventHandler")]
	public delegate void _IDNSSDEvents_ServiceResolvedEventHandler([In][MarshalAs(UnmanagedType.Interface)] DNSSDService service, [In] DNSSDFlags flags, [In] uint ifIndex, [In][MarshalAs(UnmanagedType.BStr)] string fullname, [In][MarshalAs(UnmanagedType.BStr)] string hostname, [In] ushort port, [In][MarshalAs(UnmanagedType.Interface)] TXTRecord record);
}
