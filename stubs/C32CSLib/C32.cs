// Stand-in, not the real product: replaces the C32 Courier comms engine, a native COM server that
// talks to a protection relay over a serial port or an Ethernet tunnel. This managed class
// implements the interop's IC32v2 and DIC32csSink_Event and the engine calls the c32cs wrapper
// makes, and answers them from a simulated relay (Relay.cs) held in memory. The relay's starting
// contents are read from relay.txt beside this assembly, or from the file named by the
// environment variable C32_RELAY_FILE or by C32.RelayFile. Any port name is accepted; nothing
// touches a port or the network.
using System;
using System.IO;
using System.Linq;
using System.Threading;

namespace C32CSLib
{
    /// <summary>
    /// One engine per port. Every engine of the process talks to the same relay, so what one
    /// connection sends another one reads back; the password entry belongs to the connection and
    /// ends when it closes. Results are C32CS codes: 0 ok, 7 busy, 8 no response (port closed or
    /// another address), 10 wrong parameters, 14 no strings, 529 no data, 1041 verify failed or
    /// wrong password, 1297 not a setting, 1553 password required, 2321 invalid command.
    /// </summary>
    public class C32 : IC32v2, DIC32csSink_Event
    {
        static readonly object sLock = new object();
        static string sRelayFile;
        static Relay sRelay;

        bool mOpen, mPasswordEntered;
        volatile bool mBusy;
        string[] mStrings;
        object[] mColumn, mRecordConfiguration, mRecordValues;
        int[] mReplies;

        public event DIC32csSink_ProgressEventHandler Progress;
        public event DIC32csSink_DataCollectionFinishedEventHandler DataCollectionFinished;
        public event DIC32csSink_DataCollectionAbortedEventHandler DataCollectionAborted;
        public event DIC32csSink_TAPIMessageEventHandler TAPIMessage;

        /// <summary>
        /// The relay data file. Setting it (even to the same path) makes the next call start from
        /// that file's contents again.
        /// </summary>
        public static string RelayFile
        {
            get
            {
                lock (sLock)
                {
                    string env = Environment.GetEnvironmentVariable("C32_RELAY_FILE");
                    return sRelayFile ?? (string.IsNullOrEmpty(env)
                        ? Path.Combine(Path.GetDirectoryName(typeof(C32).Assembly.Location), "relay.txt") : env);
                }
            }
            set { lock (sLock) { sRelayFile = value; sRelay = null; } }
        }

        static Relay Relay
        {
            get { lock (sLock) return sRelay ?? (sRelay = Relay.Load(RelayFile)); }
        }

        /// <summary>
        /// 0 when the port is open and the relay answers to this address.
        /// </summary>
        int Check(byte address)
        {
            return mOpen && address == Relay.Address ? Relay.OK : Relay.COMM_ERROR;
        }

        /// <summary>
        /// Finishes an asynchronous call: Progress and then DataCollectionFinished(status) are
        /// raised once, from a worker thread, after the call has returned.
        /// </summary>
        int Start(int status)
        {
            mBusy = true;
            ThreadPool.QueueUserWorkItem(delegate
            {
                Thread.Sleep(1);
                mBusy = false;
                var progress = Progress;
                if (progress != null) progress(1, 1);
                var finished = DataCollectionFinished;
                if (finished != null) finished(status);
            });
            return status;
        }

        #region IC32v2

        public int OpenComms(string Port, string Settings)
        {
            if (string.IsNullOrEmpty(Port)) return Relay.WRONG_PARAMETERS;
            lock (sLock) mOpen = !(mPasswordEntered = false);
            return Relay.OK;
        }

        public int CloseComms()
        {
            lock (sLock) mOpen = mPasswordEntered = false;
            return Relay.OK;
        }

