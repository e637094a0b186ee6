/*
 * Exposes six COM-visible wrapper classes, each owning one instance of the same-named class in
 * Galtarix.CaptureDataObjects and forwarding Seize, Relinquish and Dispose to it unchanged. Each
 * wrapper creates its inner object when it is constructed and adds no checks, state or ordering
 * rules of its own. COM clients reach the wrappers only through the matching IUnknown-based
 * interfaces declared below.
 */
using System.Runtime.InteropServices;
using Galtarix.CaptureDataObjects;


namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// ClassInterfaceType.None generates no class interface, so COM callers can reach these members
    /// only through IPublishSemaphore.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
	public class PublishSemaphore : IPublishSemaphore
    {
		/// <summary>
		/// The name string, null included, is passed straight to the inner semaphore; any
		/// validation happens there, not here.
		/// </summary>
		public void Seize(string strName)
		{ publishSemaphore.Seize(strName); }
		public void Relinquish()
		{ publishSemaphore.Relinquish(); }
		/// <summary>
		/// Neither this class nor its interface implements IDisposable, so a .NET using block won't
		/// call this; callers must invoke Dispose explicitly to reach the inner object's Dispose.
		/// </summary>
		public void Dispose()
		{ publishSemaphore.Dispose(); }
		/// <summary>
		/// Each wrapper gets its own inner instance, created by this initializer at construction,
		/// so two COM objects never share one inner semaphore through this class.
		/// </summary>
		Galtarix.CaptureDataObjects.PublishSemaphore publishSemaphore = new Galtarix.CaptureDataObjects.PublishSemaphore();
	}

    [ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	public class AdminSemaphore : IAdminSemaphore
	{
		/// <summary>
		/// Unlike the other wrappers, Seize takes no key, so every call goes to the single inner
		/// AdminSemaphore unchanged.
		/// </summary>
		public void Seize()
		{ adminSemaphore.Seize(); }
		public void Relinquish()
		{ adminSemaphore.Relinquish(); }
		public void Dispose()
		{ adminSemaphore.Dispose(); }
		Galtarix.CaptureDataObjects.AdminSemaphore adminSemaphore = new Galtarix.CaptureDataObjects.AdminSemaphore();
	}

    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
	public class FieldTypeSemaphore : IFieldTypeSemaphore
	{
		/// <summary>
		/// The integer ID is forwarded as is, with no range check, so zero or negative values reach
		/// the inner object unchanged.
		/// </summary>
		public void Seize(int nFieldTypeID)
		{ fieldTypeSemaphore.Seize(nFieldTypeID); }
		public void Relinquish()
		{ fieldTypeSemaphore.Relinquish(); }
		public void Dispose()
		{ fieldTypeSemaphore.Dispose(); }
		Galtarix.CaptureDataObjects.FieldTypeSemaphore fieldTypeSemaphore = new Galtarix.CaptureDataObjects.FieldTypeSemaphore();
	}

    [ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	public class DocumentClassSemaphore : IDocumentClassSemaphore
	{
		public void Seize(int nDocumentClassID)
		{ documentClassSemaphore.Seize(nDocumentClassID); }
		public void Relinquish()
		{ documentClassSemaphore.Relinquish(); }
		public void Dispose()
		{ documentClassSemaphore.Dispose(); }
		Galtarix.CaptureDataObjects.DocumentClassSemaphore documentClassSemaphore = new Galtarix.CaptureDataObjects.DocumentClassSemaphore();
	}

    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
	public class FolderClassSemaphore : IFolderClassSemaphore
	{
		public void Seize(int nFolderClassID)
		{ folderClassSemaphore.Seize(nFolderClassID); }
		public void Relinquish()
		{ folderClassSemaphore.Relinquish(); }
		public void Dispose()
		{ folderClassSemaphore.Dispose(); }
		Galtarix.CaptureDataObjects.FolderClassSemaphore folderClassSemaphore = new Galtarix.CaptureDataObjects.FolderClassSemaphore();
	}

    [ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	public class BatchClassSemaphore : IBatchClassSemaphore
	{
		public void Seize(int nBatchClassID)
		{ batchClassSemaphore.Seize(nBatchClassID); }
		public void Relinquish()
		{ batchClassSemaphore.Relinquish(); }
		public void Dispose()
		{ batchClassSemaphore.Dispose(); }
		Galtarix.CaptureDataObjects.BatchClassSemaphore batchClassSemaphore = new Galtarix.CaptureDataObjects.BatchClassSemaphore();
	}

    /// <summary>
    /// InterfaceIsIUnknown exposes these interfaces as vtable-only IUnknown derivatives, so script
    /// clients that need IDispatch late binding cannot call them.
    /// </summary>
    [InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
    [ComVisible(true)]
	public interface IAdminSemaphore
	{
		void Seize();
		void Relinquish();
		void Dispose();
	}

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
	public interface IBatchClassSemaphore
	{
		void Seize(int nBatchClassID);
		void Relinquish();
		void Dispose();
	}

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
	public interface IDocumentClassSemaphore
	{
		void Seize(int nDocumentClassID);
		void Relinquish();
		void Dispose();
	}

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
	public interface IFieldTypeSemaphore
	{
		void Seize(int nFieldTypeID);
		void Relinquish();
		void Dispose();
	}

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
	public interface IFolderClassSemaphore
	{
		void Seize(int nFolderClassID);
		void Relinquish();
		void Dispose();
	}

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
	public interface IPublishSemaphore
	{
		/// <summary>
		/// With default COM marshaling the string parameter crosses the boundary as a BSTR.
		/// </summary>
		void Seize(string strName);
		void Relinquish();
		void Dispose();
	}
}
