/*
 * Deletes statistics records from a database reached through COM, either all of them or only those
 * through a given date, while a WaitForm is shown. Each database step is a ThreadStart passed to
 * WaitForm.ShowDialog. A COMException inside it is stored in m_oBackgroundException and rethrown
 * by the caller once the dialog returns. Deleting through a date first counts the records to set
 * the progress maximum, then runs four stored procedures inside one transaction, repeating each
 * until a call reports fewer than a thousand rows. Cancelling stops the loops and skips the
 * commit, and KdoDatabaseWrap.Dispose rolls back any open transaction.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Represents a database error.
	/// </summary>
	public class DbmsException : Exception
	{
		public DbmsException(string strError) : base(strError) {}
	}

	/// <summary>
	/// Deletes statistical data older than the specified date.
	/// </summary>
	public class StatsData
	{
		public event WaitForm.UpdateProgressEventHandler UpdateProgressEvent;
		/// <summary>
		/// Set by OnCancel and read by the delete loops. It is never cleared, so after a cancel
		/// this object skips any later DeleteRecordsThrough.
		/// </summary>
		private bool m_bCancel;
		private int m_nTotalRecordsToDelete;
		private DateTime m_dtmDeleteThrough;
		private DateTime m_dtmStart = DateTime.Now;
		/// <summary>
		/// A call returning this many rows or more is taken to mean more rows may remain, so the
		/// same procedure is called again.
		/// </summary>
		readonly int cm_nRecordsPerCall = 1000;
		private Exception m_oBackgroundException;

		public void DeleteAll( IWin32Window frmOwner )
		{
			using( WaitForm frm = new WaitForm() )
			{
				frm.ShowDialog( frmOwner, new ThreadStart( DeleteAllRecords ) );
				// A COM error stored by DeleteAllRecords is rethrown here on the caller's side,
				// after the dialog has closed.
				ThrowBackgroundException();
			}
		}

		public void DeleteThrough( IWin32Window frmOwner, DateTime dtmThrough )
		{
			m_dtmDeleteThrough = dtmThrough;
			using( WaitForm frm = new WaitForm() )
			{
				// Only DeleteThrough wires up cancellation and progress; the dialog in DeleteAll
				// gets neither.
				frm.CancelEvent += new EventHandler( OnCancel );
                Galtarix.AscentCapture.UserInterface.WaitForm.UpdateProgressEventHandler
					fnUpdateProgress = new Galtarix.AscentCapture.UserInterface.WaitForm.UpdateProgressEventHandler( frm.OnUpdateProgress );
                UpdateProgressEvent += fnUpdateProgress;
				frm.ShowDialog( frmOwner, new ThreadStart( CountRecordsThrough ) );
				ThrowBackgroundException();

				// The count from the first dialog becomes the progress maximum for the second. The
				// second dialog is reached only if counting stored no error.
				frm.MaxValue = m_nTotalRecordsToDelete;
				frm.ShowDialog( frmOwner, new ThreadStart( DeleteRecordsThrough ) );
				ThrowBackgroundException();

				UpdateProgressEvent -= fnUpdateProgress;
			}
		}

		public TimeSpan ElapsedTime
		{
			get
			{
				// Measured from when the object was built, because m_dtmStart is set at field
				// initialisation.
				return DateTime.Now - m_dtmStart;
			}
		}

        public void OnCancel( object sender, EventArgs e )
		{
			m_bCancel = true;
		}

		private void ThrowBackgroundException()
		{
			if( m_oBackgroundException != null )
			{
				throw m_oBackgroundException;
			}
		}

		private void DeleteAllRecords()
		{
			try
			{
				// The stored error is cleared first, so an error from an earlier step is not
				// rethrown again.
				m_oBackgroundException = null;
				using( KdoDatabaseWrap oDB = new KdoDatabaseWrap() )
				{
					using( KdoCommandWrap oCommand = oDB.GetNewCommand( "procDeleteAllStats" ) )
					{
						oCommand.Execute( false );
					}
				}
			}
			catch( System.Runtime.InteropServices.COMException oException )
			{
				m_oBackgroundException = oException;
			}
		}

		private void CountRecordsThrough()
		{
			try
			{
				m_oBackgroundException = null;
				using( KdoDatabaseWrap oDB = new KdoDatabaseWrap() )
				{
					using( KdoCommandWrap oCommand = oDB.GetNewCommand( "procCountStatsRecords" ) )
					{
						oCommand.AddParameter( "ThruDate", m_dtmDeleteThrough, 0 );
						// The first field of the returned recordset is read as the number of
						// records to delete.
						m_nTotalRecordsToDelete = ( ( IKdoRecordset )oCommand.OpenRecordset() ).get_FieldValueLong( 0 );
					}
				}
			}
			catch( System.Runtime.InteropServices.COMException oException )
			{
				m_oBackgroundException = oException;
			}
		}

		private void DeleteRecordsThrough()
		{
			if( m_bCancel )
			{
				return;
			}

			try
			{
				m_oBackgroundException = null;
				using( KdoDatabaseWrap oDB = new KdoDatabaseWrap() )
				{
					int nTotalDeletedRecords = 0;
					oDB.BeginTransaction();
					DeleteRecordsFromCommand( oDB, "procDeleteStatsModuleLaunch", ref nTotalDeletedRecords );
					DeleteRecordsFromCommand( oDB, "procDeleteStatsBatchModule", ref nTotalDeletedRecords );
					DeleteRecordsFromCommand( oDB, "procDeleteStatsBatch", ref nTotalDeletedRecords );
					DeleteRecordsFromCommand( oDB, "procDeleteStatsFormType", ref nTotalDeletedRecords );
					// On cancel the method returns before CommitTransaction, and disposing oDB
					// then rolls back the deletions already made.
					if( m_bCancel )
					{
						return;
					}
					oDB.CommitTransaction();
				}
			}
			catch( System.Runtime.InteropServices.COMException oException )
			{
				m_oBackgroundException = oException;
			}
		}

		private void DeleteRecordsFromCommand( KdoDatabaseWrap oDb, string strCommand, ref int nTotalDeletedRecords )
		{
			using( KdoCommandWrap oCommand = oDb.GetNewCommand( strCommand ) )
			{
				oCommand.AddParameter( "ThruDate", m_dtmDeleteThrough, 0 );
				int nRows = cm_nRecordsPerCall;
				// For example, 2500 matching rows give calls returning 1000, 1000 and 500. The
				// loop stops after 500 because it is below 1000, having added 2500 to the total.
				while( !m_bCancel && nRows >= cm_nRecordsPerCall )
				{
					nRows = oCommand.Execute( true );
					// A negative row count is treated as zero, which also ends the loop.
					if( nRows < 0 )
					{
						nRows = 0;
					}
					nTotalDeletedRecords += nRows;
					if( UpdateProgressEvent != null )
					{
						// The total is cumulative across all four procedures, so progress keeps
						// rising toward the earlier count.
						UpdateProgressEvent( nTotalDeletedRecords );
					}
				}
			}
		}
	}


	/// <summary>
	/// Provides a wrapper that connects to the statistical database.
	/// </summary>
	public class KdoDatabaseWrap : IDisposable
	{
		/// <summary>
		/// The database interface to be used
		/// </summary>
		private IKdoDatabase m_oDatabase;

		/// <summary>
		/// Initializes a new instance of the <see cref="KdoDatabaseWrap"/> class.
		/// </summary>
		public KdoDatabaseWrap()
		{
			m_oDatabase = new KdoDatabaseClass();
			m_oDatabase.ActivatePassword = "<DATABASE_ACTIVATE_PASSWORD>";
			// ActivatePassword is set before Open, so the connection opens with it in place.
			m_oDatabase.Open();
		}

		/// <summary>
		/// Closes the database and releases it.
		/// </summary>
		/// <remarks>
		/// If the object is open, it is closed. Whether or not the object is open,
		/// any underlying unmanaged resources are released.
		/// </remarks>
		public void Dispose()
		{
			if( m_oDatabase != null )
			{
				// An open transaction is rolled back before closing, so anything not committed is
				// undone when the wrapper is disposed.
				if( m_oDatabase.IsOpen )
				{
					if( m_oDatabase.IsInTransaction )
					{
						m_oDatabase.RollbackTransaction();
					}
					m_oDatabase.Close();
				}
				if( System.Runtime.InteropServices.Marshal.IsComObject( m_oDatabase ) ) System.Runtime.InteropServices.Marshal.ReleaseComObject( m_oDatabase );
				// The field is set to null, so a repeated Dispose does nothing.
				m_oDatabase = null;
			}
		}

		/// <summary>
		/// Gets a new wrapped <see cref="KdoCommandWrap"/> for the specified command
		/// </summary>
		/// <param name="pszCommand">The command name.</param>
		/// <returns>The wrapped command.</returns>
		public KdoCommandWrap GetNewCommand( string pszCommand )
		{
			// Every command is created as a stored procedure call, so strCommand must name a
			// procedure.
			return new KdoCommandWrap( m_oDatabase.GetNewCommand( pszCommand, CommandType.kCommandProcedure ) );
		}

		/// <summary>
		/// Begins the database transaction.
		/// </summary>
		public void BeginTransaction()
		{
			m_oDatabase.BeginTransaction();
		}

		/// <summary>
		/// Commits the database transaction.
		/// </summary>
		public void CommitTransaction()
		{
			m_oDatabase.CommitTransaction();
		}
	}
}
