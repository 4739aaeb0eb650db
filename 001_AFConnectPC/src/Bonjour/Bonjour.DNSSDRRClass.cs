namespace Bonjour
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Class (DNSSD_API)
	/// </summary>
	[Guid("72BF3EC3-19BC-47E5-8D95-3B73FF37D893")]
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour.DNSSDRRClass")]
	public enum DNSSDRRClass : int
	{
		/// <summary>
		/// General IN class
		/// </summary>
		kDNSSDClass_IN				= 1
	}
}
