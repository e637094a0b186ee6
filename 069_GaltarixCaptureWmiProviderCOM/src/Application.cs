/*
 * Exposes one published capture application to COM clients by forwarding every property read,
 * property write and Revoke call to an inner WmiProvider application object. Instances are built
 * only inside this assembly, where InstrumentationProvider.PublishApplication fills the inner
 * reference before handing the wrapper out.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("FE4B461B-9BC2-4ea9-A832-C72EF872A15A")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public sealed class Application : IApplication
    {
        /// <summary>
        /// The inner object that does the real work stays null until PublishApplication assigns it,
        /// so any member called before that throws NullReferenceException.
        /// </summary>
        internal Galtarix.Capture.WmiProvider.IApplication application;

        /// <summary>
        /// Internal, so COM clients and other assemblies cannot create an unwrapped instance and
        /// must obtain one through PublishApplication.
        /// </summary>
        internal Application()
        {
        }

        #region IApplication Members

        public UInt32 QueueId
        {
            get { return application.QueueId; }
        }

        public string CaptureUserName
        {
            get { return application.CaptureUserName; }
            set { application.CaptureUserName = value; }
        }

        public UInt32 BatchesCompleted
        {
            get { return application.BatchesCompleted; }
            set { application.BatchesCompleted = value; }
        }

        public UInt32 DocumentsCompleted
        {
            get { return application.DocumentsCompleted; }
            set { application.DocumentsCompleted = value; }
        }

        public UInt32 PagesCompleted
        {
            get { return application.PagesCompleted; }
            set { application.PagesCompleted = value; }
        }

        public UInt32 BatchesRejected
        {
            get { return application.BatchesRejected; }
            set { application.BatchesRejected = value; }
        }

        public string ActiveBatchName
        {
            get { return application.ActiveBatchName; }
            set { application.ActiveBatchName = value; }
        }

        public void Revoke()
        {
            application.Revoke();
        }

        #endregion
    }
}
