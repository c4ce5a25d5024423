// Stand-in, not the real product: the simulated Courier relay behind the C32 engine stand-in
// (C32.cs). It holds cells, password, address, clock, status, event, fault and disturbance
// records and block-transfer slots in memory, loaded from a plain data file (relay.txt; format in
// that file's header). Nothing here touches a port or the network.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace C32CSLib
{
    /// <summary>
    /// One menu cell: a 16-character text, an optional Courier value (type byte, length byte,
    /// data) and, for settings, the limits and option strings.
    /// </summary>
    internal sealed class Cell
    {
        public int Ref;
        public byte[] Text;
        public byte[] Value;
        /// <summary>
        /// The value from the data file: gives the type and length a setting takes even while
        /// the cell has no value to read (an empty slot's reference).
        /// </summary>
        public byte[] Template;
        public byte[] Min, Max, Step;
        public string[] Strings;
        public bool Setting, Protected, Resettable, Selector;
    }

    /// <summary>
    /// A record behind a selector cell (row 01 of its column): writing n to the selector puts
    /// page n's cells into the column. Disturbance record pages also carry channels and samples.
    /// </summary>
    internal sealed class Page
    {
        public List<Cell> Cells = new List<Cell>();
        public List<string[]> Analogue = new List<string[]>();
        public List<string> Digital = new List<string>();
        public List<string[]> Samples = new List<string[]>();
        public string TimeBase = "n:0.000001 s";
        public int Trigger;
        public bool Extracted;
    }

    internal sealed class Slot
    {
        public uint Version;
        public string Reference = "";
        public byte[] Data = new byte[0];
    }

    internal sealed class Relay
    {
        // C32CS result codes: a Courier reply n is reported as n * 256 + 17.
        public const int OK = 0, COMM_ERROR = 8, WRONG_PARAMETERS = 10, NO_STRINGS = 14,
            NO_DATA = 529, NO_VERIFY = 1041, NO_SETTING = 1297, NEED_PASSWORD = 1553, INVALID_CMD = 2321, PASSWORD_BLOCKED = 2833;

        const int CELL_PASSWORD = 0x0002, CELL_PLANT_REF = 0x0005, CELL_SELECT_EVT = 0x0101,
            CELL_CLOCK = 0x0801, CELL_DR_COLUMN = 0xBF02, CELL_BLOCK_COLUMN = 0xBF06;

        static readonly string[] Units = { "A", "V", "Deg", "Ohms", "W", "VA", "VAr", "m", "s", ":1", "C", "Hz", "%", "PU", "A2",
            "", "Wh", "VAh", "VArh", "mins", "S", "V/Hz", "Hz/s", "mi", "ft", "in", "hr", "d", "J", "A2s", "m/s", "rev/s", "K",
            "F", "F", "V/s", "wks", "mths", "yrs" };

        public byte Address = 1;
        public string Serial = "";
        public string Password = "AAAA";
        public bool Blocked;
        public byte Status;
        public int Frequency = 50;
        public readonly SortedDictionary<int, Cell> Cells = new SortedDictionary<int, Cell>();
        public readonly Dictionary<int, List<Page>> Pages = new Dictionary<int, List<Page>>();
        public readonly Dictionary<int, Page> Selected = new Dictionary<int, Page>();
        public readonly Dictionary<int, Slot> Slots = new Dictionary<int, Slot>();

        // Block transfer: 4 ready for download, 5 ready for upload, 6 finished, 7 error.
        int mTransferState;
        byte[] mPending;

        #region Loading

        public static Relay Load(string path)
        {
            var relay = new Relay();
            string section = "";
            Page page = null;
            Slot slot = null;
            int lineNo = 0;
            foreach (string raw in File.ReadAllLines(path))
            {
                lineNo++;
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                try
                {
                    if (line.StartsWith("["))
                    {
                        string[] head = line.Trim('[', ']').Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                        section = head[0].ToLowerInvariant();
                        if (section == "page")
                        {
                            int selector = Hex(head[1]);
                            if (!relay.Pages.ContainsKey(selector)) relay.Pages[selector] = new List<Page>();
                            relay.Pages[selector].Add(page = new Page());
                        }
                        else if (section == "slot")
                            relay.Slots[SlotKey(int.Parse(head[1]), int.Parse(head[2]))] = slot = new Slot();
                        continue;
                    }
                    int eq = line.IndexOf('=');
                    string[] cols = line.Split('|').Select(c => c.Trim()).ToArray();
                    if (eq > 0 && (cols.Length == 1 || line.IndexOf('|') > eq))
                    {
                        string key = line.Substring(0, eq).Trim().ToLowerInvariant(), val = line.Substring(eq + 1).Trim();
                        string[] parts = val.Split('|').Select(c => c.Trim()).ToArray();
                        if (section == "relay") relay.SetProperty(key, val);
                        else if (section == "slot") SetSlotProperty(slot, key, val);
                        else if (key == "analogue") page.Analogue.Add(parts);
                        else if (key == "digital") page.Digital.Add(val);
                        else if (key == "sample") page.Samples.Add(parts);
                        else if (key == "timebase") page.TimeBase = val;
                        else if (key == "trigger") page.Trigger = int.Parse(val);
                        else throw new FormatException("unknown key " + key);
                    }
                    else
                    {
                        Cell cell = ParseCell(cols);
                        if (section == "page") page.Cells.Add(cell);
                        else relay.Cells[cell.Ref] = cell;
                    }
                }
                catch (Exception ex)
                {
                    throw new FormatException(path + ":" + lineNo + ": " + ex.Message, ex);
                }
            }
            relay.RefreshSlotCells();
            return relay;
        }

        void SetProperty(string key, string val)
        {
            switch (key)
            {
                case "address": Address = byte.Parse(val); break;
                case "serial": Serial = val; break;
                case "password": Password = val; break;
                case "blocked": Blocked = val == "yes"; break;
                case "status": Status = Convert.ToByte(val, 16); break;
                case "frequency": Frequency = int.Parse(val); break;
                default: throw new FormatException("unknown key " + key);
            }
        }

        static void SetSlotProperty(Slot slot, string key, string val)
        {
            switch (key)
            {
                case "version":
                    string[] v = val.Split('.');
                    slot.Version = (uint.Parse(v[0]) << 8) | (v.Length > 1 ? uint.Parse(v[1]) : 0);
                    break;
                case "reference": slot.Reference = val; break;
                case "data": slot.Data = HexBytes(val); break;
                default: throw new FormatException("unknown key " + key);
            }
        }

        /// <summary>
        /// ref | text | value | min | max | step | strings (;-separated) | flags (s p r sel).
        /// </summary>
        static Cell ParseCell(string[] c)
        {
            Func<int, string> col = i => i < c.Length ? c[i] : "";
            var cell = new Cell { Ref = Hex(c[0]), Text = Text(col(1).PadRight(16)) };
            cell.Value = cell.Template = Literal(col(2));
            cell.Min = Literal(col(3));
            cell.Max = Literal(col(4));
            cell.Step = Literal(col(5));
            if (col(6).Length > 0) cell.Strings = col(6).Split(';').Select(s => s.Trim()).ToArray();
            string[] flags = col(7).Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            cell.Setting = flags.Contains("s") || cell.Min != null;
            cell.Protected = flags.Contains("p");
            cell.Resettable = flags.Contains("r");
            cell.Selector = flags.Contains("sel");
            return cell;
        }

        static int Hex(string s) { return Convert.ToInt32(s, 16); }

        static byte[] HexBytes(string s)
        {
            s = new string(s.Where(Uri.IsHexDigit).ToArray());
            return Enumerable.Range(0, s.Length / 2).Select(i => Convert.ToByte(s.Substring(i * 2, 2), 16)).ToArray();
        }

        /// <summary>
        /// A Courier value written as type:literal. t text, p password, u/i unsigned/signed integer,
        /// x indexed string, f binary flags, m menu reference, n number with unit, d date/time, h raw
        /// bytes; an optional length follows the letter (u2, t16). Empty or "-" means no value.
        /// </summary>
        public static byte[] Literal(string s)
        {
            if (s.Length == 0 || s == "-") return null;
            int colon = s.IndexOf(':');
            string kind = s.Substring(0, colon), body = s.Substring(colon + 1);
            int len = kind.Length > 1 ? int.Parse(kind.Substring(1)) : 0;
            switch (kind[0])
            {
                case 't': return Pack(0x18, Latin(len > 0 ? body.PadRight(len).Substring(0, len) : body));
                case 'p': return Pack(0x1C, Encoding.ASCII.GetBytes(body));
                case 'u': return Integer(0x24, len > 0 ? len : 2, long.Parse(body));
                case 'i': return Integer(0x28, len > 0 ? len : 2, long.Parse(body));
                case 'x': return Integer(0x50, len > 0 ? len : 1, long.Parse(body));
                case 'f': return Integer(0x20, len > 0 ? len : 2, Convert.ToInt64(body, 16));
                case 'm': return Integer(0x44, 2, Hex(body));
                case 'n':
                    string[] nu = body.Split(new[] { ' ' }, 2);
                    return Number(double.Parse(nu[0], CultureInfo.InvariantCulture), nu.Length > 1 ? nu[1] : "");
                case 'd':
                    return DateTimeValue(DateTime.ParseExact(body, new[] { "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss" },
                        CultureInfo.InvariantCulture, DateTimeStyles.None));
                case 'h': return HexBytes(body);
            }
            throw new FormatException("unknown value " + s);
        }

        #endregion

        #region Courier values

        public static readonly byte[] Null = { 0xFF, 0x00 };

        static byte[] Pack(byte type, byte[] data)
        {
            var v = new byte[data.Length + 2];
            v[0] = type;
            v[1] = (byte)data.Length;
            data.CopyTo(v, 2);
            return v;
        }

        static byte[] Latin(string s) { return s.Select(ch => (byte)ch).ToArray(); }

        static string Latin(byte[] b, int start, int count) { return new string(b.Skip(start).Take(count).Select(x => (char)x).ToArray()); }

        static byte[] Text(string s) { return Pack(0x18, Latin(s)); }

        public static byte[] Integer(byte type, int len, long n)
        {
            var data = new byte[len];
            for (int i = 0; i < len; i++) data[i] = (byte)(n >> (8 * i));
            return Pack(type, data);
        }

        /// <summary>
        /// Courier number: 15-bit magnitude (low byte first, sign in bit 7 of the high byte), power
        /// of ten biased by 126, unit index.
        /// </summary>
        static byte[] Number(double v, string unit)
        {
            long mantissa = 0, exponent = 0;
            if (v != 0)
            {
                exponent = (long)Math.Floor(Math.Log10(Math.Abs(v))) - 3;
                mantissa = (long)Math.Round(Math.Abs(v) / Math.Pow(10, exponent));
            }
            int u = Array.IndexOf(Units, unit);
            if (u < 0) throw new FormatException("unknown unit " + unit);
            return new byte[] { 0x2C, 4, (byte)mantissa, (byte)(((mantissa >> 8) & 0x7F) | (v < 0 ? 0x80L : 0L)), (byte)(exponent + 126), (byte)u };
        }

        static byte[] DateTimeValue(DateTime t)
        {
            int ms = t.Second * 1000 + t.Millisecond;
            return new byte[] { 0x3C, 7, (byte)ms, (byte)(ms >> 8), (byte)t.Minute, (byte)t.Hour, (byte)t.Day, (byte)t.Month, (byte)(t.Year - 2000) };
        }

        /// <summary>
        /// The number a value stands for (integers, indexed strings, flags, menu references,
        /// Courier numbers); NaN for text, dates and nulls.
        /// </summary>
        public static double Decode(byte[] v)
        {
            if (v == null || v.Length < 2 || v.Length < v[1] + 2) return double.NaN;
            switch (v[0])
            {
                case 0x20: case 0x24: case 0x44: case 0x50: case 0x28:
                    long n = 0;
                    for (int i = v[1] - 1; i >= 0; i--) n = (n << 8) | v[2 + i];
                    if (v[0] == 0x28 && v[1] > 0 && (v[1 + v[1]] & 0x80) != 0) n -= 1L << (8 * v[1]);
                    return n;
                case 0x2C:
                    if (v[1] < 4) return double.NaN;
                    double m = ((v[3] & 0x7F) << 8) | v[2];
                    return ((v[3] & 0x80) != 0 ? -m : m) * Math.Pow(10, v[4] - 126);
            }
            return double.NaN;
        }

        static byte[] Reencode(byte[] like, long n) { return Integer(like[0], like[1], n); }

        static int SlotKey(int domain, int subdomain) { return (domain << 16) | subdomain; }

        #endregion

        #region Cells

        public Cell Find(int cellRef)
        {
            Cell cell;
            return Cells.TryGetValue(cellRef & 0xFFFF, out cell) ? cell : null;
        }

        int BlockColumn
        {
            get
            {
                Cell c = Find(CELL_BLOCK_COLUMN);
                return c == null || c.Value == null ? -1 : (int)Decode(c.Value) & 0xFFC0;
            }
        }

        Slot SelectedSlot
        {
            get
            {
                Slot slot;
                int col = BlockColumn;
                Cell domain = Find(col | 0x04), sub = Find(col | 0x08);
                if (col < 0 || domain == null || sub == null) return null;
                return Slots.TryGetValue(SlotKey((int)Decode(domain.Value), (int)Decode(sub.Value)), out slot) ? slot : null;
            }
        }

        /// <summary>
        /// Shows the selected slot's version and reference in the version and reference cells
        /// (no value when there is no slot; a slot without a reference shows blank text).
        /// </summary>
        void RefreshSlotCells()
        {
            int col = BlockColumn;
            Cell version = Find(col | 0x0C), reference = Find(col | 0x18);
            Slot slot = col < 0 ? null : SelectedSlot;
            if (version != null) version.Value = slot == null ? null : Reencode(version.Value ?? version.Min ?? Integer(0x24, 2, 0), slot.Version);
            if (reference != null)
                reference.Value = slot == null ? null
                    : Pack(0x18, Latin(slot.Reference.PadRight(16).Substring(0, Math.Max(16, slot.Reference.Length))));
            mPending = null;
        }

        public int ReadValue(int cellRef, out byte[] value)
        {
            value = null;
            Cell cell = Find(cellRef);
            if (cell == null) return NO_DATA;
            if (cell.Value == null) return NO_DATA;
            value = cell.Value;
            return OK;
        }

        public object[] Limits(Cell cell)
        {
            byte[] min = cell.Min, max = cell.Max;
            if (cell.Selector)
            {
                List<Page> pages;
                int count = Pages.TryGetValue(cell.Ref, out pages) ? pages.Count : 0;
                min = Reencode(cell.Value, 0);
                max = Reencode(cell.Value, count - 1);
            }
            return new object[] { cell.Value ?? cell.Template ?? Null, min ?? Null, max ?? Null, cell.Step ?? Null, Null };
        }

        /// <summary>
        /// Writes one cell as a Courier write would: setting cells only, password first for
        /// protected ones, the value within its limits and strings; then applies what the write
        /// does (password entry, record selection, block transfer commands).
        /// </summary>
        public int Write(int cellRef, byte[] value, ref bool passwordEntered)
        {
            cellRef &= 0xFFFF;
            if (value == null || value.Length < 2 || value.Length < value[1] + 2) return WRONG_PARAMETERS;
            if (cellRef == CELL_PASSWORD)
            {
                if (Blocked) return PASSWORD_BLOCKED;
                bool ok = value[0] == 0x1C && Encoding.ASCII.GetString(value, 2, value[1]) == Password;
                passwordEntered |= ok;
                return ok ? OK : NO_VERIFY;
            }
            Cell cell = Find(cellRef);
            if (cell == null) return NO_DATA;
            if (!cell.Setting) return NO_SETTING;
            if (cell.Protected && !passwordEntered) return NEED_PASSWORD;
            byte[] like = cell.Value ?? cell.Template;
            if (like != null && value[0] != like[0]) return NO_VERIFY;
            double n = Decode(value);
            object[] limits = Limits(cell);
            double min = Decode((byte[])limits[1]), max = Decode((byte[])limits[2]);
            if (!double.IsNaN(n) && ((!double.IsNaN(min) && n < min) || (!double.IsNaN(max) && n > max))) return NO_VERIFY;
            if (value[0] == 0x50 && cell.Strings != null && n >= cell.Strings.Length) return NO_VERIFY;
            if (cell.Selector && !Select(cellRef, (int)n)) return NO_VERIFY;

            cell.Value = value;
            int col = BlockColumn;
            if (col >= 0 && (cellRef == (col | 0x04) || cellRef == (col | 0x08))) RefreshSlotCells();
            if (col >= 0 && cellRef == (col | 0x1C)) cell.Value = Reencode(value, Command((int)n));
            return OK;
        }

        bool Select(int selector, int n)
        {
            List<Page> pages;
            if (!Pages.TryGetValue(selector, out pages) || n < 0 || n >= pages.Count) return false;
            foreach (Cell c in pages[n].Cells) Cells[c.Ref] = c;
            Selected[selector] = pages[n];
            return true;
        }

        /// <summary>
        /// Block transfer commands: 0 prepare download (4), 2 prepare upload (5), 1 finish
        /// download (6, the slot then holds the data, version and reference sent), 3 finish upload
        /// (6); anything out of turn gives 7.
        /// </summary>
        int Command(int command)
        {
            Slot slot = SelectedSlot;
            int col = BlockColumn;
            if (slot == null) return mTransferState = 7;
            switch (command)
            {
                case 0: mPending = null; return mTransferState = 4;
                case 2: return mTransferState = 5;
                case 1:
                    if (mTransferState != 4 || mPending == null) return mTransferState = 7;
                    slot.Data = mPending;
                    slot.Version = (uint)Decode(Find(col | 0x0C).Value);
                    byte[] reference = Find(col | 0x18).Value;
                    slot.Reference = reference == null ? "" : Latin(reference, 2, reference[1]).TrimEnd('\0', ' ');
                    mPending = null;
                    return mTransferState = 6;
                case 3: return mTransferState = mTransferState == 5 ? 6 : 7;
            }
            return mTransferState = 7;
        }

        public bool IsBlockData(int cellRef)
        {
            return BlockColumn >= 0 && (cellRef & 0xFFFF) == (BlockColumn | 0x20) && Find(cellRef) != null;
        }

        /// <summary>
        /// The selected slot's data, once an upload has been prepared (command 2).
        /// </summary>
        public int ReadBlock(out byte[] data)
        {
            data = null;
            if (mTransferState != 5) return INVALID_CMD;
            data = (byte[])SelectedSlot.Data.Clone();
            return OK;
        }

        public int WriteBlock(int cellRef, byte[] data, bool passwordEntered)
        {
            int col = BlockColumn;
            Cell cell = Find(cellRef);
            if (col < 0 || cell == null || (cellRef & 0xFFFF) != (col | 0x20)) return NO_DATA;
            if (cell.Protected && !passwordEntered) return NEED_PASSWORD;
            if (mTransferState != 4 || data == null) return INVALID_CMD;
            mPending = (byte[])data.Clone();
            return OK;
        }

        public int Reset(int cellRef, bool passwordEntered)
        {
            Cell cell = Find(cellRef);
            Page page;
            if (cell == null) return NO_DATA;
            if (cell.Protected && !passwordEntered) return NEED_PASSWORD;
            if (cell.Selector && Selected.TryGetValue(cell.Ref, out page))
                page.Extracted = true;
            else if (cell.Resettable && cell.Value != null)
                cell.Value = Reencode(cell.Value, 0);
            else
                return NO_SETTING;
            return OK;
        }

        public List<Cell> Column(int column)
        {
            return Cells.Values.Where(c => c.Ref >> 8 == column).ToList();
        }

        public void SetClock(byte[] time)
        {
            Cell clock = Find(CELL_CLOCK);
            if (clock == null) Cells[CELL_CLOCK] = clock = new Cell { Ref = CELL_CLOCK, Text = Text("Date/Time".PadRight(16)) };
            clock.Value = (byte[])time.Clone();
        }

        #endregion

        #region Records

        public int DrSelector
        {
            get
            {
                Cell c = Find(CELL_DR_COLUMN);
                return c == null || c.Value == null ? -1 : ((int)Decode(c.Value) & 0xFF00) | 1;
            }
        }

        List<Page> PagesOf(int selector)
        {
            List<Page> pages;
            return Pages.TryGetValue(selector, out pages) ? pages : new List<Page>();
        }

        public bool EventsPending { get { return PagesOf(CELL_SELECT_EVT).Any(p => !p.Extracted); } }

        public bool RecordsPending { get { return PagesOf(DrSelector).Any(p => !p.Extracted); } }

        /// <summary>
        /// The oldest event not yet extracted: its type (cell 0102) and its time, text and value
        /// (cells 0103 to 0105). The event then counts as extracted.
        /// </summary>
        public int NextEvent(out int type, out object data, out byte more)
        {
            type = 0;
            data = null;
            more = 0;
            List<Page> pending = PagesOf(CELL_SELECT_EVT).Where(p => !p.Extracted).ToList();
            if (pending.Count == 0) return NO_DATA;
            Page page = pending[0];
            Func<int, byte[]> value = r => page.Cells.Where(c => c.Ref == r).Select(c => c.Value).FirstOrDefault() ?? Null;
            page.Extracted = true;
            type = (int)Decode(value(0x0102));
            data = new object[] { value(0x0103), value(0x0104), value(0x0105) };
            more = (byte)(pending.Count > 1 ? 1 : 0);
            return OK;
        }

        /// <summary>
        /// Selects disturbance record n and gives its configuration in the engine's layout:
        /// generic cells (0 plant reference, 1 frequency, 3 record number, 4 trigger time, 5
        /// channel mask, 6 type, 7 length, 8 trigger position, 9 time base, 10 sample delta),
        /// analogue channels (name, -, scaling, skew, min, max, units) and digital channel names.
        /// </summary>
        public int RecordConfiguration(byte[] number, out object[] result)
        {
            result = null;
            int selector = DrSelector;
            double n = Decode(number);
            if (selector < 0 || double.IsNaN(n) || !Select(selector, (int)n)) return NO_DATA;
            Page page = Selected[selector];
            int col = selector & 0xFF00;
            Cell plant = Find(CELL_PLANT_REF), time = Find(col | 0x02);
            var refs = Enumerable.Range(0, 11).Select(i => i == 3 ? selector : col | (0x20 + i)).ToArray();
            var data = new object[]
            {
                plant == null || plant.Value == null ? Null : plant.Value, Integer(0x24, 1, Frequency), Null,
                Find(selector).Value, time == null || time.Value == null ? Null : time.Value,
                Integer(0x24, 4, (1L << page.Analogue.Count) - 1), Integer(0x24, 1, 2), Integer(0x24, 2, page.Samples.Count),
                Integer(0x24, 2, page.Trigger), Literal(page.TimeBase), Null
            };
            var analogue = page.Analogue.Select(a => (object)new object[]
                { Text(a[0]), Null, Literal(a[1]) ?? Null, Literal(a[2]) ?? Null, Literal(a[3]) ?? Null, Literal(a[4]) ?? Null,
                  Literal(a.Length > 5 ? a[5] : "") ?? Null }).ToArray();
            result = new object[] { refs, data, analogue, page.Digital.ToArray() };
            return OK;
        }

        /// <summary>
        /// The selected record's samples: channel 0 the sample time deltas, then one channel per
        /// analogue input, then one per 16 digital inputs (packed words).
        /// </summary>
        public int RecordValues(out object[] result)
        {
            result = null;
            Page page;
            if (!Selected.TryGetValue(DrSelector, out page)) return NO_DATA;
            int analogue = page.Analogue.Count, packed = (page.Digital.Count + 15) / 16;
            var channels = new object[1 + analogue + packed];
            channels[0] = page.Samples.Select(s => (object)Integer(0x24, 2, long.Parse(s[0]))).ToArray();
            for (int a = 0; a < analogue; a++)
                channels[1 + a] = page.Samples.Select(s => (object)Integer(0x28, 2, long.Parse(Split(s, 1)[a]))).ToArray();
            for (int w = 0; w < packed; w++)
                channels[1 + analogue + w] = page.Samples.Select(s => (object)Integer(0x24, 2, Convert.ToInt64(Split(s, 2)[w], 16))).ToArray();
            int col = DrSelector & 0xFF00;
            result = new object[] { Enumerable.Range(0, channels.Length).Select(i => col | (0x40 + i)).ToArray(), channels };
            return OK;
        }

        static string[] Split(string[] sample, int i)
        {
            return (i < sample.Length ? sample[i] : "").Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
        }

        #endregion
    }
}
