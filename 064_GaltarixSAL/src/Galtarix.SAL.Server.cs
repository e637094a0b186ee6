/*
 * Runs a background worker that calls BackgroundFlush on a shared license implementation object
 * each time it does work. The delay interval and normal thread priority go to the
 * SABackgroundWorker base. The worker starts itself from its constructor.
 */
using System;

using Galtarix.SAL;
using Galtarix.SAL.Client;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;

using Galtarix.SAL.Common;
using Galtarix.SAL.Server.Constants;

using System.Threading;




using System.ServiceModel;

using ACLicInf;

using System.Runtime.Serialization.Formatters.Soap;

namespace Galtarix.SAL
{
    #region Background Worker

    internal class LicFlushWorker : SABackgroundWorker
    {
        private CLicInterfaceImpClass m_Imp;

        internal LicFlushWorker(CLicInterfaceImpClass oImp, TimeSpan oDelayTime) :
            base(oDelayTime, ThreadPriority.Normal)
        {
            m_Imp = oImp;
            // OnStart is called only after m_Imp is assigned, so the first DoWork already has the
            // implementation to flush.
            OnStart();
        }

        protected override void HandleException(Exception oException)
        {
        }

        protected override String GetBackgroundThreadName()
        {
            return "LicSrv-License-Background-Worker";
        }

        protected override Boolean DoWork()
        {
            m_Imp.BackgroundFlush();
            return false;
        }
    }

    #endregion
}
