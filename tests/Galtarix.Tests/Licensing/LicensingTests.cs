/*
 * Tests the licence server's session rules by calling SALicInterface in-process, the way the
 * remoting clients call it. They also test the seat bookkeeping of SALicConnection with a stub
 * engine, and the licence client against a server run as its own process. Open and Run wrap
 * GetLicSrvKey and Execute, and each returns null on success or a SOAP-serialized
 * SALicSrvException, which ErrorOf turns back into the exception. Every Execute needs the key that
 * Open gave back and the boot GUID that Ping returns. xunit builds a new LicenceClientTests for
 * each test, so each test gets its own TestLicenceServer, and Dispose stops it.
 */
using System;
using System.Net;
using ACLicInf;
using Galtarix.AscentCapture.License.API;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.SAL;
using Galtarix.SAL.Client;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server;
using Xunit;

namespace Galtarix.Tests.Licensing
{
    /// <summary>The session rules of the licence server (064), called as the remoting clients call it.</summary>
    public class LicenceServerTests
    {
        /// <summary>
        /// Session names start with this machine's host name; a name of another host is expected to
        /// be refused with 9003.
        /// </summary>
        private static readonly string s_strHost = Dns.GetHostName();

        /// <summary>
        /// Asserting first makes a success (null bytes) fail here with a clear message rather than
        /// at the cast.
        /// </summary>
        private static SALicSrvException ErrorOf(byte[] abError)
        {
            Assert.NotNull(abError);
            return (SALicSrvException)SALicInterface.DeserializeSoap(abError);
        }

        /// <summary>
        /// Takes the boot GUID by ref but drops it; the tests get the boot GUID from Ping instead.
        /// </summary>
        private static byte[] Open(SALicInterface oServer, string strSession, out long lKey)
        {
            lKey = 0;
            Guid oBoot = Guid.Empty;
            // Returns null when the session is accepted and lKey then holds its key; otherwise it
            // returns the serialized error.
            return oServer.GetLicSrvKey(strSession, "test", ref lKey, ref oBoot);
        }

        /// <summary>
        /// Sends no arguments and drops the return value and the by-ref outputs; only the error
        /// bytes matter to the tests.
        /// </summary>
        private static byte[] Run(SALicInterface oServer, long lKey, Guid oBoot, LicOperationEnum eOperation)
        {
            object oReturn = null;
            object[] oRefs = null;
            return oServer.Execute(lKey, oBoot, eOperation, new object[0], ref oReturn, ref oRefs);
        }

        [Fact]
        public void StaleBootGuidAsksTheClientToConnectAgain()
        {
            // Each test builds and initialises its own server, so sessions opened here cannot
            // count against another test.
            SALicInterface oServer = new SALicInterface();
            oServer.Init(true, 2);
            long lKey;
            Assert.Null(Open(oServer, s_strHost, out lKey));

            // Ping's GUID is accepted, while a freshly made GUID is refused with 9004 and a
            // RetryRequired response.
            Assert.Null(Run(oServer, lKey, oServer.Ping(), LicOperationEnum.Ping));
            SALicSrvException oError = ErrorOf(Run(oServer, lKey, Guid.NewGuid(), LicOperationEnum.Ping));
            Assert.Equal(9004, oError.Error);
            Assert.Equal(SALicClientErrResponseEnum.RetryRequired, oError.ClientResponse);
            oServer.Shutdown();
        }

        [Fact]
        public void SessionsOfAHostPastTheLimitNeedEnterpriseUntilOneCloses()
        {
            SALicInterface oServer = new SALicInterface();
            oServer.Init(true, 2);
            long lFirst, lSecond, lKey;
            // The names differ only in the field after "+0+". Two distinct ones are accepted,
            // reopening the first adds nothing, and a third distinct one gets 9006.
            Assert.Null(Open(oServer, s_strHost + "+0+1+0", out lFirst));
            Assert.Null(Open(oServer, s_strHost + "+0+2+0", out lSecond));
            Assert.Null(Open(oServer, s_strHost + "+0+1+0", out lKey)); // the same session again
            Assert.Equal(9006, ErrorOf(Open(oServer, s_strHost + "+0+3+0", out lKey)).Error);
            Assert.Equal(9003, ErrorOf(Open(oServer, "other-host", out lKey)).Error); // standalone server

            // The client closes a session: Dispose, then ReportLicSessionClose.
            Assert.Null(Run(oServer, lSecond, oServer.Ping(), LicOperationEnum.Dispose));
            // Only after both calls, in this order, with the second session's key is the third
            // name accepted.
            Assert.Null(Run(oServer, lSecond, oServer.Ping(), LicOperationEnum.SA_LIC_ReportLicSessionClose));
            Assert.Null(Open(oServer, s_strHost + "+0+3+0", out lKey));
            oServer.Shutdown();
        }

