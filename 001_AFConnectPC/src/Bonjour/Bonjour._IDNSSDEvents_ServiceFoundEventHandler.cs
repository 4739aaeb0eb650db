namespace Bonjour
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// Raised by the Bonjour COM object when a browse finds a service of the type it looks for.
	/// </summary>
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour._IDNSSDEvents_ServiceFoundEventHandler")]
	public delegate void _IDNSSDEvents_ServiceFoundEventHandler([In][MarshalAs(UnmanagedType.Interface)] DNSSDService browser, [In] DNSSDFlags flags, [In] uint ifIndex, [In][MarshalAs(UnmanagedType.BStr)] string serviceName, [In][MarshalAs(UnmanagedType.BStr)] string regtype, [In][MarshalAs(UnmanagedType.BStr)] string domain);
}
