/*
 * Document states numbered 1 (DS_PENDING) through 5 (DS_HUNG), each one above the last.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	[Guid("D3326B81-8236-4BFE-9EBE-FCC98FF4AC88")]
	public enum CaptureDocStatus
	{
		DS_PENDING = 1,
		DS_ACTIVE,
		DS_FINISHED,
		DS_FINISHEDHADERRORS,
		DS_HUNG
	}
}
