/*
 * Declares a small dual COM interface whose getters return toggle-patch settings through in/out
 * 32-bit integers, plus one parameterless check.
 */
namespace Galtarix.VrsInfo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    [Guid("A8044DDD-1C4E-4D0B-A83B-D2D87F9E567D"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual), ComImport]
    public interface IVRSInfoTP
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void GetTogglePatchEnable(ref int pbEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void GetTogglePatchSide(ref int pbBothSides);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetTogglePatchStartMode(ref int pbBitonalStartMode);
        /// <summary>
        /// With no return value and no PreserveSig, the result can only be observed as an exception
        /// raised from a failing HRESULT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void IsVRSRunning();
    }
}
