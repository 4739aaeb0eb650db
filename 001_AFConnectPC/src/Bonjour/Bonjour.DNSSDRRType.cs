namespace Bonjour
{
	using System;
	using System.Runtime.InteropServices;
	/// <summary>
	/// RRType (DNSSD_API)
	/// </summary>
	[Guid("08E362DF-5468-4C9A-AC66-FD4747B917BD")]
	[TypeIdentifier("18fbed6d-f2b7-4ec8-a4a4-46282e635308", "Bonjour.DNSSDRRType")]
	public enum DNSSDRRType : int
	{
		/// <summary>
		/// Host address.
		/// </summary>
		kDNSSDType_A				= 0x1,

		/// <summary>
		/// Authoritative server
		/// </summary>
		kDNSSDType_NS				= 0x2,

		/// <summary>
		/// Mail destination (Obsolete - use MX)
		/// </summary>
		kDNSSDType_MD				= 0x3,

		/// <summary>
		/// Mail forwarder (Obsolete - use MX)
		/// </summary>
		kDNSSDType_MF				= 0x4,

		/// <summary>
		/// Canonical name (alias)
		/// </summary>
		kDNSSDType_CNAME			= 0x5,

		/// <summary>
		/// Start of Authority
		/// </summary>
		kDNSSDType_SOA				= 0x6,

		/// <summary>
		/// Mailbox domain name (EXPERIMENTAL)
		///	</summary>
		kDNSSDType_MB				= 0x7,

		/// <summary>
		/// Mail group member (EXPERIMENTAL)
		/// </summary>
		kDNSSDType_MG				= 0x8,

		/// <summary>
		/// Mail rename name (EXPERIMENTAL)
		/// </summary>
		kDNSSDType_MR				= 0x9,

		/// <summary>
		/// Null RR (EXPERIMENTAL)
		/// </summary>
		kDNSSDType_NULL				= 0xA,

		/// <summary>
		/// Well-known service
		/// </summary>
		kDNSSDType_WKS				= 0xB,

		/// <summary>
		/// Domain name pointer
		/// </summary>
		kDNSSDType_PTR				= 0xC,

		/// <summary>
		/// Host information
		/// </summary>
		kDNSSDType_HINFO			= 0xD,

		/// <summary>
		/// Mailbox or mail list information
		/// </summary>
		kDNSSDType_MINFO			= 0xE,

		/// <summary>
		/// Mail exchanger
		/// </summary>
		kDNSSDType_MX				= 0xF,

		/// <summary>
		/// Arbitrary text string
		/// </summary>
		kDNSSDType_TXT				= 0x10,

		/// <summary>
		/// for Responsible Person
		/// </summary>
		kDNSSDType_RP				= 0x11,

		/// <summary>
		/// for AFS Data Base location
		/// </summary>
		kDNSSDType_AFSDB			= 0x12,

		/// <summary>
		/// for X.25 PSDN address
		/// </summary>
		kDNSSDType_X25				= 0x13,

		/// <summary>
		/// for ISDN address
		/// </summary>
		kDNSSDType_ISDN				= 0x14,

		/// <summary>
		/// for Route Through
		/// </summary>
		kDNSSDType_RT				= 0x15,

		/// <summary>
		/// for NSAP address, NSAP style A record
		/// </summary>
		kDNSSDType_NSAP				= 0x16,

		/// <summary>
		/// for domain name pointer, NSAP style
		/// </summary>
		kDNSSDType_NSAP_PTR			= 0x17,

		/// <summary>
		/// for security signature
		/// </summary>
		kDNSSDType_SIG				= 0x18,

		/// <summary>
		/// for security key
		/// </summary>
		kDNSSDType_KEY				= 0x19,

		/// <summary>
		/// X.400 mail mapping information
		/// </summary>
		kDNSSDType_PX				= 0x1A,

		/// <summary>
		/// Obsolete Geographical Position
		/// </summary>
		kDNSSDType_GPOS				= 0x1B,

		/// <summary>
		/// IPv6 Address
		/// </summary>
		kDNSSDType_AAAA				= 0x1C,

		/// <summary>
		/// Location Information
		/// </summary>
		kDNSSDType_LOC				= 0x1D,

		/// <summary>
		/// Obsolete - replaced by NSEC
		/// </summary>
		kDNSSDType_NXT				= 0x1E,

		/// <summary>
		/// Endpoint identifier
		/// </summary>
		kDNSSDType_EID				= 0x1F,

		/// <summary>
		/// Nimrod locator
		/// </summary>
		kDNSSDType_NIMLOC			= 0x20,

		/// <summary>
		/// Server selection
		/// </summary>
		kDNSSDType_SRV				= 0x21,

		/// <summary>
		/// ATM Address
		/// </summary>
		kDNSSDType_ATMA				= 0x22,

		/// <summary>
		/// Naming authority pointer
		/// </summary>
		kDNSSDType_NAPTR			= 0x23,

		/// <summary>
		/// Key Exchanger
		/// </summary>
		kDNSSDType_KX				= 0x24,

		/// <summary>
		/// Certification Record
		/// </summary>
		kDNSSDType_CERT				= 0x25,

		/// <summary>
		///Obsolete - use AAAA 
		/// </summary>
		kDNSSDType_A6				= 0x26,

		/// <summary>
		/// Non-terminal DNAME (for IPv6)
		/// </summary>
		kDNSSDType_DNAME			= 0x27,

		/// <summary>
		/// Kitchen sink (experimental)
		/// </summary>
		kDNSSDType_SINK				= 0x28,

		/// <summary>
		/// EDNS0 option (meta-RR)
		/// </summary>
		kDNSSDType_OPT				= 0x29,

		/// <summary>
		/// Address prefix list (RFC 3123)
		/// </summary>
		kDNSSDType_APL				= 0x2A,

		/// <summary>
		/// Delegation Signer (RFC 3658)
		/// </summary>
		kDNSSDType_DS				= 0x2B,

		/// <summary>
		/// SSH Key Fingerprint (Do not reuse "kDNSSDType_SSH")
		/// </summary>
		kDNSSDType_SSHFP			= 0x2C,

		/// <summary>
		///  RFC 4025 IPsec Key
		/// </summary>
		kDNSSDType_IPSECKEY			= 0x2D,

		/// <summary>
		/// DNSSEC resouce record digital signature
		/// </summary>
		kDNSSDType_RRSIG			= 0x2E,

		/// <summary>
		/// DNSSEC resource record next missing record
		/// </summary>
		kDNSSDType_NSEC				= 0x2F,

		/// <summary>
		/// DNSSEC public key
		/// </summary>
		kDNSSDType_DNSKEY			= 0x30,

		/// <summary>
		/// DHCID
		/// </summary>
		kDNSSDType_DHCID			= 0x31,

		/// <summary>
		/// Next SECure hash version 3
		/// </summary>
		kDNSSDType_NSEC3			= 0x32,

		/// <summary>
		/// NSEC3 parameters for the NSEC3 hash
		/// </summary>
		kDNSSDType_NSEC3PARAM		= 0x33,

		/// <summary>
		/// Host Identity Protocol
		/// </summary>
		kDNSSDType_HIP				= 0x37,

		/// <summary>
		/// Sender Policy Framework for E-Mail
		/// </summary>
		kDNSSDType_SPF				= 0x63,

		/// <summary>
		/// IANA-Reserved
		/// </summary>
		kDNSSDType_UINFO			= 0x64,

		/// <summary>
		/// IANA-Reserved
		/// </summary>
		kDNSSDType_UID				= 0x65,

		/// <summary>
		/// IANA-Reserved
		/// </summary>
		kDNSSDType_GID				= 0x66,

		/// <summary>
		/// IANA-Reserved
		/// </summary>
		kDNSSDType_UNSPEC			= 0x67,

		/// <summary>
		/// Transaction key (RFC 2930)
		/// </summary>
		kDNSSDType_TKEY				= 0xF9,

		/// <summary>
		/// Transaction signature
		/// </summary>
		kDNSSDType_TSIG				= 0xFA,

		/// <summary>
		/// Incremental zone transfer
		/// </summary>
		kDNSSDType_IXFR				= 0xFB,

		/// <summary>
		/// Zone transfer
		/// </summary>
		kDNSSDType_AXFR				= 0xFC,

		/// <summary>
		/// Mailbox-related records
		/// </summary>
		kDNSSDType_MAILB			= 0xFD,

		/// <summary>
		/// Mail agent RRs (Obsolete - see MX)
		/// </summary>
		kDNSSDType_MAILA			= 0xFE,

		/// <summary>
		/// Wildcard match (QTYPE only)
		/// </summary>
		kDNSSDType_ANY				= 0xFF
	}
}