        public int SetTransactionManagementValues(int BusyHoldOff, int BusyCount, int ResetResponseTime, int ResponseTime, int TryCount, int TransmitDelay, int GlobalTransmitTime)
        {
            return new[] { BusyHoldOff, BusyCount, ResetResponseTime, ResponseTime, TryCount, TransmitDelay, GlobalTransmitTime }.Any(v => v < 0)
                ? Relay.WRONG_PARAMETERS : Relay.OK;
        }

        public int GetValue(byte Address, int CellRef, ref object DataType, ref object Length, ref object Value)
        {
            lock (sLock)
            {
                int code = Check(Address);
                byte[] v = null;
                if (code == Relay.OK && Relay.IsBlockData(CellRef))
                {
                    code = Relay.ReadBlock(out v);
                    if (code != Relay.OK) return code;
                    DataType = 0x64;
                    Length = v.Length;
                    Value = v;
                    return code;
                }
                if (code == Relay.OK) code = Relay.ReadValue(CellRef, out v);
                if (code != Relay.OK) return code;
                DataType = (int)v[0];
                Length = (int)v[1];
                Value = v.Skip(2).Take(v[1]).ToArray();
                return code;
            }
        }

        public int SetBlockedValue(byte Address, int CellRef, byte[] Data)
        {
            int code;
            lock (sLock)
            {
                code = Check(Address);
                Start(code == Relay.OK ? Relay.WriteBlock(CellRef, Data, mPasswordEntered) : code);
            }
            return code;
        }

        public int GetDisturbanceRecordConfiguration(byte Address, byte[] RecordNumber)
        {
            lock (sLock)
            {
                mRecordConfiguration = null;
                int code = Check(Address);
                if (code == Relay.OK) code = Relay.RecordConfiguration(RecordNumber, out mRecordConfiguration);
                return code == Relay.OK ? Start(code) : code;
            }
        }

        public int GetDisturbanceRecordConfigurationData(ref object GenericRefs, ref object GenericData, ref object AnalogueChannels, ref object BinaryChannels)
        {
            if (mBusy) return 7;
            if (mRecordConfiguration == null) return Relay.NO_DATA;
            GenericRefs = mRecordConfiguration[0];
            GenericData = mRecordConfiguration[1];
            AnalogueChannels = mRecordConfiguration[2];
            BinaryChannels = mRecordConfiguration[3];
            return Relay.OK;
        }

        public int GetDisturbanceRecordValues(byte Address)
        {
            lock (sLock)
            {
                mRecordValues = null;
                int code = Check(Address);
                if (code == Relay.OK) code = Relay.RecordValues(out mRecordValues);
                return code == Relay.OK ? Start(code) : code;
            }
        }

        public int GetDisturbanceRecordValuesData(ref object ChannelRefs, ref object ChannelData)
        {
            if (mBusy) return 7;
            if (mRecordValues == null) return Relay.NO_DATA;
            ChannelRefs = mRecordValues[0];
            ChannelData = mRecordValues[1];
            return Relay.OK;
        }

        /// <summary>
        /// Writes each cell as SetValue would; SetValuesData then gives one Courier reply per
        /// cell (0 ok, 2 no such cell, 4 out of limits, 5 not a setting, 6 password required).
        /// </summary>
        public int SetValues(byte Address, short[] CellRefs, object Values)
        {
            var values = Values as Array;
            if (CellRefs == null || values == null || values.Length != CellRefs.Length) return Relay.WRONG_PARAMETERS;
            lock (sLock)
            {
                mReplies = null;
                int code = Check(Address);
                if (code == Relay.OK)
                    mReplies = CellRefs.Select((r, i) => Relay.Write(r, values.GetValue(i) as byte[], ref mPasswordEntered))
                        .Select(c => c == Relay.OK ? 0 : (c & 0xFF) == 17 ? c >> 8 : 255).ToArray();
                Start(code);
                return code;
            }
        }

        public int SetValuesData(ref object ReplyCodes)
        {
            if (mBusy) return 7;
            if (mReplies == null) return Relay.NO_DATA;
            ReplyCodes = mReplies;
            return Relay.OK;
        }

