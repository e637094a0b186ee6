/*
 * Plain settings for the license server: server and WCF types, a non-enterprise session cap
 * (default 2) and two port numbers.
 */
namespace Galtarix.SAL.Server
{
    public class SALicSvrOptions
    {
        public eSALicSvrType ServerType;

        public eSALLicSvrWcfType WcfServerType;

        public int MaxSessionsNonEnterprise = 2;

        public int WcfServerPort = 3581;

        public int LegacyServerPort = 2424;
    }
}
