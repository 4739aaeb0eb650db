namespace Bonjour
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// Raised by the Bonjour COM object when a service registration succeeds, with the name it was
	/// registered under.
	/// </summary>
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour._IDNSSDEvents_ServiceRegisteredEventHandler")]
	public delegate void _IDNSSDEvents_ServiceRegisteredEventHandler([In][MarshalAs(UnmanagedType.Interface)] DNSSDService service, [In] DNSSDFlags flags, [In][MarshalAs(UnmanagedType.BStr)] string name, [In][MarshalAs(UnmanagedType.BStr)] string regtype, [In][MarshalAs(UnmanagedType.BStr)] string domain);
}
