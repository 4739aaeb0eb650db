namespace Bonjour
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Error Codes (DNSSD_API)
	/// </summary>
	[Guid("3B0059E7-5297-4301-9AAB-1522F31EC8A7")]
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour.DNSSDError")]
	public enum DNSSDError : int
	{
		/// <summary>
		/// No error
		/// </summary>
		kDNSSDError_NoError                = 0,

		/// <summary>
		/// Unknown error
		/// </summary>
		kDNSSDError_Unknown                = -65537, // 0xFFFEFFFF

		/// <summary>
		/// Name not found
		/// </summary>
		kDNSSDError_NoSuchName             = -65538, // 0xFFFEFFFE

		/// <summary>
		/// Memory allocation failure
		/// </summary>
		kDNSSDError_NoMemory               = -65539, // 0xFFFEFFFD

		/// <summary>
		/// Bad parameter
		/// </summary>
		kDNSSDError_BadParam               = -65540, // 0xFFFEFFFC

		/// <summary>
		/// Bad DNSServiceRef
		/// </summary>
		kDNSSDError_BadReference           = -65541, // 0xFFFEFFFB

		/// <summary>
		/// Bad DNSSService state
		/// </summary>
		kDNSSDError_BadState = -65542, // 0xFFFEFFFA

		/// <summary>
		/// Bad flags
		/// </summary>
		kDNSSDError_BadFlags = -65543, // 0xFFFEFFF9

		/// <summary>
		/// Unsupported
		/// </summary>
		kDNSSDError_Unsupported = -65544, // 0xFFFEFFF8

		/// <summary>
		/// Not initialized
		/// </summary>
		kDNSSDError_NotInitialized = -65545, // 0xFFFEFFF7

		/// <summary>
		/// Already registered
		/// </summary>
		kDNSSDError_AlreadyRegistered = -65547, // 0xFFFEFFF5

		/// <summary>
		/// Name conflict
		/// </summary>
		kDNSSDError_NameConflict = -65548, // 0xFFFEFFF4

		/// <summary>
		/// Invalid
		/// </summary>
		kDNSSDError_Invalid = -65549, // 0xFFFEFFF3

		/// <summary>
		/// Firewall
		/// </summary>
		kDNSSDError_Firewall = -65550, // 0xFFFEFFF2

		/// <summary>
		/// Incompatible
		/// </summary>
		kDNSSDError_Incompatible = -65551, // 0xFFFEFFF1

		/// <summary>
		/// Bad interface index
		/// </summary>
		kDNSSDError_BadInterfaceIndex = -65552, // 0xFFFEFFF0

		/// <summary>
		/// Refused
		/// </summary>
		kDNSSDError_Refused = -65553, // 0xFFFEFFEF

		/// <summary>
		/// No such record
		/// </summary>
		kDNSSDError_NoSuchRecord = -65554, // 0xFFFEFFEE

		/// <summary>
		/// No auth
		/// </summary>
		kDNSSDError_NoAuth = -65555, // 0xFFFEFFED

		/// <summary>
		/// NO such key
		/// </summary>
		kDNSSDError_NoSuchKey = -65556, // 0xFFFEFFEC

		/// <summary>
		/// NAT traversal
		/// </summary>
		kDNSSDError_NATTraversal = -65557, // 0xFFFEFFEB

		/// <summary>
		/// Double NAT
		/// </summary>
		kDNSSDError_DoubleNAT = -65558, // 0xFFFEFFEA

		/// <summary>
		/// Bad time
		/// </summary>
		kDNSSDError_BadTime = -65559, // 0xFFFEFFE9

		/// <summary>
		/// Bad signature
		/// </summary>
		kDNSSDError_BadSig = -65560, // 0xFFFEFFE8

		/// <summary>
		/// Bad key
		/// </summary>
		kDNSSDError_BadKey = -65561, // 0xFFFEFFE7

		/// <summary>
		/// Transient
		/// </summary>
		kDNSSDError_Transient = -65562, // 0xFFFEFFE6

		/// <summary>
		/// Service not running
		/// </summary>
		kDNSSDError_ServiceNotRunning = -65563, // 0xFFFEFFE5

		/// <summary>
		/// Not Supported by NAT-Port Mapping
		/// </summary>
		kDNSSDError_NATPortMappingUnsupported = -65564, // 0xFFFEFFE4

		/// <summary>
		/// NAT-Port Mapping disabled
		/// </summary>
		kDNSSDError_NATPortMappingDisabled = -65565, // 0xFFFEFFE3

		/// <summary>
		/// No router detected
		/// </summary>
		kDNSSDError_NoRouter = -65566, // 0xFFFEFFE2

		/// <summary>
		/// Polling mode
		/// </summary>
		kDNSSDError_PollingMode = -65567, // 0xFFFEFFE1
	}
}
