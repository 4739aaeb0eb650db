namespace Bonjour
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Flags
	/// </summary>
	[Guid("4085DD59-D0E1-4EFE-B6EE-DDBF7631B9C0")]
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour.DNSSDFlags")]
	public enum DNSSDFlags : int
	{

		/// <summary>
		/// Indicates that there are additional results for the query
		/// </summary>
		kDNSSDFlagsMoreComing			= 0x1,
		/// <summary>
		/// Default behaviour.
		/// </summary>
		kDNSSDFlagsDefault				= 0x4,
		/// <summary>
		/// Flag indicating that the registered service should not be
		/// renamed automatically if a name conflict occurs.
		/// </summary>
		kDNSSDFlagsNoAutoRename			= 0x8,
		/// <summary>
		/// Flag indicating that multiple services can be registered to the
		/// same name.
		/// </summary>
		kDNSSDFlagsShared				= 0x10,
		/// <summary>
		/// Flag indicating that the service name must be unique on the network.
		/// </summary>
		kDNSSDFlagsUnique				= 0x20,
		/// <summary>
		/// Flag indicating that the domain is a browse domain.
		/// </summary>
		kDNSSDFlagsBrowseDomains		= 0x40,
		/// <summary>
		/// Flag indicating that the domain is a registration domain.
		/// </summary>
		kDNSSDFlagsRegistrationDomains	= 0x80,
		/// <summary>
		/// Flag for specifying the mode of a query - whether or not the query
		/// is one-shot or long-lived
		/// </summary>
		kDNSSDFlagsLongLivedQuery		= 0x100,
		/// <summary>
		/// Flag indicating that we should allow remote queries to be answered.
		/// </summary>
		kDNSSDFlagsAllowRemoteQuery		= 0x200,
		/// <summary>
		/// Force multicast.
		/// </summary>
		kDNSSDFlagsForceMulticast		= 0x400,
		/// <summary>
		/// Force.
		/// </summary>
		kDNSSDFlagsForce				= 0x800,
		/// <summary>
		/// Return intermediate results.
		/// </summary>
		kDNSSDFlagsReturnIntermediates	= 0x1000,
		/// <summary>
		/// Non-browsable.
		/// </summary>
		kDNSSDFlagsNonBrowsable			= 0x2000,
	}
}
