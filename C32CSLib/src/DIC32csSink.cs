/*
 * Declares a dispatch-only COM callback interface for progress, finish, abort and TAPIMessage
 * notifications, and one delegate type per callback so that managed handlers share each callback's
 * signature.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace C32CSLib
{

	/// <summary>
	/// Calls arrive through IDispatch, so each member is selected by its DispId value rather than
	/// by its position or name.
	/// </summary>
	[Guid("9A69E99E-E86F-455D-B971-355C1139963E"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
	[ComImport]
	public interface DIC32csSink
	{
		/// <summary>
		/// Each argument is marshalled as a VARIANT, so the handler receives an object whose
		/// concrete type the caller decides.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void Progress([MarshalAs(UnmanagedType.Struct)] object CurrentStep, [MarshalAs(UnmanagedType.Struct)] object TotalStep);
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DataCollectionFinished([MarshalAs(UnmanagedType.Struct)] object Status);
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void DataCollectionAborted([MarshalAs(UnmanagedType.Struct)] object Status);
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void TAPIMessage([MarshalAs(UnmanagedType.Struct)] object Status);
	}

	/// <summary>
	/// ComVisible(false) hides these delegates from COM, and each one mirrors one interface
	/// method's parameters.
	/// </summary>
	[ComVisible(false)]
	public delegate void DIC32csSink_DataCollectionAbortedEventHandler([MarshalAs(UnmanagedType.Struct)] object Status);

	[ComVisible(false)]
	public delegate void DIC32csSink_DataCollectionFinishedEventHandler([MarshalAs(UnmanagedType.Struct)] object Status);

	[ComVisible(false)]
	public delegate void DIC32csSink_ProgressEventHandler([MarshalAs(UnmanagedType.Struct)] object CurrentStep, [MarshalAs(UnmanagedType.Struct)] object TotalStep);

	[ComVisible(false)]
	public delegate void DIC32csSink_TAPIMessageEventHandler([MarshalAs(UnmanagedType.Struct)] object Status);
}