        public int ResetCell(byte Address, int CellRef)
        {
            lock (sLock)
            {
                int code = Check(Address);
                return code == Relay.OK ? Relay.Reset(CellRef, mPasswordEntered) : code;
            }
        }

        #endregion

        #region Calls made on the engine directly

        public int GetText(byte Address, int CellRef, ref object Text)
        {
            lock (sLock)
            {
                int code = Check(Address);
                Cell cell = code == Relay.OK ? Relay.Find(CellRef) : null;
                if (code != Relay.OK) return code;
                if (cell == null) return Relay.NO_DATA;
                Text = cell.Text.Clone();
                return Relay.OK;
            }
        }

        /// <summary>
        /// Limits are value, minimum, maximum, step and multiplier, each a Courier value (FF 00
        /// where the cell has none).
        /// </summary>
        public int GetSettingLimits(byte Address, int CellRef, ref object Limits)
        {
            lock (sLock)
            {
                int code = Check(Address);
                Cell cell = code == Relay.OK ? Relay.Find(CellRef) : null;
                if (code != Relay.OK) return code;
                if (cell == null) return Relay.NO_DATA;
                if (!cell.Setting) return Relay.NO_SETTING;
                Limits = Relay.Limits(cell);
                return Relay.OK;
            }
        }

        public int GetStrings(byte Address, int CellRef)
        {
            lock (sLock)
            {
                mStrings = null;
                int code = Check(Address);
                Cell cell = code == Relay.OK ? Relay.Find(CellRef) : null;
                if (code != Relay.OK) return code;
                if (cell == null) return Relay.NO_DATA;
                if (cell.Strings == null || cell.Strings.Length == 0) return Relay.NO_STRINGS;
                mStrings = (string[])cell.Strings.Clone();
                return Relay.OK;
            }
        }

        public int GetStringsData(ref object Strings)
        {
            if (mStrings == null) return Relay.NO_DATA;
            Strings = mStrings;
            return Relay.OK;
        }

        public int SetValue(byte Address, int CellRef, byte[] Value)
        {
            lock (sLock)
            {
                int code = Check(Address);
                return code == Relay.OK ? Relay.Write(CellRef, Value, ref mPasswordEntered) : code;
            }
        }

        public int ChangeSetting(byte Address, int CellRef, byte[] Value)
        {
            return SetValue(Address, CellRef, Value);
        }

        public int AbortCommand()
        {
            if (mBusy)
            {
                mBusy = false;
                var aborted = DataCollectionAborted;
                if (aborted != null) ThreadPool.QueueUserWorkItem(delegate { aborted(Relay.OK); });
            }
            return Relay.OK;
        }

        /// <summary>
        /// The relay at OldAddress takes NewAddress when SerialNumber is its own (else 2, serial
        /// rejected).
        /// </summary>
        public int ChangeDeviceAddress(byte OldAddress, byte NewAddress, string SerialNumber)
        {
            lock (sLock)
            {
                int code = Check(OldAddress);
                if (code != Relay.OK) return code;
                if (SerialNumber != Relay.Serial) return 2;
                if (NewAddress == 0 || NewAddress == 255) return Relay.WRONG_PARAMETERS;
                Relay.Address = NewAddress;
                return Relay.OK;
            }
        }

        /// <summary>
        /// Columns are those with a heading cell (row 00): their numbers and heading texts.
        /// </summary>
        public int GetColumnHeadings(byte Address)
        {
            lock (sLock)
            {
                mColumn = null;
                int code = Check(Address);
                if (code != Relay.OK) return code;
                var headings = Relay.Cells.Values.Where(c => (c.Ref & 0xFF) == 0).ToList();
                if (headings.Count == 0) return Relay.NO_DATA;
                mColumn = new object[] { headings.Select(c => (byte)(c.Ref >> 8)).ToArray(), headings.Select(c => (object)c.Text.Clone()).ToArray() };
                return Relay.OK;
            }
        }

