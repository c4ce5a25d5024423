/*
 * Declares the contract for one set of connection settings. It has the values themselves, two
 * read-only views that turn the stored parity and stop-bit numbers into System.IO.Ports enums, and
 * one int flag word per value for the grid that shows them.
 */
using System.IO.Ports;

namespace Studio.Tools.CCT.Communication.Interface
{
  /// <summary>
  /// Rozhranní pro organizaci nastavení spojení
  /// </summary>
  public interface IConnectionParameters
  {
    /// <summary>
    /// Int codes such as ProtocolType and DeviceType have no range limits here; what they mean is
    /// decided by the code that reads them.
    /// </summary>
    int ProtocolType { get; set; }
    int DeviceType { get; set; }
    int PortType { get; set; }
    bool BuildIn { get; set; }
    string Password { get; set; }
    string Name { get; set; }
    int DeviceAddress { get; set; }
    /// <summary>
    /// Reading may return a different name from the one last set. ConnectionParameters does this
    /// when the stored port is missing, and the Ethernet class returns the IP text instead.
    /// </summary>
    string ComPort { get; set; }
    int BaudRate { get; set; }
    int Framing { get; set; }
    int BussHoldOff { get; set; }
    int BusyCount { get; set; }
    int ResetResponse { get; set; }
    int ResponseTime { get; set; }
    int TryCount { get; set; }
    int TransmitDelayTime { get; set; }
    int GlobalTransmitTime { get; set; }
    bool DeviceAttachedToBay { get; set; }
    string IPAddress { get; set; }
    int BayAddres { get; set; }
    /// <summary>
    /// Parity and StopBits are plain ints so they can be stored as numbers. The ...AsIO... views
    /// below give the enum form.
    /// </summary>
    int Parity { get; set; }
    bool TelegramRecordingToFile { get; set; }
    string FileName { get; set; }
    bool ActiveRTS { get; set; }
    bool ActiveRTSOnSend { get; set; }
    bool ActiveDTR { get; set; }
    bool ResetComunicationUnit { get; set; }
    int DataBits { get; set; }
    int StopBits { get; set; }
    bool UseFixedIncomingTCPPort { get; set; }
    int FixedIncomingPort { get; set; }

    // Hodnota Parity uložena jako číslo
    Parity ParityAsIOParity { get; }
    // Hodnota StopBits uložena jako číslo
    StopBits StopBitsAsIOStopBits { get; }


    #region Sledování změn v DataGridView
    /// <summary>
    /// Each Type* member pairs with the value of the same name and holds bits, not a value. In
    /// ConnectionParameters they stay at 0 unless a constructor or the caller sets them.
    /// </summary>
    int TypeProtocolType { get; set; }
    int TypeDeviceType { get; set; }
    int TypePortType { get; set; }
    int TypeBuildIn { get; set; }
    int TypePassword { get; set; }
    int TypeName { get; set; }
    int TypeDeviceAddress { get; set; }
    int TypeComPort { get; set; }
    int TypeBaudRate { get; set; }
    int TypeFraming { get; set; }
    int TypeBussHoldOff { get; set; }

    int TypeBusyCount { get; set; }
    int TypeResetResponse { get; set; }
    int TypeResponseTime { get; set; }
    int TypeTryCount { get; set; }
    int TypeTransmitDelayTime { get; set; }

    int TypeGlobalTransmitTime { get; set; }
    int TypeDeviceAttachedToBay { get; set; }
    int TypeIPAddress { get; set; }
    int TypeBayAddres { get; set; }
    int TypeParity { get; set; }

    int TypeTelegramRecordingToFile { get; set; }

    int TypeFileName { get; set; }
    int TypeActiveRTS { get; set; }
    int TypeActiveRTSOnSend { get; set; }
    int TypeActiveDTR { get; set; }

    int TypeResetComunicationUnit { get; set; }
    int TypeDataBits { get; set; }
    int TypeStopBits { get; set; }
    int TypeUseFixedIncomingTCPPort { get; set; }

    int TypeFixedIncomingPort { get; set; }
    #endregion
  }
}
