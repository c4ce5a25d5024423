using System.Runtime.InteropServices;

namespace C32CSLib
{

	/// <summary>
	/// Managed view of the DIC32csSink source interface: one event per sink callback, typed by the
	/// DIC32csSink_*EventHandler delegates. DIC32csSink_EventProvider implements it for the COM
	/// component; a managed engine implements it by raising the events itself.
	/// </summary>
	[ComEventInterface(typeof(DIC32csSink), typeof(DIC32csSink_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden), ComVisible(false)]
	public interface DIC32csSink_Event
	{
		/// <summary>
		/// Steps of a long operation; both arguments are numbers boxed to object.
		/// </summary>
		event DIC32csSink_ProgressEventHandler Progress;

		/// <summary>
		/// Raised once when an asynchronous engine call has finished. Status is the numeric
		/// result, 0 for success.
		/// </summary>
		event DIC32csSink_DataCollectionFinishedEventHandler DataCollectionFinished;

		event DIC32csSink_DataCollectionAbortedEventHandler DataCollectionAborted;

		event DIC32csSink_TAPIMessageEventHandler TAPIMessage;
	}
}
