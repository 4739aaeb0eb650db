// Stand-in for the Bonjour service's TXTRecord: AFConnectPC registers no TXT data.
namespace Bonjour
{
    public class TXTRecord
    {
    }
}