        public int GetColumnHeadingsData(ref object Columns, ref object Texts)
        {
            if (mColumn == null || mColumn.Length != 2) return Relay.NO_DATA;
            Columns = mColumn[0];
            Texts = mColumn[1];
            return Relay.OK;
        }

        public int GetColumnValues(byte Address, byte Column)
        {
            return ReadColumn(Address, Column, false);
        }

        public int GetColumnValuesData(ref object CellRefs, ref object Values)
        {
            if (mColumn == null || mColumn.Length != 2) return Relay.NO_DATA;
            CellRefs = mColumn[0];
            Values = mColumn[1];
            return Relay.OK;
        }

        public int GetColumnTextAndValues(byte Address, byte Column)
        {
            return ReadColumn(Address, Column, true);
        }

        public int GetColumnTextAndValuesData(ref object CellRefs, ref object Texts, ref object Values)
        {
            if (mColumn == null || mColumn.Length != 3) return Relay.NO_DATA;
            CellRefs = mColumn[0];
            Texts = mColumn[1];
            Values = mColumn[2];
            return Relay.OK;
        }

        /// <summary>
        /// Every cell of the column in row order: references (as Int16), texts if asked, and
        /// values (Nothing for a cell without one).
        /// </summary>
        int ReadColumn(byte address, byte column, bool withText)
        {
            lock (sLock)
            {
                mColumn = null;
                int code = Check(address);
                if (code != Relay.OK) return code;
                var cells = Relay.Column(column);
                if (cells.Count == 0) return Relay.NO_DATA;
                var refs = cells.Select(c => unchecked((short)c.Ref)).ToArray();
                var values = cells.Select(c => c.Value == null ? null : (object)c.Value.Clone()).ToArray();
                mColumn = withText ? new object[] { refs, cells.Select(c => (object)c.Text.Clone()).ToArray(), values } : new object[] { refs, values };
                return Relay.OK;
            }
        }

        /// <summary>
        /// Sets the relay clock (cell 0801) to a Courier date/time value.
        /// </summary>
        public int SetRealTime(byte Address, byte[] Time)
        {
            if (Time == null || Time.Length != 9 || Time[0] != 0x3C || Time[1] != 7) return Relay.WRONG_PARAMETERS;
            lock (sLock)
            {
                int code = Check(Address);
                if (code == Relay.OK) Relay.SetClock(Time);
                return code;
            }
        }

        /// <summary>
        /// Extracts the oldest new event: its type, its time, text and value (Courier values) and
        /// More = 1 while newer events remain. 529 when there is none.
        /// </summary>
        public int GetEvent(byte Address, ref object EventType, ref object EventData, ref object More)
        {
            lock (sLock)
            {
                int type;
                object data;
                byte more;
                int code = Check(Address);
                if (code == Relay.OK) code = Relay.NextEvent(out type, out data, out more);
                else return code;
                if (code != Relay.OK) return code;
                EventType = type;
                EventData = data;
                More = more;
                return code;
            }
        }

        /// <summary>
        /// Availability 2 (compressed record) while a disturbance record has not been extracted,
        /// else 0.
        /// </summary>
        public int TestAvailableDisturbanceRecord(byte Address, ref object Availability)
        {
            lock (sLock)
            {
                int code = Check(Address);
                if (code == Relay.OK) Availability = (byte)(Relay.RecordsPending ? 2 : 0);
                return code;
            }
        }

        /// <summary>
        /// The status byte from the data file, with the event flag (20) while new events wait and
        /// the disturbance flag (01) while a record has not been extracted.
        /// </summary>
        public int GetDeviceStatus(byte Address, ref object Status)
        {
            lock (sLock)
            {
                int code = Check(Address);
                if (code == Relay.OK)
                    Status = (byte)(Relay.Status | (Relay.EventsPending ? 0x20 : 0) | (Relay.RecordsPending ? 0x01 : 0));
                return code;
            }
        }

        #endregion
    }
}
