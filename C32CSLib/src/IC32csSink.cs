/*
 * Declares a COM dual interface with four void methods, each taking its arguments as VARIANTs,
 * with bodies supplied by the COM runtime.
 */
namespace C32CSLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The GUID and each DispId must match the registered type library, or IDispatch calls fail.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("9A69E99C-E86F-455D-B971-355C1139963E")]
    public interface IC32csSink
    {
        /// <summary>
        /// Declaration order fixes vtable slots, so reordering these methods breaks early-bound
        /// callers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
        void Progress([MarshalAs(UnmanagedType.Struct)] object CurrentStep, [MarshalAs(UnmanagedType.Struct)] object TotalStep);
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall)]
        void DataCollectionFinished([MarshalAs(UnmanagedType.Struct)] object Status);
        [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall)]
        void DataCollectionAborted([MarshalAs(UnmanagedType.Struct)] object Status);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)]
        void TAPIMessage([MarshalAs(UnmanagedType.Struct)] object Status);
    }
}
