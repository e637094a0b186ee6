// Stand-in for the COM class NetPolicy of ACSvIntf, which reads and grants an account's rights in
// Windows' local security policy (LSA), such as SeServiceLogonRight. There is no such policy here:
// any account of this machine may run a service (under mono-service), so every right asked for is
// held and there is nothing to grant.
namespace ACSvIntf
{
    public class NetPolicyClass
    {
        public bool QueryAccountRight(string strServer, string strAccount, string strRight)
        {
            return true;
        }

        public void AddAccountRight(string strServer, string strAccount, string strRight)
        {
        }
    }
}
