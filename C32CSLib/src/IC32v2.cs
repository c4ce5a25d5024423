using System.Runtime.InteropServices;

namespace C32CSLib
{

	/// <summary>
	/// Second version of the engine's command interface. Every call returns the engine result as a
	/// number: 0 for success, otherwise a C32CS or Courier code (for example 7 busy, 10 wrong
	/// parameters, 529 no data). Out values come back through the ref parameters as boxed VARIANTs.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IC32v2
	{
		/// <summary>
		/// Opens the port (for example "COM1" with "19200,e,8,1", or a TNLC= tunnel string with an
		/// empty settings string).
		/// </summary>
		[DispId(1)]
		int OpenComms(string Port, string Settings);

		[DispId(2)]
		int CloseComms();

		/// <summary>
		/// The seven values in the order the wrapper keeps them: busy hold-off, busy count, reset
		/// response time, response time, try count, transmit delay and global transmit time.
		/// </summary>
		[DispId(3)]
		int SetTransactionManagementValues(int BusyHoldOff, int BusyCount, int ResetResponseTime, int ResponseTime, int TryCount, int TransmitDelay, int GlobalTransmitTime);

		/// <summary>
		/// Reads a cell: DataType is the Courier type byte, Length the number of data bytes and
		/// Value a byte array of the data bytes.
		/// </summary>
		[DispId(4)]
		int GetValue(byte Address, int CellRef, ref object DataType, ref object Length, ref object Value);

		/// <summary>
		/// Sends a block of any length to a cell. The engine returns at once and raises
		/// DataCollectionFinished when the block has been taken.
		/// </summary>
		[DispId(5)]
		int SetBlockedValue(byte Address, int CellRef, byte[] Data);

		/// <summary>
		/// Starts reading the configuration of the disturbance record selected by RecordNumber (a
		/// Courier value). The data call returns 7 until it is ready, and DataCollectionFinished
		/// follows.
		/// </summary>
		[DispId(6)]
		int GetDisturbanceRecordConfiguration(byte Address, byte[] RecordNumber);

		[DispId(7)]
		int GetDisturbanceRecordConfigurationData(ref object GenericRefs, ref object GenericData, ref object AnalogueChannels, ref object BinaryChannels);

		[DispId(8)]
		int GetDisturbanceRecordValues(byte Address);

		[DispId(9)]
		int GetDisturbanceRecordValuesData(ref object ChannelRefs, ref object ChannelData);

		/// <summary>
		/// Writes several cells at once; Values holds one Courier value (byte array) per
		/// reference. DataCollectionFinished follows, then SetValuesData gives one Courier reply
		/// per cell.
		/// </summary>
		[DispId(10)]
		int SetValues(byte Address, short[] CellRefs, object Values);

		[DispId(11)]
		int SetValuesData(ref object ReplyCodes);

		[DispId(12)]
		int ResetCell(byte Address, int CellRef);
	}
}
