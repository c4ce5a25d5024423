using System;

namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// Wraps connection parameters so callers can test for a usable address before reading it; the
  /// constructor already rejects null, so AddressValid is true for any constructed instance.
  /// </summary>
  internal class DeviceAddressCustom
  {
    private ConnectionParameters mConnectionParams;

    /// <summary>
    /// Default constructor.
    /// </summary>
    /// <param name="connParams">Connection parameters.</param>
    /// <exception cref="NullReferenceException">connParams</exception>
    public DeviceAddressCustom(ConnectionParameters connParams)
    {
      if (null == connParams)
      {
        throw new NullReferenceException("The Connection Parameters are null.");
      }
      mConnectionParams = connParams;
    }

    /// <summary>
    /// Gets the IED address.
    /// </summary>
    /// <value>Current IED address.</value>
    public int IEDAddress
    {
      get
      {
        // Returns 0 rather than throwing when no parameters are held.
        if (null == mConnectionParams)
        {
          return 0;
        }
        return mConnectionParams.DeviceAddress;
      }
    }

    /// <summary>
    /// Determines whether this instance is a valid IED address.
    /// </summary>
    /// <value>
    /// True if this instance is valid; otherwise, false.
    /// </value>
    public bool AddressValid
    {
      get { return (null != mConnectionParams); }
    }
  }
}
