/*
 * Wraps an object so that Dispose, explicit or via using, calls Marshal.ReleaseComObject, doing
 * nothing when it is null or not COM.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.DBLookup
{
	/// <summary>
	/// Description of ComDisposer.
	/// </summary>
	class ComDisposer : IDisposable
	{
		public ComDisposer(object comObject)
		{
			this.comObject = comObject;
		}
		object comObject;
		#region IDisposable implementation
		public void Dispose()
		{
			if (comObject != null && Marshal.IsComObject(comObject))
				Marshal.ReleaseComObject(comObject);
		}
		#endregion
	}
}