        /// <summary>An engine that grants every seat, to see what a connection holds and gives back.</summary>
        private class GrantingEngine : CLicInterfaceImpClass
        {
            /// <summary>
            /// Counts how often the engine is asked. The override returns without throwing, which
            /// the tests treat as a grant.
            /// </summary>
            public int Requests;
            public override void CheckFeatureLicense(int nLicenseID, ref int nChallenge) { Requests++; }
        }

        /// <summary>
        /// Asserts success at once, so the tests only check seats and request counts.
        /// </summary>
        private static void Run(SALicConnection oConnection, LicOperationEnum eOperation, params object[] oArgs)
        {
            object oReturn = null;
            object[] oRefs = null;
            Assert.Null(oConnection.Execute(eOperation, oArgs, ref oReturn, ref oRefs));
        }

        [Fact]
        public void HeldLicencesAreReleasedByIdAllAtOnceAndOnDispose()
        {
            GrantingEngine oEngine = new GrantingEngine();
            // Both connections share one SessionLicense but each has its own SALicSession, so
            // seats are counted per connection while the engine is asked once per session.
            SessionLicense oSession = new SessionLicense(oEngine, "h");
            SALicConnection oFirst = new SALicConnection(oEngine, oSession, new SALicSession("h"), "first");
            SALicConnection oSecond = new SALicConnection(oEngine, oSession, new SALicSession("h"), "second");

            // The arguments are the licence id and the challenge.
            Run(oFirst, LicOperationEnum.RequestFeatureLicense, 5, 0);
            Run(oFirst, LicOperationEnum.RequestFeatureLicense, 7, 0);
            Run(oSecond, LicOperationEnum.RequestFeatureLicense, 5, 0);
            // First asks for 5 and 7, which are two engine calls; second's request for 5 is served
            // by the session, so the count stays 2.
            Assert.Equal(2, oEngine.Requests); // the session holds licence 5 once for both
            Assert.Equal(2, oFirst.GetActiveSeats());

            Run(oFirst, LicOperationEnum.ReleaseFeatureLicense, 5);
            Assert.Equal(1, oFirst.GetActiveSeats());
            // An id of -1 releases everything this connection still holds.
            Run(oFirst, LicOperationEnum.ReleaseFeatureLicense, -1);
            Assert.Equal(0, oFirst.GetActiveSeats());
            // Disposing a connection gives back its seats without a release call.
            Run(oSecond, LicOperationEnum.Dispose);
            Assert.Equal(0, oSecond.GetActiveSeats());

            Run(oFirst, LicOperationEnum.RequestFeatureLicense, 5, 0);
            // With 5 held by neither connection, the session asks the engine again, so the count
            // goes from 2 to 3.
            Assert.Equal(3, oEngine.Requests); // nothing held any more: the engine is asked again
        }
    }

    /// <summary>The licence client against the server as its start publishes it, on a port of its own.</summary>
    public class LicenceClientTests : IDisposable
    {
        /// <summary>
        /// Starting the server in a field initialiser means every test has one running before it
        /// begins.
        /// </summary>
        private readonly TestLicenceServer m_oServer = new TestLicenceServer();

        public void Dispose()
        {
            m_oServer.Dispose();
        }

        [Fact]
        public void FeatureCheckReachesTheServerAndIsRefusedAlsoAfterARestart()
        {
            using (LicClientConnection oClient = new LicClientConnection())
            {
                oClient.Init("LicensingTests");
                int nChallenge = 0;
                // The test server's engine holds no licence, so the check reaches it and is
                // refused with NotLicensed.
                LicClientException oError = Assert.Throws<LicClientException>(() => oClient.CheckFeatureLicense(15, ref nChallenge));
                Assert.Equal(CLicInterfaceImpClass.NotLicensed, oError.Error);

                // Restart keeps the port, so the same client object must still reach the server:
                // the next call is again refused as NotLicensed, not with a connection error.
                m_oServer.Restart();
                oError = Assert.Throws<LicClientException>(() => oClient.RequestFeatureLicense(21, ref nChallenge));
                Assert.Equal(CLicInterfaceImpClass.NotLicensed, oError.Error);

                // 023 lists the hosts of the clients holding licences: none, as nothing is licensed.
                Assert.Empty(new Usage().GetClients());
            }
        }
    }
}
