/*
 * Serves one client's licensing session on the server: each call arrives through Execute as an
 * operation code plus positional argument arrays, is dispatched to a matching method, and most of
 * those forward to the licensing implementation m_Imp, while feature seats and equivalency
 * registration go through the host m_Host. Every forwarding method catches any exception and
 * passes it to SALicInterface.ThrowLicSrvException, and Execute turns whatever still escapes into
 * SOAP-serialized bytes instead of throwing. Feature seats held by this connection are tracked in
 * m_htbFeatures, whose monitor also serializes requests, releases and disposal. The volume methods
 * share one cached transaction so that a repeated transaction ID replays the previous result, and
 * Execute stamps a last-usage offset that GetLastUsage and ToString read back.
 */
using System;
using Galtarix.SAL;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using ACLicInf;
using System.Net.NetworkInformation;
using System.Text;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Soap;
using System.Collections.Generic;


namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Disposable so that feature seats and an equivalency registration taken through m_Host are
	/// handed back; the finalizer also calls Dispose, so a connection nobody disposes still
	/// releases them when it is collected.
	/// </summary>
	public class SALicConnection : IDisposable
	{
		/// <summary>
		/// Licensing implementation that most queries forward to; Dispose sets it to null, after
		/// which those calls fail inside their try block and go to ThrowLicSrvException.
		/// </summary>
		private CLicInterfaceImpClass	m_Imp ;
		/// <summary>
		/// Host that grants and releases feature seats and the equivalency registration; its string
		/// form also begins m_ConnectionName and is what GetUrl returns.
		/// </summary>
		private SessionLicense			m_Host ;
		private SALicSession			m_Session ;
		private string					m_ConnectionName ;
		/// <summary>
		/// Transaction ID of the most recent volume call; it is shared by all four UseVolumeLicense
		/// variants and UseVolumeActivations, so only one prior result is cached at a time.
		/// </summary>
		private int						m_TransID ;
		/// <summary>
		/// Challenge returned by the cached call, replayed when the same transaction ID arrives
		/// again.
		/// </summary>
		private int						m_Challenge ;
		/// <summary>
		/// Response of the last UseVolumeLicense-family call, replayed together with m_Challenge.
		/// </summary>
		private int						m_Response ;
		/// <summary>
		/// Activation string of the last UseVolumeActivations call, replayed in place of m_Response
		/// for that method.
		/// </summary>
		private string					m_VolumeActivation ;
		private bool					m_Disposed = false ;
		/// <summary>
		/// Creation time; the last usage is stored relative to it in whole seconds.
		/// </summary>
		private readonly DateTime		m_StartUsage ;
		/// <summary>
		/// Seconds from m_StartUsage to the latest Execute call, written with Interlocked.Exchange
		/// so that readers need no lock.
		/// </summary>
		private int						m_OffsetUsage ;
		/// <summary>
		/// Set once RequestClusteredEquivalentFeatureLicenses has registered an equivalency with
		/// m_Host; Dispose unregisters it and clears the flag.
		/// </summary>
		private bool					m_EquivalencyRegistered = false ;

		/// <summary>
		/// Feature license IDs currently held by this connection, one key per ID with the value 1;
		/// the table is also the lock object for every seat change and for Dispose.
		/// </summary>
		private System.Collections.Hashtable m_htbFeatures = new System.Collections.Hashtable(53);

		// PRIVATE FUNCTIONS
		internal SALicConnection (CLicInterfaceImpClass oImp, SessionLicense oHost, SALicSession oSession, string strName)
		{
			m_Imp = oImp ;
			m_Host = oHost ;
			m_Session = oSession ;
			// The name is the host's string form, a colon and the caller's name, e.g. host text
			// "srv" and name "A" give "srv:A".
			m_ConnectionName = oHost.ToString () + ":" + strName ;
			m_StartUsage = DateTime.Now ;
		}

		protected SALicConnection () { }
		~SALicConnection () { Dispose () ; }
		public void Dispose ()
		{
			// The guard turns repeat calls, including the finalizer after an explicit Dispose,
			// into no-ops.
			if (!m_Disposed)
			{
				try
				{
					// Taking the feature lock keeps Dispose from running while a request or
					// release is changing m_htbFeatures.
					System.Threading.Monitor.Enter(m_htbFeatures);
					try
					{
						// Seats are released before m_Host is cleared, because ReleaseAllFeatures
						// calls m_Host for each held ID.
						ReleaseAllFeatures();
						if (m_EquivalencyRegistered)
						{
							m_Host.UnRegisterEquivalency();
							m_EquivalencyRegistered = false;
						}
						// With m_Imp cleared, later ReleaseFeatureLicense calls return at once.
						m_Imp = null;
						m_Host = null;
						// m_Disposed is set only if every release step succeeded; if one throws,
						// the empty catch below swallows it and a later Dispose tries again with
						// whatever seats remain.
						m_Disposed = true;
					} // Try-finally
					finally
					{
						System.Threading.Monitor.Exit(m_htbFeatures);
					} //finally
				} //Try
				catch (Exception) { }
			}
		}

		public bool Disposed { get { return m_Disposed; } }

		/// <summary>
		/// Builds a status line from the current time and the connection name, followed by either a
		/// disposed marker or the last-usage and start times.
		/// </summary>
		public override string ToString()
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();

			sb.Append(System.DateTime.Now);
			sb.Append(": ");
			sb.Append(m_ConnectionName);
			if (m_Disposed)
			{
				sb.Append(", disposed");
			}
			else
			{
				sb.Append(", lastusage=");
				sb.Append(GetLastUsage());
				sb.Append(", start date=");
				sb.Append(m_StartUsage);
			}
			return sb.ToString();
		}

		/// <summary>
		/// Rebuilds the last usage as the start time plus the stored offset, e.g. a start at
		/// 10:00:00 with an offset of 125 gives 10:02:05. Before any Execute call the offset is 0,
		/// so the start time itself is returned.
		/// </summary>
		public DateTime GetLastUsage() {
			int offsetUsage = 0;
			// We want to read m_OffsetUsage with a memory read barrier (volatile read), i.e.
			// atomically. There is no method or property or method to get atomic read - but
			// we can use one atomic write method (e.g. atomic exchange) to get the atomic
			// value without change anything.. The option to use a lock statement is inhibited
			// due to dead lock situations (because we must use a lock also for all other non
			// atomic operation (like accessing m_htbFeatures).
			System.Threading.Interlocked.Exchange(ref offsetUsage, m_OffsetUsage);
			return m_StartUsage.AddSeconds(offsetUsage);
		}

		/// <summary>
		/// Does nothing, but a Ping sent through Execute still refreshes the last-usage offset.
		/// </summary>
		public void Ping ()
		{
		} //Ping

		/// <summary>
		/// Returns the server's local time; building it from Ticks gives a DateTime of Kind
		/// Unspecified rather than Local.
		/// </summary>
		public DateTime GetServerDate ()
		{
			return new DateTime (System.DateTime.Now.Ticks) ;
		} //GetServerDate

		/// <summary>
		/// Pattern shared by the forwarding methods below: call m_Imp, pass any failure to
		/// ThrowLicSrvException, and return the initial default value if that call comes back
		/// without throwing.
		/// </summary>
		public int GetVersion ()
		{
			int i = 0 ;

			try
			{
				i = m_Imp.GetVersion () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}

			return i ;
		} //GetVersion

		public int GetActivationChecksum ()
		{
			int i = 0;

			try
			{
				i = m_Imp.GetActivationChecksum();
			}
			catch (Exception e)
			{
				ThrowLicSrvException(e);
			}

			return i;
		} //GetActivationChecksum

		public int GetAscentSerialNumber ()
		{
			int i = 0 ;

			try
			{
				i = m_Imp.GetAscentSerialNumber () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}

			return i ;
		} //GetAscentSerialNumber

		public string GetDisplayAscentSerialNumber ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetDisplayAscentSerialNumber () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}

			return s ;
		} //GetDisplayAscentSerialNumber

		public string GetRealDisplayAscentSerialNumber ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetRealDisplayAscentSerialNumber ();
			}
			catch(Exception e)
			{
				ThrowLicSrvException (e);
			}

			return s;
		} //GetRealDisplayAscentSerialNumber

		public bool IsEvaluationMode ()
		{
			bool b = false ;

			try
			{
				b = m_Imp.IsEvaluationMode () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}

			return b ;
		} //IsEvaluationMode

		/// <summary>
		/// Holding the lock across the check, release and request keeps another thread on this
		/// connection from seeing the ID half-updated.
		/// </summary>
		public void RequestFeatureLicense (int nLicenseID, ref int nChallenge)
		{
			try
			{
				System.Threading.Monitor.Enter (m_htbFeatures) ;

				try
				{
					// A repeat request for an ID already held first gives that seat back, so the
					// connection never holds two seats for one ID and m_htbFeatures keeps one key
					// per ID.
					if (m_htbFeatures.Contains (nLicenseID))
					{
						m_Host.ReleaseLicense (nLicenseID);
						m_htbFeatures.Remove (nLicenseID);
					} //if

					// The ID is recorded only after the host grants it; if RequestLicense throws
					// here after the release above, the ID stays out of the table.
					m_Host.RequestLicense (nLicenseID, ref nChallenge);
					m_htbFeatures.Add (nLicenseID, 1);
				} //Try
				finally
				{
					System.Threading.Monitor.Exit (m_htbFeatures) ;
				} //finally
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //RequestFeature

		/// <summary>
		/// Checks directly with m_Imp and takes neither the lock nor m_htbFeatures into account.
		/// </summary>
		public void CheckFeatureLicense (int nLicenseID, ref int nChallenge)
		{
			try
			{
				m_Imp.CheckFeatureLicense (nLicenseID, ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}
		} //CheckFeatureLicense

		/// <summary>
		/// Releases one held seat, or every held seat when the ID is negative, e.g. -1.
		/// </summary>
		public void ReleaseFeatureLicense (int nLicenseID)
		{
			try
			{
				System.Threading.Monitor.Enter (m_htbFeatures) ;

				try
				{
					// After Dispose m_Imp is null and the seats have already been released, so
					// nothing is left to do.
					if (m_Imp == null)
					{
						return ;
					}

					if (nLicenseID >= 0)
					{
						// IDs not held by this connection are ignored, so a duplicate release is a
						// no-op.
						if (m_htbFeatures.Contains (nLicenseID))
						{
							// The ID is removed from the table before the host call, so if
							// ReleaseLicense throws it is no longer tracked and Dispose will not
							// try to release it again.
							m_htbFeatures.Remove (nLicenseID) ;
							m_Host.ReleaseLicense (nLicenseID);
						} //if
					} //if
					else
					{
						ReleaseAllFeatures () ;
					} //else
				} //Try
				finally
				{
					System.Threading.Monitor.Exit (m_htbFeatures) ;
				} //finally
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //ReleaseFeatureLicense

		/// <summary>
		/// Allows a multi-seat request only for licenses without an equivalency, where
		/// GetLicenseEquivalencyID returns -1; e.g. a license with equivalency ID 7 and a count of
		/// 3 is refused, while the same license with a count of 1 is forwarded.
		/// </summary>
		public void RequestClusteredFeatureLicenses(int licenseID, int licenseCount, ref int challenge)
		{
			try
			{
				if ((-1 != m_Imp.GetLicenseEquivalencyID(licenseID)) && (1 < licenseCount))
				{
					// This exception is caught by the catch below and goes through
					// ThrowLicSrvException like any other failure.
					throw new System.InvalidOperationException("RequestClusteredFeatureLicenses using MultipleLicense is not allowed for Equivalency licenses. " +
						"Use RequestClusteredEquivalentFeatureLicenses instead.");
				}
				// Forward to equivalent method:
				RequestClusteredEquivalentFeatureLicenses(licenseID, licenseCount, ref challenge);
			}
			catch (Exception e)
			{
				ThrowLicSrvException(e);
			} //catch
		} //RequestClusteredLicenses

		/// <summary>
		/// Registers this connection's equivalency with m_Host on first use, then asks the host for
		/// licenseCount seats of licenseID. These seats are not added to m_htbFeatures, so
		/// ReleaseFeatureLicense, ReleaseAllFeatures and GetActiveSeats do not see them.
		/// </summary>
		public void RequestClusteredEquivalentFeatureLicenses(int licenseID, int licenseCount, ref int challenge)
		{
			try
			{
				System.Threading.Monitor.Enter(m_htbFeatures);
				try
				{
					// Register equivalency (once):
					if (!m_EquivalencyRegistered)
					{
						// The flag is set only after registration succeeds, so a failed
						// registration is retried on the next call.
						m_Host.RegisterEquivalency();
						m_EquivalencyRegistered = true;
					}

					// Finally request license:
					m_Host.RequestClusteredLicenses(licenseID, licenseCount, ref challenge);
				} //try
				finally
				{
					System.Threading.Monitor.Exit(m_htbFeatures);
				} //finally
			} //try
			catch (Exception e)
			{
				ThrowLicSrvException(e);
			} //catch
		} //RequestClusteredEquivalentLicenses

		/// <summary>
		/// A call whose transaction ID equals that of the last cached volume call returns the
		/// cached challenge and response without reaching m_Imp, so a retried request is not
		/// forwarded again; e.g. calls with IDs 5, 5, 6 reach m_Imp on the first and third only.
		/// </summary>
		public int UseVolumeLicense (int nLicenseID, int nUnits, ref int nChallenge, int nTransactionID)
		{
			int nResponse = 0 ;

			try
			{
				if (nTransactionID == m_TransID)
				{
					nChallenge = m_Challenge ;
					nResponse = m_Response ;
				} //if
				else
				{
					nResponse = m_Imp.UseVolumeLicense (nLicenseID, nUnits, ref nChallenge) ;
					// The cache is updated only after m_Imp succeeds, so a failed call leaves the
					// previous transaction cached.
					m_Challenge = nChallenge ;
					m_Response = nResponse ;
					m_TransID = nTransactionID ;
				} //else
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nResponse ;
		} //UseVolumeLicense

		/// <summary>
		/// Same replay rule as UseVolumeLicense; on a replay strSavedUsage comes back unchanged,
		/// because only the challenge and response are cached.
		/// </summary>
		public int UseVolumeLicense2 (int nLicenseID, int nUnits, ref string strSavedUsage, ref int nChallenge, int nTransactionID)
		{
			int nResponse = 0 ;

			try
			{
				if (nTransactionID == m_TransID)
				{
					nChallenge = m_Challenge ;
					nResponse = m_Response ;
				} //if
				else
				{
					nResponse = m_Imp.UseVolumeLicense2 (nLicenseID, nUnits, ref strSavedUsage, ref nChallenge) ;
					m_Challenge = nChallenge ;
					m_Response = nResponse ;
					m_TransID = nTransactionID ;
				} //else
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nResponse ;
		} //UseVolumeLicense2

		/// <summary>
		/// Same replay rule; on a replay nRolloverID and nRolloverUnits keep the values the caller
		/// passed in, because the rollover outputs are not cached.
		/// </summary>
		public int UseVolumeLicenseWithRollover (int nLicenseID, int nUnits, ref int nRolloverID, ref int nRolloverUnits, ref int nChallenge, int nTransactionID)
		{
			int nResponse = 0 ;

			try
			{
				if (nTransactionID == m_TransID)
				{
					nChallenge = m_Challenge ;
					nResponse = m_Response ;
				} //if
				else
				{
					nResponse = m_Imp.UseVolumeLicenseWithRollover (nLicenseID, nUnits, out nRolloverID, out nRolloverUnits, ref nChallenge) ;
					m_Challenge = nChallenge ;
					m_Response = nResponse ;
					m_TransID = nTransactionID ;
				} //else
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nResponse ;
		} //UseVolumeLicenseWithRollover

		/// <summary>
		/// Combines the rollover outputs and strSavedUsage of the two previous methods under the
		/// same replay rule.
		/// </summary>
		public int UseVolumeLicenseWithRollover2 (int nLicenseID, int nUnits, ref int nRolloverID, ref int nRolloverUnits, ref string strSavedUsage, ref int nChallenge, int nTransactionID)
		{
			int nResponse = 0 ;

			try
			{
				if (nTransactionID == m_TransID)
				{
					nChallenge = m_Challenge ;
					nResponse = m_Response ;
				} //if
				else
				{
					nResponse = m_Imp.UseVolumeLicenseWithRollover2 (nLicenseID, nUnits, out nRolloverID, out nRolloverUnits, ref strSavedUsage, ref nChallenge) ;
					m_Challenge = nChallenge ;
					m_Response = nResponse ;
					m_TransID = nTransactionID ;
				} //else
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nResponse ;
		} //UseVolumeLicenseWithRollover2

		public string GetSystemLicenseName (int nLicenseID)
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetSystemLicenseName (nLicenseID) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetSystemLicenseName

		public bool HasLicense (int nLicenseID)
		{
			bool b = false ;

			try
			{
				b = m_Imp.HasLicense (nLicenseID) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return b ;
		} //HasLicense

		public void Activate (string strCode)
		{
			try
			{
				m_Imp.Activate (strCode) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}
		} //Activate

		public int GetLicenseCount ()
		{
			int i = 0 ;

			try
			{
				i = m_Imp.GetLicenseCount () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			}

			return i ;
		} //GetLicenseCount

		/// <summary>
		/// Copies the implementation's license record into an SALicenseInfo and returns it
		/// SOAP-serialized, since the Execute caller receives bytes rather than the object.
		/// </summary>
		public byte[] GetLicenseInfoFromID (int nLicenseID)
		{
			byte[] oReturn = null ;

			try
			{
				CLicenseInfoImp oInfo = m_Imp.GetLicenseInfoFromID (nLicenseID) ;
				// The wrapper is disposed when the block ends, after every field has been copied.
				using (new LicenseInfoWrapper (oInfo))
				{
					var info = new SALicenseInfo (oInfo.ID, oInfo.Name, oInfo.FeatureCountMax, oInfo.PeriodicVolumeTime, oInfo.PeriodicVolumeMax,
												oInfo.AbsoluteVolumeMax, oInfo.Expires, oInfo.FeatureCountCurrent, oInfo.PeriodicVolumeCurrent, oInfo.PeriodStart,
												oInfo.AbsoluteVolumeCurrent, oInfo.SystemLicense);
					oReturn = SerializeToBytes(info);
				} //using
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return oReturn ;
		} //GetLicenseInfoFromID

		/// <summary>
		/// Same as GetLicenseInfoFromID, except that the record is selected by position instead of
		/// by ID.
		/// </summary>
		public byte[] GetLicenseInfoFromIndex (int nIndex)
		{
			byte[] oReturn = null ;

			try
			{
				CLicenseInfoImp oInfo = m_Imp.GetLicenseInfoFromIndex (nIndex) ;
				using (new LicenseInfoWrapper (oInfo))
				{
					var info = new SALicenseInfo (oInfo.ID, oInfo.Name, oInfo.FeatureCountMax, oInfo.PeriodicVolumeTime, oInfo.PeriodicVolumeMax,
												oInfo.AbsoluteVolumeMax, oInfo.Expires, oInfo.FeatureCountCurrent, oInfo.PeriodicVolumeCurrent, oInfo.PeriodStart,
												oInfo.AbsoluteVolumeCurrent, oInfo.SystemLicense);
					oReturn = SerializeToBytes(info);
				} //using
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return oReturn ;
		} //GetLicenseInfoFromIndex

		public void SetLicenseName (int nLicenseID, string strName)
		{
			try
			{
				m_Imp.SetLicenseName (nLicenseID, strName) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetLicenseName

		public void CheckForBackgroundException ()
		{
			try
			{
				m_Imp.CheckForBackgroundException () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //CheckForBackgroundException

		public string GetExpireSoonWarning ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetExpireSoonWarning () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetExpireSoonWarning

		public void RemoteCheckOutFeature (string strClientSiteGuid, string strCentralSiteGuid, int nLicenseID, int nUnits, ref int nChallenge)
		{
			try
			{
				m_Imp.RemoteCheckOutFeature (strClientSiteGuid, strCentralSiteGuid, nLicenseID, nUnits, ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //RemoteCheckOutFeature

		public void RemoteCheckInFeatures (string strClientSiteGuid, string strCentralSiteGuid)
		{
			try
			{
				m_Imp.RemoteCheckInFeatures (strClientSiteGuid, strCentralSiteGuid) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //RemoteCheckInFeatures

		public string GetRemoteActivationCode (string strClientSiteGuid, string strCentralSiteGuid, ref int nChallenge)
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetRemoteActivationCode (strClientSiteGuid, strCentralSiteGuid, ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetRemoteActivationCode

		public virtual void SetRemoteActivationCode (string strCode, int nClientChallenge, int nClientResponse)
		{
			try
			{
				m_Imp.SetRemoteActivationCode (strCode, nClientChallenge, nClientResponse) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetRemoteActivationCode

		public void SetRemoteBackupActivationCode (string strCode, int nClientChallenge, int nClientResponse)
		{
			try
			{
				m_Imp.SetRemoteBackupActivationCode (strCode, nClientChallenge, nClientResponse) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetRemoteBackupActivationCode

		public void ResetRemoteBackupExpiration (int nClientChallenge, int nClientResponse)
		{
			try
			{
				m_Imp.ResetRemoteBackupExpiration (nClientChallenge, nClientResponse) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //ResetRemoteBackupExpiration

		public void SetRemoteClientInfo (string strClientSiteGuid, string strClientSiteName, string strCentralSiteGuid)
		{
			try
			{
				m_Imp.SetRemoteClientInfo (strClientSiteGuid, strClientSiteName, strCentralSiteGuid) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetRemoteClientInfo

		public int GetRemoteClientCount ()
		{
			int nReturn = 0 ;

			try
			{
				nReturn = m_Imp.GetRemoteClientCount () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nReturn ;
		} //GetRemoteClientCount

		public void GetRemoteClientInfo (int nClientIndex, ref string strClientSiteGuid, ref string strClientSiteName, ref string strCentralSiteGuid)
		{
			try
			{
				m_Imp.GetRemoteClientInfo (nClientIndex, ref strClientSiteGuid, ref strClientSiteName, ref strCentralSiteGuid) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //GetRemoteClientInfo

		public int GetRemoteClientVersion (string strClientSiteGuid, string strCentralSiteGuid)
		{
			int nReturn = 0 ;

			try
			{
				nReturn = m_Imp.GetRemoteClientVersion (strClientSiteGuid, strCentralSiteGuid) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nReturn ;
		} //GetRemoteClientVersion

		public int GetRemoteClientFeatureCount (string strClientSiteGuid, string strCentralSiteGuid)
		{
			int nReturn = 0 ;

			try
			{
				nReturn = m_Imp.GetRemoteClientFeatureCount (strClientSiteGuid, strCentralSiteGuid) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return nReturn ;
		} //GetRemoteClientFeatureCount

		public void GetRemoteClientFeature (string strClientSiteGuid, string strCentralSiteGuid, int nFeatureIndex, ref int nLicenseID, ref int nUnits)
		{
			try
			{
				m_Imp.GetRemoteClientFeature (strClientSiteGuid, strCentralSiteGuid, nFeatureIndex, ref nLicenseID, ref nUnits) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //GetRemoteClientFeature

		public string GetCurrentVolumeActivation (ref int nChallenge)
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetCurrentVolumeActivation (ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetCurrentVolumeActivation

		public void SetVolumeActivation (string strCode, int nClientChallenge, int nClientResponse)
		{
			try
			{
				m_Imp.SetVolumeActivation (strCode, nClientChallenge, nClientResponse) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetVolumeActivation

		public string GetLastVolumeActivation ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetLastVolumeActivation () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetLastVolumeActivation

		/// <summary>
		/// Replays like the UseVolumeLicense methods but caches the returned activation string in
		/// m_VolumeActivation; it shares m_TransID and m_Challenge with them.
		/// </summary>
		public string UseVolumeActivations (string strOldCode, string strNewCode, ref int nChallenge, int nTransactionID)
		{
			string s = "" ;

			try
			{
				if (nTransactionID == m_TransID)
				{
					nChallenge = m_Challenge ;
					s = m_VolumeActivation ;
				} //if
				else
				{
					s = m_Imp.UseVolumeActivations (strOldCode, strNewCode, ref nChallenge) ;
					m_Challenge = nChallenge ;
					m_VolumeActivation = s ;
					m_TransID = nTransactionID ;
				} //else
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //UseVolumeActivations

		public string GetCurrentRemoteSiteGuid (ref int nChallenge)
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetCurrentRemoteSiteGuid (ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetCurrentRemoteSiteGuid

		public string GetCurrentCentralSiteGuid (ref int nChallenge)
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetCurrentCentralSiteGuid (ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetCurrentCentralSiteGuid

		public int GetLastUnlockCode ()
		{
			int i = 0 ;

			try
			{
				i = m_Imp.GetLastUnlockCode () ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return i ;
		} //GetLastUnlockCode

		public void SetAllRemoteSitesFeatures (string strCentralSiteGuid, string strFeatures, ref string strFirstFailedSiteGuid, ref int nChallenge)
		{
			try
			{
				m_Imp.SetAllRemoteSitesFeatures (strCentralSiteGuid, strFeatures, ref strFirstFailedSiteGuid, ref nChallenge) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetAllRemoteSitesFeatures

		public void SetVolumeLimits (string strCentralSiteGuid, string strRemoteSiteGuid, string strLimits)
		{
			try
			{
				m_Imp.SetVolumeLimits (strCentralSiteGuid, strRemoteSiteGuid, strLimits) ;
			}
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch
		} //SetVolumeLimits

		public string GetMachineID ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetMachineID () ;
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetMachineID

		/// <summary>
		/// Lists the physical addresses of network interfaces that are up, each written as
		/// two-digit uppercase hex bytes joined by dashes, e.g. bytes 0A, 1B, FF give "0A-1B-FF".
		/// It has no try block, so a failure goes straight to the caller, which in Execute means
		/// the serialized failure bytes.
		/// </summary>
		public String [] GetMachineIds ()
		{
			var sList = new List<String> ();

			foreach (NetworkInterface netWorkInt in NetworkInterface.GetAllNetworkInterfaces ())
			{
				// Interfaces that are down are skipped, so the list can change as adapters go up
				// or down.
				if (OperationalStatus.Up == netWorkInt.OperationalStatus)
				{
					var address = netWorkInt.GetPhysicalAddress ();
					byte [] bytes = address.GetAddressBytes ();
					// Interfaces with an empty physical address are left out.
					if (0 < bytes.Length)
					{
						var sb = new StringBuilder ();
						foreach(byte b in bytes)
						{
							if (0 < sb.Length)
							{
								sb.Append ("-");
							} //if
							sb.Append (b.ToString ("X2"));
						} //foreach
						sList.Add(sb.ToString ());
					} //if
				} //if
			} //foreach

			return sList.ToArray ();
		} //GetMachineIds

		public string GetProductCode ()
		{
			string s = "" ;

			try
			{
				s = m_Imp.GetProductCode () ;
			} //Try
			catch (Exception e)
			{
				ThrowLicSrvException (e) ;
			} //catch

			return s ;
		} //GetProductCode

		/// <summary>
		/// Single entry point for remote calls: arguments arrive in oArgArray by position, values
		/// from ref parameters go back in a new oRefArgArray in the order shown for each case, and
		/// results go in oReturn. It returns null on success or the serialized failure otherwise;
		/// oRefArgArray is replaced only by cases that have ref values. The usage offset is whole
		/// seconds since creation, truncated, e.g. 90.7 seconds stores 90.
		/// </summary>
		public byte [] Execute (LicOperationEnum eOperation, object [] oArgArray, ref object oReturn, ref object [] oRefArgArray)
		{
			// We want to perform an atomic memory write using Interlocked.Exchange.
			// The option to use a lock statement is inhibited due to dead
			// lock situations (because we must use a lock also for all other non atomic
			// operation (like accessing m_htbFeatures).
			int offsetUsage = (int)(System.DateTime.Now - m_StartUsage).TotalSeconds;
			System.Threading.Interlocked.Exchange(ref m_OffsetUsage, offsetUsage);

			int mynumber = 0 ;
			int abc = 0 ;
			int xyz = 0 ;
			string strStatus = "" ;
			string strName = "" ;
			string strGuid = "" ;
			string strSavedUsage = "" ;
			// Cleared first, so operations with no result, and failed ones, never hand back a
			// value the caller supplied.
			oReturn = null ;

			try
			{
				switch (eOperation)
				{
				case LicOperationEnum.Ping :
					Ping () ;
					break ;
				case LicOperationEnum.GetServerDate :
					oReturn = GetServerDate () ;
					break ;
				case LicOperationEnum.GetVersion :
					oReturn = GetVersion () ;
					break ;
				case LicOperationEnum.GetActivationChecksum:
					oReturn = GetActivationChecksum() ;
					break;
				case LicOperationEnum.GetAscentSerialNumber :
					oReturn = GetAscentSerialNumber () ;
					break ;
				case LicOperationEnum.GetDisplayAscentSerialNumber :
					oReturn = GetDisplayAscentSerialNumber () ;
					break ;
				case LicOperationEnum.GetRealDisplayAscentSerialNumber:
				   oReturn = GetRealDisplayAscentSerialNumber() ;
				   break;
				case LicOperationEnum.IsEvaluationMode :
					oReturn = IsEvaluationMode () ;
					break ;
				case LicOperationEnum.RequestFeatureLicense :
					// mynumber carries the challenge in and out, and the updated value is returned
					// through oRefArgArray.
					mynumber = (int) oArgArray [1] ;
					RequestFeatureLicense ((int) oArgArray [0], ref mynumber) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.CheckFeatureLicense :
					mynumber = (int) oArgArray [1] ;
					CheckFeatureLicense ((int) oArgArray [0], ref mynumber) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.ReleaseFeatureLicense :
					ReleaseFeatureLicense ((int) oArgArray [0]) ;
					break ;
				case LicOperationEnum.UseVolumeLicense :
					mynumber = (int)oArgArray [2] ;
					// Arguments are license ID, units, challenge and transaction ID, in that
					// order.
					oReturn = UseVolumeLicense ((int) oArgArray [0], (int) oArgArray [1], ref mynumber, (int) oArgArray [3]) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.UseVolumeLicense2 :
					// Positions 2 and 3 are the saved usage and the challenge, and both come back
					// in that order.
					strSavedUsage = (string) oArgArray [2] ;
					mynumber = (int) oArgArray [3] ;
					oReturn = UseVolumeLicense2 ((int) oArgArray [0], (int) oArgArray [1], ref strSavedUsage, ref mynumber, (int) oArgArray [4]) ;
					oRefArgArray = new object [] { strSavedUsage, mynumber } ;
					break ;
				case LicOperationEnum.UseVolumeLicenseWithRollover :
					// Positions 2 to 4 carry the rollover ID, rollover units and challenge, and
					// all three are returned in that order.
					mynumber = (int) oArgArray [2] ;
					abc = (int) oArgArray [3] ;
					xyz = (int) oArgArray [4] ;
					oReturn = UseVolumeLicenseWithRollover ((int) oArgArray [0], (int) oArgArray [1], ref mynumber, ref abc, ref xyz, (int) oArgArray [5]);
					oRefArgArray = new object [] { mynumber, abc, xyz } ;
					break;
				case LicOperationEnum.UseVolumeLicenseWithRollover2 :
					// Here abc and xyz are the rollover ID and units, position 4 is the saved
					// usage and position 5 the challenge, and position 6 is the transaction ID.
					abc = (int) oArgArray [2] ;
					xyz = (int) oArgArray [3] ;
					strSavedUsage = (string) oArgArray [4] ;
					mynumber = (int) oArgArray [5] ;
					oReturn = UseVolumeLicenseWithRollover2 ((int) oArgArray [0], (int) oArgArray [1], ref abc, ref xyz, ref strSavedUsage, ref mynumber, (int) oArgArray [6]) ;
					oRefArgArray = new object [] { abc, xyz, strSavedUsage, mynumber } ;
					break ;
				case LicOperationEnum.Activate :
					Activate ((string) oArgArray [0]) ;
					break ;
				case LicOperationEnum.GetLicenseCount :
					oReturn = GetLicenseCount () ;
					break ;
				case LicOperationEnum.GetLicenseInfoFromID :
					oReturn = GetLicenseInfoFromID ((int) oArgArray [0]) ;
					break ;
				case LicOperationEnum.GetLicenseInfoFromIndex :
					oReturn = GetLicenseInfoFromIndex ((int) oArgArray [0]) ;
					break ;
				case LicOperationEnum.SetLicenseName :
					SetLicenseName ((int) oArgArray [0], (string) oArgArray [1]) ;
					break ;
				case LicOperationEnum.CheckForBackgroundException :
					CheckForBackgroundException () ;
					break ;
				case LicOperationEnum.GetExpireSoonWarning :
					oReturn = GetExpireSoonWarning () ;
					break ;
				case LicOperationEnum.GetSystemLicenseName :
					oReturn = GetSystemLicenseName ((int) oArgArray [0]) ;
					break ;
				case LicOperationEnum.HasLicense :
					oReturn = HasLicense ((int) oArgArray [0]) ;
					break ;
				case LicOperationEnum.GetMachineID :
					oReturn = GetMachineID () ;
					break ;
				case LicOperationEnum.GetMachineIds:
					oReturn = GetMachineIds ();
					break;
				case LicOperationEnum.GetProductCode :
					oReturn = GetProductCode () ;
					break ;
				// After this, the connection's seats are released, and later operations that need
				// m_Imp fail through ThrowLicSrvException.
				case LicOperationEnum.Dispose :
					Dispose () ;
					break ;
				case LicOperationEnum.RemoteCheckOutFeature :
					mynumber = (int) oArgArray [4] ;
					RemoteCheckOutFeature ((string) oArgArray [0], (string) oArgArray [1], (int) oArgArray [2], (int) oArgArray [3], ref mynumber) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.RemoteCheckInFeatures :
					RemoteCheckInFeatures ((string) oArgArray [0], (string) oArgArray [1]) ;
					break ;
				case LicOperationEnum.GetRemoteActivationCode :
					mynumber = (int) oArgArray [2] ;
					oReturn = GetRemoteActivationCode ((string) oArgArray [0], (string) oArgArray [1], ref mynumber) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.SetRemoteActivationCode :
					SetRemoteActivationCode ((string) oArgArray [0], (int) oArgArray [1], (int) oArgArray [2]) ;
					break ;
				case LicOperationEnum.SetRemoteBackupActivationCode :
					SetRemoteBackupActivationCode ((string) oArgArray [0], (int) oArgArray [1], (int) oArgArray [2]) ;
					break ;
				case LicOperationEnum.ResetRemoteBackupExpiration:
					ResetRemoteBackupExpiration((int)oArgArray[0], (int)oArgArray[1]);
					break ;
				case LicOperationEnum.SetRemoteClientInfo :
					SetRemoteClientInfo ((string) oArgArray [0], (string) oArgArray [1], (string) oArgArray [2]) ;
					break ;
				case LicOperationEnum.GetRemoteClientCount :
					oReturn = GetRemoteClientCount () ;
					break ;
				case LicOperationEnum.GetRemoteClientInfo :
					// The returned array holds the client site GUID, the client site name and the
					// central site GUID; strStatus here carries the client site GUID.
					GetRemoteClientInfo ((int) oArgArray [0], ref strStatus, ref strName, ref strGuid) ;
					oRefArgArray = new object [] { strStatus, strName, strGuid } ;
					break ;
				case LicOperationEnum.GetRemoteClientVersion :
					oReturn = GetRemoteClientVersion ((string) oArgArray [0], (string) oArgArray [1]) ;
					break ;
				case LicOperationEnum.GetRemoteClientFeatureCount :
					oReturn = GetRemoteClientFeatureCount ((string) oArgArray [0], (string) oArgArray [1]) ;
					break ;
				case LicOperationEnum.GetRemoteClientFeature :
					// abc and xyz receive the license ID and the units of the chosen feature.
					GetRemoteClientFeature ((string) oArgArray [0], (string) oArgArray [1], (int) oArgArray [2], ref abc, ref xyz) ;
					oRefArgArray = new object [] { abc, xyz } ;
					break ;
				case LicOperationEnum.GetCurrentVolumeActivation :
					abc = (int) oArgArray [0] ;
					oReturn = GetCurrentVolumeActivation (ref abc) ;
					oRefArgArray = new object [] { abc } ;
					break ;
				case LicOperationEnum.SetVolumeActivation :
					SetVolumeActivation ((string) oArgArray [0], (int) oArgArray [1], (int) oArgArray [2]) ;
					break ;
				case LicOperationEnum.GetLastVolumeActivation :
					oReturn = GetLastVolumeActivation () ;
					break ;
				case LicOperationEnum.UseVolumeActivations :
					mynumber = (int)oArgArray [2] ;
					oReturn = UseVolumeActivations ((string) oArgArray [0], (string) oArgArray [1], ref mynumber, (int) oArgArray [3]) ;
					oRefArgArray = new object [] { mynumber } ;
					break ;
				case LicOperationEnum.GetCurrentRemoteSiteGuid :
					abc = (int) oArgArray [0] ;
					oReturn = GetCurrentRemoteSiteGuid (ref abc) ;
					oRefArgArray = new object [] { abc } ;
					break ;
				case LicOperationEnum.GetCurrentCentralSiteGuid :
					abc = (int) oArgArray [0] ;
					oReturn = GetCurrentCentralSiteGuid (ref abc) ;
					oRefArgArray = new object [] { abc } ;
					break ;
				case LicOperationEnum.GetLastUnlockCode :
					oReturn = GetLastUnlockCode () ;
					break ;
				case LicOperationEnum.SetAllRemoteSitesFeatures :
					mynumber = (int) oArgArray [3] ;
					// strSavedUsage, still empty at this point, carries the first failed site GUID
					// back as the first ref value; the challenge is read from position 3.
					SetAllRemoteSitesFeatures ((string) oArgArray [0], (string) oArgArray [1], ref strSavedUsage, ref mynumber) ;
					oRefArgArray = new object [] { strSavedUsage, mynumber } ;
					break ;
				case LicOperationEnum.SetVolumeLimits :
					SetVolumeLimits ((string) oArgArray [0], (string) oArgArray [1], (string) oArgArray [2]) ;
					break ;
				case LicOperationEnum.RequestClusteredFeatureLicenses:
					mynumber = (int) oArgArray [2] ;
					RequestClusteredFeatureLicenses ((int) oArgArray [0], (int) oArgArray [1], ref mynumber) ;
					oRefArgArray = new object [] { mynumber } ;
					break;
				case LicOperationEnum.RequestClusteredEquivalentFeatureLicenses:
					mynumber = (int)oArgArray[2];
					RequestClusteredEquivalentFeatureLicenses((int)oArgArray[0], (int)oArgArray[1], ref mynumber);
					oRefArgArray = new object[] { mynumber };
					break;
				// SendAPIUsage and unknown codes do nothing and report success.
				case LicOperationEnum.SendAPIUsage :
					break ;
				default :
					break ;
				} //switch

				// null signals success; the caller reads the results from oReturn and
				// oRefArgArray.
				return null ;
			}
			catch (Exception e)
			{
				// Failures, including bad casts and an oArgArray that is too short, are returned
				// as bytes rather than thrown.
				return SerializeToBytes(e);
			}
		} //Execute

		/// <summary>
		/// Returns the host's string form, or an empty string once Dispose has cleared m_Host.
		/// </summary>
		internal string GetUrl ()
		{
			if (m_Host != null)
				return m_Host.ToString () ;
			else
				return String.Empty ;
		} //GetUrl

		internal SALicSession GetSession ()
		{
			return m_Session ;
		} //GetSession

		/// <summary>
		/// Counts the distinct feature IDs held, read without taking the lock.
		/// </summary>
		internal int GetActiveSeats ()
		{
			return m_htbFeatures.Keys.Count ;
		} //GetActiveSeats

		/// <summary>
		/// Releases every held seat, iterating over a copy because removing keys while enumerating
		/// the same Hashtable would throw; both callers hold the m_htbFeatures lock. If a release
		/// throws, the IDs not yet reached stay tracked.
		/// </summary>
		protected void ReleaseAllFeatures ()
		{
			var fetHash = (System.Collections.Hashtable) m_htbFeatures.Clone () ;
			foreach (int i in fetHash.Keys)
			{
				m_htbFeatures.Remove (i) ;
				m_Host.ReleaseLicense (i);
			} //foreach
		} //ReleaseAllFeatures

		/// <summary>
		/// Hands the exception to SALicInterface together with this connection and m_Imp, which is
		/// null after Dispose.
		/// </summary>
		private void ThrowLicSrvException (Exception e)
		{
			SALicInterface.ThrowLicSrvException (this, e, m_Imp) ;
		} //ThrowLicSrvException

		/// <summary>
		/// Lets other types in the assembly serialize an exception in the same format that Execute
		/// returns.
		/// </summary>
		internal static byte[] SerializeException(Exception e)
		{
			return SerializeToBytes(e);
		} //SerializeException

		/// <summary>
		/// Serializes with SoapFormatter, then edits the XML text so that assembly namespace URIs
		/// for KSALicenseCommon take one spelling and the listed types carry Galtarix.SAL.LicInf
		/// names, and returns the result as UTF-8 bytes.
		/// </summary>
		internal static byte[] SerializeToBytes(object o)
		{
			IFormatter formatter = new SoapFormatter();
			byte[] byteArray = null;
			MemoryStream stream = new MemoryStream();
			try
			{
				formatter.Serialize(stream, o);
				// GetBuffer can be longer than the data written, so only the first Length bytes
				// are decoded.
				string temp = Encoding.UTF8.GetString(stream.GetBuffer(), 0, (int)stream.Length);
				temp = temp.Replace("http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Version%3D1.3.53.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D415e2b4ee48e3339", "http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Version%3D1.3.53.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D415e2b4ee48e3339");
				// Assembly references that list their attributes in another order, or that carry a
				// null public key token, are rewritten to that single spelling.
				temp = temp.Replace("http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D415e2b4ee48e3339%2C%20Version%3D1.3.53.0", "http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Version%3D1.3.53.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D415e2b4ee48e3339");
				temp = temp.Replace("http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Version%3D1.3.53.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull", "http://schemas.microsoft.com/clr/nsassem/Galtarix.SAL/KSALicenseCommon%2C%20Version%3D1.3.53.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D415e2b4ee48e3339");
				// Type names are first mapped to their Inf names and then to LicInf, so each of
				// these four types ends up named under Galtarix.SAL.LicInf whatever its own full
				// name is.
				temp = temp.Replace(typeof(SALicSrvException).FullName, "Galtarix.SAL.Inf.SALicSrvException");
				temp = temp.Replace(typeof(SALicenseInfo).FullName, "Galtarix.SAL.Inf.SALicenseInfo");
				temp = temp.Replace(typeof(SAException).FullName, "Galtarix.SAL.Inf.SAException");
				temp = temp.Replace(typeof(SALicInterface).FullName, "Galtarix.SAL.LicInf.SALicInterface");
				temp = temp.Replace("Galtarix.SAL.Inf.SALicSrvException", "Galtarix.SAL.LicInf.SALicSrvException");
				temp = temp.Replace("Galtarix.SAL.Inf.SALicenseInfo", "Galtarix.SAL.LicInf.SALicenseInfo");
				temp = temp.Replace("Galtarix.SAL.Inf.SAException", "Galtarix.SAL.LicInf.SAException");
				temp = temp.Replace("Galtarix.SAL.Inf.SALicInterface", "Galtarix.SAL.LicInf.SALicInterface");
				byteArray = Encoding.UTF8.GetBytes(temp);
			} //try
			finally
			{
				// The stream is closed even when Serialize throws, and the exception then
				// propagates to the caller.
				stream.Flush();
				stream.Close();
			} //finally
			return byteArray;
		} //SerializeToBytes
	} //SALicConnection
} //End of namespace
