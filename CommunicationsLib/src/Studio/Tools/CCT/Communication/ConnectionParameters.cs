/*
 * Holds the settings for one connection to a device, over a serial port or over Ethernet, and
 * stores them in the application's Settings. ConnectionParameters keeps each value in a field with
 * a starting value. Next to each value it keeps an int flag word, which the grid dialog tests
 * through the static Test* helpers. ComPort and the two typed views turn stored numbers and names
 * into usable serial settings. ConnectionParametersAsSettings adds Load, Save and Restore, which
 * pass Settings.Default to hooks that each subclass maps to its own prefixed keys. Subclass
 * constructors fill the flag words, and Save also records which connection type was used.
 */
using System;
using System.IO.Ports;
using CCTCommunicationsLib.Properties;
using Studio.Tools.CCT.Communication.Interface;

namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// Plain value holder behind IConnectionParameters. Apart from ComPort and the two ...AsIO...
  /// views, every property reads and writes its field with no checks, so range rules are left to
  /// callers.
  /// </summary>
  public class ConnectionParameters : IConnectionParameters
  {//Parametry spojení
    #region Deklarace členů třídy

    /// <summary>
    /// Fields without an initializer start at 0 or false. A new instance therefore has DeviceType,
    /// Framing, BussHoldOff, BusyCount, TransmitDelayTime and BayAddres at 0, and every bool switch
    /// off.
    /// </summary>
    private int mDeviceType;
    private int mPortType;
    private int mFraming;
    private int mBussHoldOff;
    private int mBusyCount;
    private int mTransmitDelayTime;
    private bool mDeviceAttachedToBay;
    private int mBayAddres;
    private bool mTelegramRecordingToFile;
    private bool mActiveRTS;
    private bool mActiveRTSOnSend;
    private bool mActiveDTR;
    private bool mResetComunicationUnit;
    private bool mUseFixedIncomingTCPPort;
    /// <summary>
    /// One flag word per value, using the bits listed in ParameterRequestType and read with the
    /// Test* methods. All start at 0, meaning no bit is set, until a subclass constructor or the
    /// caller fills them.
    /// </summary>
    private int mTypeProtocolType;
    private int mTypeDeviceType;
    private int mTypePortType;
    private int mTypeBuildIn;
    private int mTypePassword;
    private int mTypeName;
    private int mTypeDeviceAddress;
    private int mTypeComPort;
    private int mTypeBaudRate;
    private int mTypeFraming;
    private int mTypeBussHoldOff;
    private int mTypeBusyCount;
    private int mTypeResetResponse;
    private int mTypeResponseTime;
    private int mTypeTryCount;
    private int mTypeTransmitDelayTime;
    private int mTypeGlobalTransmitTime;
    private int mTypeDeviceAttachedToBay;
    private int mTypeIPAddress;
    private int mTypeBayAddres;
    private int mTypeParity;
    private int mTypeTelegramRecordingToFile;
    private int mTypeFileName;
    private int mTypeActiveRTS;
    private int mTypeActiveRTSOnSend;
    private int mTypeActiveDTR;
    private int mTypeResetComunicationUnit;
    private int mTypeDataBits;
    private int mTypeStopBits;
    private int mTypeUseFixedIncomingTCPPort;
    private int mTypeFixedIncomingPort;

    #endregion
    #region Deklarace konstant třídy

    /// <summary>
    /// These are the values before any load or restore. The subclass hooks overwrite only the
    /// members they map, so every other member keeps these.
    /// </summary>
    int mProtocolType = -1;
    bool mBuildIn = true;
    string mPassword = "AAAA";
    string mName = "";
    int mDeviceAddress = 1;
    /// <summary>
    /// Holds the user's choice. The ComPort getter returns it only while a port with exactly this
    /// name is present.
    /// </summary>
    string mComPort = "COM1";
    int mBaudRate = 19200;
    int mResetResponse = 100;
    int mResponseTime = 20000;
    int mTryCount = 2;
    int mGlobalTransmitTime = 15;
    string mIPAddress = "0.0.0.0";
    /// <summary>
    /// Kept as the int value of the System.IO.Ports enum (Even is 2) so it can be stored as a
    /// number. ParityAsIOParity turns it back into the enum.
    /// </summary>
    int mParity = (int)System.IO.Ports.Parity.Even;
    string mFileName = "Tlgr.dat";
    int mDataBits = 8;
    /// <summary>
    /// One is 1 in the StopBits enum. StopBitsAsIOStopBits turns it back into the enum.
    /// </summary>
    int mStopBits = (int)System.IO.Ports.StopBits.One;
    int mFixedIncomingPort = 49152;
    #endregion
    #region Vlastnosti
    public int ProtocolType { get => mProtocolType; set => mProtocolType = value; }
    public int DeviceType { get => mDeviceType; set => mDeviceType = value; }
    public int PortType { get => mPortType; set => mPortType = value; } //Nemá pro aplikaci význam, pouze pro ControlLib
    public bool BuildIn { get => mBuildIn; set => mBuildIn = value; }
    public string Password { get => mPassword; set => mPassword = value; }
    public string Name { get => mName; set => mName = value; }
    public int DeviceAddress { get => mDeviceAddress; set => mDeviceAddress = value; }
    public virtual string ComPort
    {
      get
      {
        // Checks the stored name against the ports present at the moment of reading. If no port is
        // present, the result is an empty string. If the choice is null, empty or no longer
        // listed, the result is the first name in ComComparer order. A listed choice is returned
        // unchanged. Example: with COM1 and COM3 present and COM5 stored, the result is whichever
        // of the two ComComparer puts first.
        string[] PortNames = SerialPort.GetPortNames();
        if (PortNames.Length == 0)
          return string.Empty;
        ComComparer ComCpr = new ComComparer();
        // Sorting makes the fallback the first entry in ComComparer order, not in the order the
        // system happens to list the ports.
        Array.Sort(PortNames, ComCpr);
        if (string.IsNullOrEmpty(mComPort))
          return PortNames[0];
        foreach (string pom in PortNames)
          if (pom == mComPort)
            return mComPort;
        return PortNames[0];
      }
      set
      {                // Uložení uživatelem nastavených hodnot
        // Stores the raw name without checking it. The getter repeats the check on every read, so
        // a stored port that appears later is returned without being set again.
        mComPort = value;
      }
    }
    public int BaudRate { get => mBaudRate; set => mBaudRate = value; }
    public int Framing { get => mFraming; set => mFraming = value; }
    public int BussHoldOff { get => mBussHoldOff; set => mBussHoldOff = value; }
    public int BusyCount { get => mBusyCount; set => mBusyCount = value; }
    public int ResetResponse { get => mResetResponse; set => mResetResponse = value; }
    public int ResponseTime { get => mResponseTime; set => mResponseTime = value; }
    public int TryCount { get => mTryCount; set => mTryCount = value; }
    public int TransmitDelayTime { get => mTransmitDelayTime; set => mTransmitDelayTime = value; }
    public int GlobalTransmitTime { get => mGlobalTransmitTime; set => mGlobalTransmitTime = value; }
    public bool DeviceAttachedToBay { get => mDeviceAttachedToBay; set => mDeviceAttachedToBay = value; }
    public string IPAddress { get => mIPAddress; set => mIPAddress = value; }
    public int BayAddres { get => mBayAddres; set => mBayAddres = value; }
    public int Parity { get => mParity; set => mParity = value; }
    public bool TelegramRecordingToFile { get => mTelegramRecordingToFile; set => mTelegramRecordingToFile = value; }
    public string FileName { get => mFileName; set => mFileName = value; }
    public bool ActiveRTS { get => mActiveRTS; set => mActiveRTS = value; }
    public bool ActiveRTSOnSend { get => mActiveRTSOnSend; set => mActiveRTSOnSend = value; }
    public bool ActiveDTR { get => mActiveDTR; set => mActiveDTR = value; }
    public bool ResetComunicationUnit { get => mResetComunicationUnit; set => mResetComunicationUnit = value; }
    /// <summary>
    /// Nastavení počtu datových bitů.
    /// </summary>
    public int DataBits { get => mDataBits; set => mDataBits = value; }
    /// <summary>
    /// Nastavení počtu stopbitů.
    /// </summary>
    public int StopBits { get => mStopBits; set => mStopBits = value; }
    /// <summary>
    /// Použít fixní port na inkoming
    /// </summary>
    public bool UseFixedIncomingTCPPort { get => mUseFixedIncomingTCPPort; set => mUseFixedIncomingTCPPort = value; }
    /// <summary>
    /// Fixní port na inkoming
    /// </summary>
    public int FixedIncomingPort { get => mFixedIncomingPort; set => mFixedIncomingPort = value; }
    /// <summary>
    /// Zabezpečení proti přepsání hodnoty Parity z Registru 
    /// </summary>
    public Parity ParityAsIOParity
    {
      get
      {
        // Maps the stored int back to the enum. Any number that is not one of the five defined
        // values falls back to None. Example: Parity = 7 gives None, while the starting value 2
        // gives Even.
        switch (Parity)
        {
          case (int)System.IO.Ports.Parity.Even: return System.IO.Ports.Parity.Even;
          case (int)System.IO.Ports.Parity.Mark: return System.IO.Ports.Parity.Mark;
          case (int)System.IO.Ports.Parity.None: return System.IO.Ports.Parity.None;
          case (int)System.IO.Ports.Parity.Odd: return System.IO.Ports.Parity.Odd;
          case (int)System.IO.Ports.Parity.Space: return System.IO.Ports.Parity.Space;
          default: return System.IO.Ports.Parity.None;
        }
      }
    }
    /// <summary>
    /// Zabezpečení proti přepsání hodnoty StopBits z Registru 
    /// </summary>
    public StopBits StopBitsAsIOStopBits
    {
      get
      {
        // Same mapping for stop bits. An unknown number such as 5 gives StopBits.None, and so does
        // 0, since None is 0 in the enum.
        switch (StopBits)
        {
          case (int)System.IO.Ports.StopBits.None: return System.IO.Ports.StopBits.None;
          case (int)System.IO.Ports.StopBits.One: return System.IO.Ports.StopBits.One;
          case (int)System.IO.Ports.StopBits.OnePointFive: return System.IO.Ports.StopBits.OnePointFive;
          case (int)System.IO.Ports.StopBits.Two: return System.IO.Ports.StopBits.Two;
          default: return System.IO.Ports.StopBits.None;
        }
      }
    }
    /// <summary>
    /// Flag words exposed for the grid. Each one is separate from the value it describes, so
    /// setting a flag never changes the value.
    /// </summary>
    public int TypeProtocolType { get => mTypeProtocolType; set => mTypeProtocolType = value; }
    public int TypeDeviceType { get => mTypeDeviceType; set => mTypeDeviceType = value; }
    public int TypePortType { get => mTypePortType; set => mTypePortType = value; }
    public int TypeBuildIn { get => mTypeBuildIn; set => mTypeBuildIn = value; }
    public int TypePassword { get => mTypePassword; set => mTypePassword = value; }
    public int TypeName { get => mTypeName; set => mTypeName = value; }
    public int TypeDeviceAddress { get => mTypeDeviceAddress; set => mTypeDeviceAddress = value; }
    public int TypeComPort { get => mTypeComPort; set => mTypeComPort = value; }
    public int TypeBaudRate { get => mTypeBaudRate; set => mTypeBaudRate = value; }
    public int TypeFraming { get => mTypeFraming; set => mTypeFraming = value; }
    public int TypeBussHoldOff { get => mTypeBussHoldOff; set => mTypeBussHoldOff = value; }
    public int TypeBusyCount { get => mTypeBusyCount; set => mTypeBusyCount = value; }
    public int TypeResetResponse { get => mTypeResetResponse; set => mTypeResetResponse = value; }
    public int TypeResponseTime { get => mTypeResponseTime; set => mTypeResponseTime = value; }
    public int TypeTryCount { get => mTypeTryCount; set => mTypeTryCount = value; }
    public int TypeTransmitDelayTime { get => mTypeTransmitDelayTime; set => mTypeTransmitDelayTime = value; }
    public int TypeGlobalTransmitTime { get => mTypeGlobalTransmitTime; set => mTypeGlobalTransmitTime = value; }
    public int TypeDeviceAttachedToBay { get => mTypeDeviceAttachedToBay; set => mTypeDeviceAttachedToBay = value; }
    public int TypeIPAddress { get => mTypeIPAddress; set => mTypeIPAddress = value; }
    public int TypeBayAddres { get => mTypeBayAddres; set => mTypeBayAddres = value; }
    public int TypeParity { get => mTypeParity; set => mTypeParity = value; }
    public int TypeTelegramRecordingToFile { get => mTypeTelegramRecordingToFile; set => mTypeTelegramRecordingToFile = value; }
    public int TypeFileName { get => mTypeFileName; set => mTypeFileName = value; }
    public int TypeActiveRTS { get => mTypeActiveRTS; set => mTypeActiveRTS = value; }
    public int TypeActiveRTSOnSend { get => mTypeActiveRTSOnSend; set => mTypeActiveRTSOnSend = value; }
    public int TypeActiveDTR { get => mTypeActiveDTR; set => mTypeActiveDTR = value; }
    public int TypeResetComunicationUnit { get => mTypeResetComunicationUnit; set => mTypeResetComunicationUnit = value; }
    public int TypeDataBits { get => mTypeDataBits; set => mTypeDataBits = value; }
    public int TypeStopBits { get => mTypeStopBits; set => mTypeStopBits = value; }
    public int TypeUseFixedIncomingTCPPort { get => mTypeUseFixedIncomingTCPPort; set => mTypeUseFixedIncomingTCPPort = value; }
    public int TypeFixedIncomingPort { get => mTypeFixedIncomingPort; set => mTypeFixedIncomingPort = value; }
    #endregion
    #region Konstruktor
    /// <summary>
    /// Does nothing. All state comes from the field initializers, and subclasses set their flag
    /// words in their own constructors.
    /// </summary>
    public ConnectionParameters()
    {

    }
    #endregion

    /// <summary>
    /// Bits of the Type* flags as the dialog tests them: Enabled (NEREF, 1) makes a field follow
    /// its check box, VisibleInProperties and EditableInProperties (PROHLIZECI, 4) show it and let
    /// it be edited.
    /// </summary>
    public static class ParameterRequestType
    {
      public const int Enabled = 1;
      public const int Visible = 2;
      public const int VisibleInProperties = 4;
      /// <summary>
      /// Has the same value 4 as VisibleInProperties. Testing either constant tests the same bit,
      /// so a field that passes one test always passes the other.
      /// </summary>
      public const int EditableInProperties = 4;
    }

    /// <summary>
    /// Provede operaci AND nad zdrojovým a cílovým typem
    /// </summary>
    public static bool TestConnectionParameterType(int testedType, int patternType)
    {
      // True only when every bit of patternType is also set in testedType. Example: testedType 5
      // (1|4) with pattern 4 gives 5 & 4 = 4, so true. testedType 4 with pattern 5 gives 4, which
      // is not 5, so false. A pattern of 0 always gives true.
      return ((testedType & patternType) == patternType);
    }

    /// <summary>
    /// Provede operaci OR nad zdrojovým a cílovým typem
    /// </summary>
    public static bool TestOrConnectionParameterType(int testedType, int patternType)
    {
      // True when at least one bit of patternType is set in testedType, and a pattern of 0 always
      // gives false. Example: 4 against 5 gives 4 > 0, so true. If the shared bits include the
      // sign bit, the AND is negative and the result is false.
      return ((testedType & patternType) > 0);
    }
    /// <summary>
    /// Provede operaci NOT AND nad zdrojovým a cílovým typem
    /// </summary>
    public static bool TestNotConnectionParameterType(int testedType, int patternType)
    {
      // Exact opposite of TestConnectionParameterType: true as soon as one bit of the pattern is
      // missing. Example: testedType 1 with pattern 4 gives 1 & 4 = 0, which is not 4, so true.
      return (!((testedType & patternType) == patternType));
    }

    #region IClonable pro kolekci Projektů
    public object Clone()
    {
      // Always builds a plain ConnectionParameters, whatever the runtime type, and copies each
      // value and flag word through its property. ComPort is read through the getter, so the copy
      // holds the resolved port name (or the IP text when copying the Ethernet subclass), not the
      // stored choice.
      ConnectionParameters copy = new ConnectionParameters()
      {
        ProtocolType = this.ProtocolType,
        DeviceType = this.DeviceType,
        PortType = this.PortType,
        BuildIn = this.BuildIn,
        Password = this.Password,
        Name = this.Name,
        DeviceAddress = this.DeviceAddress,
        ComPort = this.ComPort,
        BaudRate = this.BaudRate,
        Framing = this.Framing,
        BussHoldOff = this.BussHoldOff,
        BusyCount = this.BusyCount,
        ResetResponse = this.ResetResponse,
        ResponseTime = this.ResponseTime,
        TryCount = this.TryCount,
        TransmitDelayTime = this.TransmitDelayTime,
        GlobalTransmitTime = this.GlobalTransmitTime,
        DeviceAttachedToBay = this.DeviceAttachedToBay,
        IPAddress = this.IPAddress,
        BayAddres = this.BayAddres,
        Parity = this.Parity,
        TelegramRecordingToFile = this.TelegramRecordingToFile,
        FileName = this.FileName,
        ActiveRTS = this.ActiveRTS,
        ActiveRTSOnSend = this.ActiveRTSOnSend,
        ActiveDTR = this.ActiveDTR,
        ResetComunicationUnit = this.ResetComunicationUnit,
        DataBits = this.DataBits,
        StopBits = this.StopBits,
        UseFixedIncomingTCPPort = this.UseFixedIncomingTCPPort,
        FixedIncomingPort = this.FixedIncomingPort,
        TypeProtocolType = this.TypeProtocolType,
        TypeDeviceType = this.TypeDeviceType,
        TypePortType = this.TypePortType,
        TypeBuildIn = this.TypeBuildIn,
        TypePassword = this.TypePassword,
        TypeName = this.TypeName,
        TypeDeviceAddress = this.TypeDeviceAddress,
        TypeComPort = this.TypeComPort,
        TypeBaudRate = this.TypeBaudRate,
        TypeFraming = this.TypeFraming,
        TypeBussHoldOff = this.TypeBussHoldOff,
        TypeBusyCount = this.TypeBusyCount,
        TypeResetResponse = this.TypeResetResponse,
        TypeResponseTime = this.TypeResponseTime,
        TypeTryCount = this.TypeTryCount,
        TypeTransmitDelayTime = this.TypeTransmitDelayTime,
        TypeGlobalTransmitTime = this.TypeGlobalTransmitTime,
        TypeDeviceAttachedToBay = this.TypeDeviceAttachedToBay,
        TypeIPAddress = this.TypeIPAddress,
        TypeBayAddres = this.TypeBayAddres,
        TypeParity = this.TypeParity,
        TypeTelegramRecordingToFile = this.TypeTelegramRecordingToFile,
        TypeFileName = this.TypeFileName,
        TypeActiveRTS = this.TypeActiveRTS,
        TypeActiveRTSOnSend = this.TypeActiveRTSOnSend,
        TypeActiveDTR = this.TypeActiveDTR,
        TypeResetComunicationUnit = this.TypeResetComunicationUnit,
        TypeDataBits = this.TypeDataBits,
        TypeStopBits = this.TypeStopBits,
        TypeUseFixedIncomingTCPPort = this.TypeUseFixedIncomingTCPPort,
        TypeFixedIncomingPort = this.TypeFixedIncomingPort
      };


      return copy;
    }
    #endregion
  }

  #region Metody
  /// <summary>
  /// Adds storage on top of the value holder. The public Load, Save and Restore methods take
  /// Settings.Default and hand it to the three abstract hooks, which each subclass maps to its own
  /// set of keys.
  /// </summary>
  public abstract class ConnectionParametersAsSettings : ConnectionParameters
  {
    /// <summary>
    /// The order fixes the numbers saved as the preferred type: FrontSerial 0, RearSerial 1,
    /// Ethernet 2. Reordering the members changes the meaning of numbers already saved.
    /// </summary>
    public enum ConnectionType { FrontSerial, RearSerial, Ethernet }
    public abstract ConnectionType Type { get; }
    internal abstract void SetupMembersOnLoad(Settings ds);
    internal abstract void SetupMembersOnSave(Settings ds);
    internal abstract void RestoreSettings(Settings ds);

    /// <summary>
    /// Načti aktuální hodnoty z uložených nastavení
    /// </summary>
    public void LoadSettings()
    {
      // Only copies stored values into the members through the hook. It neither saves anything nor
      // reads or changes the preferred connection type.
      Settings ds = Settings.Default;
      SetupMembersOnLoad(ds);
    }

    /// <summary>
    /// Ulož aktuální hodnoty do uložených nastavení
    /// </summary>
    public void SaveSettings()
    {
      Settings ds = Settings.Default;
      SetupMembersOnSave(ds);
      // Records this instance's type as the preferred one after the hook has written the values.
      // Only then does Save persist everything at once.
      ds.Options_ConnectionTypePreferred = (int)this.Type;
      ds.Save();
    }

    /// <summary>
    /// Změň aktuální hodnoty na tovární hodnoty
    /// </summary>
    public void RestoreSettings()
    {
      Settings ds = Settings.Default;
      // Loads the factory Default_* values into the members only. Nothing is persisted until
      // SaveSettings is called.
      RestoreSettings(ds);
    }
  }

  /// <summary>
  /// Serial settings stored under the FrontSerial_ keys. RearSerial_ConnectionParameters derives
  /// from this class and keeps its flag words.
  /// </summary>
  public class FrontSerial_ConnectionParameters : ConnectionParametersAsSettings
  {
    public FrontSerial_ConnectionParameters()
    {
      // Gives bit 4 (PROHLIZECI, the same bit as VisibleInProperties) to every serial value the
      // dialog shows. Flag words not listed stay at 0. PortType, which is a value rather than a
      // flag word, is set to 4 as well.
      PortType = PROHLIZECI;
      TypePassword = PROHLIZECI;
      TypeDeviceAddress = PROHLIZECI;
      TypeComPort = PROHLIZECI;
      TypeBaudRate = PROHLIZECI;
      TypeFraming = PROHLIZECI;
      TypeParity = PROHLIZECI;
      TypeDataBits = PROHLIZECI;
      TypeStopBits = PROHLIZECI;
      TypeBussHoldOff = PROHLIZECI;
      TypeBusyCount = PROHLIZECI;
      TypeResetResponse = PROHLIZECI;
      TypeResponseTime = PROHLIZECI;
      TypeTryCount = PROHLIZECI;
      TypeTransmitDelayTime = PROHLIZECI;
      TypeGlobalTransmitTime = PROHLIZECI;
    }

    public override ConnectionType Type { get => ConnectionType.FrontSerial; }

    /// <summary>
    /// Reads the fourteen FrontSerial_Options_ values. ComPort stores the saved name, and the
    /// getter later checks that name against the ports present.
    /// </summary>
    internal override void SetupMembersOnLoad(Settings ds)
    {
      DeviceAddress = ds.FrontSerial_Options_AddressPreferred_Courier;
      ComPort = ds.FrontSerial_Options_ComPort_Courier;
      BaudRate = ds.FrontSerial_Options_BaudRate_Courier;
      ResetResponse = ds.FrontSerial_Options_ResetResponse_Courier;
      ResponseTime = ds.FrontSerial_Options_Response_Courier;
      TryCount = ds.FrontSerial_Options_TryCount_Courier;
      TransmitDelayTime = ds.FrontSerial_Options_TransmitDelay_Courier;
      GlobalTransmitTime = ds.FrontSerial_Options_GlobalTransmit_Courier;
      BussHoldOff = ds.FrontSerial_Options_BusyHoldOff_Courier;
      BusyCount = ds.FrontSerial_Options_BusyCount_Courier;
      Framing = ds.FrontSerial_Options_Framing;
      Parity = ds.FrontSerial_Options_Parity_Courier;
      DataBits = ds.FrontSerial_Options_DataBits_Courier;
      StopBits = ds.FrontSerial_Options_StopBits_Courier;
    }

    /// <summary>
    /// Writes the same fourteen members back. ComPort is read through the getter, so if the chosen
    /// port is missing, the first available port (or an empty string) is saved instead of the
    /// user's choice.
    /// </summary>
    internal override void SetupMembersOnSave(Settings ds)
    {
      ds.FrontSerial_Options_AddressPreferred_Courier = DeviceAddress;
      ds.FrontSerial_Options_ComPort_Courier = ComPort;
      ds.FrontSerial_Options_BaudRate_Courier = BaudRate;
      ds.FrontSerial_Options_ResetResponse_Courier = ResetResponse;
      ds.FrontSerial_Options_TryCount_Courier = TryCount;
      ds.FrontSerial_Options_Response_Courier = ResponseTime;
      ds.FrontSerial_Options_TransmitDelay_Courier = TransmitDelayTime;
      ds.FrontSerial_Options_GlobalTransmit_Courier = GlobalTransmitTime;
      ds.FrontSerial_Options_BusyHoldOff_Courier = BussHoldOff;
      ds.FrontSerial_Options_BusyCount_Courier = BusyCount;
      ds.FrontSerial_Options_Framing = Framing;
      ds.FrontSerial_Options_Parity_Courier = Parity;
      ds.FrontSerial_Options_DataBits_Courier = DataBits;
      ds.FrontSerial_Options_StopBits_Courier = StopBits;
    }

    /// <summary>
    /// Takes the FrontSerial_Default_ values for the same fourteen members, without saving them.
    /// </summary>
    internal override void RestoreSettings(Settings ds)
    {
      DeviceAddress = ds.FrontSerial_Default_AddressPreferred_Courier;
      ComPort = ds.FrontSerial_Default_ComPort_Courier;
      BaudRate = ds.FrontSerial_Default_BaudRate_Courier;
      ResetResponse = ds.FrontSerial_Default_ResetResponse_Courier;
      ResponseTime = ds.FrontSerial_Default_Response_Courier;
      TryCount = ds.FrontSerial_Default_TryCount_Courier;
      TransmitDelayTime = ds.FrontSerial_Default_TransmitDelay_Courier;
      GlobalTransmitTime = ds.FrontSerial_Default_GlobalTransmit_Courier;
      BussHoldOff = ds.FrontSerial_Default_BusyHoldOff_Courier;
      BusyCount = ds.FrontSerial_Default_BusyCount_Courier;
      Framing = ds.FrontSerial_Default_Framing;
      Parity = ds.FrontSerial_Default_Parity_Courier;
      DataBits = ds.FrontSerial_Default_DataBits_Courier;
      StopBits = ds.FrontSerial_Default_StopBits_Courier;
    }
    #region Vypnutí možnosti sledování v DataGridView
    #region Deklarace konstant třídy
    /// <summary>
    /// The flag bit used by the constructor, equal to ParameterRequestType.VisibleInProperties.
    /// </summary>
    const int PROHLIZECI = 4;
    #endregion
    #endregion
  }
  /// <summary>
  /// Inherits the front serial constructor and its flag words. It differs only in the Settings keys
  /// it uses (RearSerial_) and the type it reports.
  /// </summary>
  public class RearSerial_ConnectionParameters : FrontSerial_ConnectionParameters
  {
    /// <summary>
    /// The base constructor sets all the flag words, and nothing is added here.
    /// </summary>
    public RearSerial_ConnectionParameters() : base()
    {
    }

    /// <summary>
    /// Makes SaveSettings store 1 as the preferred type.
    /// </summary>
    public override ConnectionType Type { get => ConnectionType.RearSerial; }

    /// <summary>
    /// Maps the same fourteen members as the front serial class, but to the RearSerial_Options_
    /// keys. Because this overrides the hook, no FrontSerial_ key is read.
    /// </summary>
    internal override void SetupMembersOnLoad(Settings ds)
    {
      DeviceAddress = ds.RearSerial_Options_AddressPreferred_Courier;
      ComPort = ds.RearSerial_Options_ComPort_Courier;
      BaudRate = ds.RearSerial_Options_BaudRate_Courier;
      ResetResponse = ds.RearSerial_Options_ResetResponse_Courier;
      ResponseTime = ds.RearSerial_Options_Response_Courier;
      TryCount = ds.RearSerial_Options_TryCount_Courier;
      TransmitDelayTime = ds.RearSerial_Options_TransmitDelay_Courier;
      GlobalTransmitTime = ds.RearSerial_Options_GlobalTransmit_Courier;
      BussHoldOff = ds.RearSerial_Options_BusyHoldOff_Courier;
      BusyCount = ds.RearSerial_Options_BusyCount_Courier;
      Framing = ds.RearSerial_Options_Framing;
      Parity = ds.RearSerial_Options_Parity_Courier;
      DataBits = ds.RearSerial_Options_DataBits_Courier;
      StopBits = ds.RearSerial_Options_StopBits_Courier;
    }

    /// <summary>
    /// Writes the same fourteen members back. ComPort again goes through the resolving getter.
    /// </summary>
    internal override void SetupMembersOnSave(Settings ds)
    {
      ds.RearSerial_Options_AddressPreferred_Courier = DeviceAddress;
      ds.RearSerial_Options_ComPort_Courier = ComPort;
      ds.RearSerial_Options_BaudRate_Courier = BaudRate;
      ds.RearSerial_Options_ResetResponse_Courier = ResetResponse;
      ds.RearSerial_Options_TryCount_Courier = TryCount;
      ds.RearSerial_Options_Response_Courier = ResponseTime;
      ds.RearSerial_Options_TransmitDelay_Courier = TransmitDelayTime;
      ds.RearSerial_Options_GlobalTransmit_Courier = GlobalTransmitTime;
      ds.RearSerial_Options_BusyHoldOff_Courier = BussHoldOff;
      ds.RearSerial_Options_BusyCount_Courier = BusyCount;
      ds.RearSerial_Options_Framing = Framing;
      ds.RearSerial_Options_Parity_Courier = Parity;
      ds.RearSerial_Options_DataBits_Courier = DataBits;
      ds.RearSerial_Options_StopBits_Courier = StopBits;
    }

    /// <summary>
    /// Factory values from the RearSerial_Default_ keys, kept in the members only.
    /// </summary>
    internal override void RestoreSettings(Settings ds)
    {
      DeviceAddress = ds.RearSerial_Default_AddressPreferred_Courier;
      ComPort = ds.RearSerial_Default_ComPort_Courier;
      BaudRate = ds.RearSerial_Default_BaudRate_Courier;
      ResetResponse = ds.RearSerial_Default_ResetResponse_Courier;
      ResponseTime = ds.RearSerial_Default_Response_Courier;
      TryCount = ds.RearSerial_Default_TryCount_Courier;
      TransmitDelayTime = ds.RearSerial_Default_TransmitDelay_Courier;
      GlobalTransmitTime = ds.RearSerial_Default_GlobalTransmit_Courier;
      BussHoldOff = ds.RearSerial_Default_BusyHoldOff_Courier;
      BusyCount = ds.RearSerial_Default_BusyCount_Courier;
      Framing = ds.RearSerial_Default_Framing;
      Parity = ds.RearSerial_Default_Parity_Courier;
      DataBits = ds.RearSerial_Default_DataBits_Courier;
      StopBits = ds.RearSerial_Default_StopBits_Courier;
    }
  }
  /// <summary>
  /// Ethernet connection. It stores the IP address, the fixed incoming port and the bay settings
  /// under Ethernet_ keys, and reports an IP-based string through ComPort.
  /// </summary>
  public class EthernetConnectionParameters : ConnectionParametersAsSettings
  {
    public EthernetConnectionParameters()
    {
      //sledování nastavení v DataGridView - konfigurace pochází z výčtu v encConnectionParameters v typech knihovny ControlLib
      PortType = PROHLIZECI_RETIZ;
      // Gives bit 4 to each value shown. The four values that also get bit 1 (IP address, bay
      // attachment, bay address, fixed port) follow a check box, as ParameterRequestType
      // describes. Example: their word is 1 | 4 = 5, and TestConnectionParameterType(5, 1) and (5,
      // 4) are both true. PortType gets 8, which ParameterRequestType does not list.
      TypeProtocolType = PROHLIZECI;
      TypeDeviceType = PROHLIZECI;
      TypePortType = PROHLIZECI;
      TypeBuildIn = PROHLIZECI;
      TypePassword = PROHLIZECI;
      TypeName = PROHLIZECI;
      TypeDeviceAddress = PROHLIZECI;
      TypeBussHoldOff = PROHLIZECI;
      TypeBusyCount = PROHLIZECI;
      TypeResetResponse = PROHLIZECI;
      TypeResponseTime = PROHLIZECI;
      TypeTryCount = PROHLIZECI;
      TypeTransmitDelayTime = PROHLIZECI;
      TypeGlobalTransmitTime = PROHLIZECI;
      TypeIPAddress = NEREF | PROHLIZECI;
      TypeDeviceAttachedToBay = NEREF | PROHLIZECI;
      TypeBayAddres = NEREF | PROHLIZECI;
      TypeResetComunicationUnit = PROHLIZECI;
      TypeUseFixedIncomingTCPPort = PROHLIZECI;
      TypeFixedIncomingPort = NEREF | PROHLIZECI;
    }
    #region Vypnutí možnosti sledování v DataGridView
    #region Deklarace konstant třídy
    /// <summary>
    /// Bit values for the flag words. 1 and 4 match ParameterRequestType.Enabled and
    /// VisibleInProperties.
    /// </summary>
    const int NEREF = 1;
    const int PROHLIZECI = 4;
    const int PROHLIZECI_RETIZ = 8;
    #endregion
    #endregion
    /// <summary>
    /// Makes SaveSettings store 2 as the preferred type.
    /// </summary>
    public override ConnectionType Type { get => ConnectionType.Ethernet; }

    /// <summary>
    /// Reads thirteen values. Serial members such as BaudRate, Parity, DataBits, StopBits and the
    /// stored port name keep whatever they held before.
    /// </summary>
    internal override void SetupMembersOnLoad(Settings ds)
    {
      DeviceAddress = ds.Ethernet_Options_AddressPreferred_Courier;
      IPAddress = ds.Ethernet_Options_AddressPreferred_IP;
      UseFixedIncomingTCPPort = ds.Ethernet_Options_UseFixedPortIP;
      FixedIncomingPort = ds.Ethernet_Options_Port_IP;
      DeviceAttachedToBay = ds.Ethernet_Options_DeviceAttachedToBayUnit;
      BayAddres = ds.Ethernet_Options_Address_Bay;
      ResetResponse = ds.Ethernet_Options_ResetResponse_Courier;
      ResponseTime = ds.Ethernet_Options_Response_Courier;
      TryCount = ds.Ethernet_Options_TryCount_Courier;
      TransmitDelayTime = ds.Ethernet_Options_TransmitDelay_Courier;
      GlobalTransmitTime = ds.Ethernet_Options_GlobalTransmit_Courier;
      BussHoldOff = ds.Ethernet_Options_BusyHoldOff_Courier;
      BusyCount = ds.Ethernet_Options_BusyCount_Courier;
    }

    /// <summary>
    /// Writes back the same thirteen members, and no serial key is touched.
    /// </summary>
    internal override void SetupMembersOnSave(Settings ds)
    {
      ds.Ethernet_Options_AddressPreferred_Courier = DeviceAddress;
      ds.Ethernet_Options_AddressPreferred_IP = IPAddress;
      ds.Ethernet_Options_UseFixedPortIP = UseFixedIncomingTCPPort;
      ds.Ethernet_Options_Port_IP = FixedIncomingPort;
      ds.Ethernet_Options_DeviceAttachedToBayUnit = DeviceAttachedToBay;
      ds.Ethernet_Options_Address_Bay = BayAddres;
      ds.Ethernet_Options_ResetResponse_Courier = ResetResponse;
      ds.Ethernet_Options_TryCount_Courier = TryCount;
      ds.Ethernet_Options_Response_Courier = ResponseTime;
      ds.Ethernet_Options_TransmitDelay_Courier = TransmitDelayTime;
      ds.Ethernet_Options_GlobalTransmit_Courier = GlobalTransmitTime;
      ds.Ethernet_Options_BusyHoldOff_Courier = BussHoldOff;
      ds.Ethernet_Options_BusyCount_Courier = BusyCount;
    }

    /// <summary>
    /// Factory values for the same thirteen members, kept in the members only.
    /// </summary>
    internal override void RestoreSettings(Settings ds)
    {
      DeviceAddress = ds.Ethernet_Default_AddressPreferred_Courier;
      IPAddress = ds.Ethernet_Default_AddressPreferred_IP;
      UseFixedIncomingTCPPort = ds.Ethernet_Default_UseFixedPortIP;
      FixedIncomingPort = ds.Ethernet_Default_Port_IP;
      DeviceAttachedToBay = ds.Ethernet_Default_DeviceAttachedToBayUnit;
      BayAddres = ds.Ethernet_Default_Address_Bay;
      ResetResponse = ds.Ethernet_Default_ResetResponse_Courier;
      ResponseTime = ds.Ethernet_Default_Response_Courier;
      TryCount = ds.Ethernet_Default_TryCount_Courier;
      TransmitDelayTime = ds.Ethernet_Default_TransmitDelay_Courier;
      GlobalTransmitTime = ds.Ethernet_Default_GlobalTransmit_Courier;
      BussHoldOff = ds.Ethernet_Default_BusyHoldOff_Courier;
      BusyCount = ds.Ethernet_Default_BusyCount_Courier;
    }

    /// <summary>
    /// Only the getter is overridden. Assignments still go to the inherited setter, but this getter
    /// never reads the name it stores.
    /// </summary>
    public override string ComPort
    {
      get
      {
        // Builds the address text. It is empty when IPAddress is null or empty; otherwise it is
        // the IP, with ':' and the port added when a fixed incoming port is in use. Example: with
        // IPAddress A and FixedIncomingPort 49152, the result is A:49152 when
        // UseFixedIncomingTCPPort is true and just A when it is false.
        string result = string.Empty;

        if (!string.IsNullOrEmpty(IPAddress))
        {
          result = IPAddress;
          if (UseFixedIncomingTCPPort)
            result += ":" + FixedIncomingPort.ToString();
        }
        return result;
      }
    }
  }
  #endregion
}
