/*
 * Decodes 15-byte status records read from sensor ports into typed update objects, and defines
 * event argument types that carry a port or an error code. XCSensorUpdateCommand drives the read:
 * Execute asks the protocol handler for one port and keeps the returned update for SensorUpdate.
 * RcuSensorUpdate and XCHumiditySensorUpdate each check the buffer and offset, then copy fields
 * from fixed byte positions. The RCU update stores firmware, address and calibration fields raw
 * and decodes them only when the matching property is read.
 */
using System;
using System.Text;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Compensation;
using Meltazo.IO;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
  public class XCSensorUpdatedEventArgs : EventArgs
  {
    public XCSensorUpdatedEventArgs(XCSensorPort port)
    {
      m_port = port;
    }

    public XCSensorPort Port
    {
      get { return m_port; }
    }

    XCSensorPort m_port;
  }

  public class XCFailedEventArgs : EventArgs
  {
    public XCFailedEventArgs(XCErrorCode errorCode)
    {
      m_errorCode = errorCode;
    }

    public XCErrorCode ErrorCode
    {
      get { return m_errorCode; }
    }

    XCErrorCode m_errorCode;
  }

  public class XCSensorUpdateCommand : Command
  {
    public XCSensorUpdateCommand(XCSensorPort port, XCProtocolHandler protocol)
    {
      if (protocol == null)
      {
        throw new ArgumentNullException("protocol");
      }
      
      m_port = port;
      m_protocol = protocol;
    }

    /// <summary>
    /// Until this runs, SensorUpdate returns null; each call replaces the stored update with a
    /// fresh read of the same port.
    /// </summary>
    public override void Execute()
    {
      m_sensorUpdate = m_protocol.ReadSensorPort(m_port);
    }

    public XCSensorUpdate SensorUpdate
    {
      get { return m_sensorUpdate; }
    }

    XCSensorPort m_port;
    XCProtocolHandler m_protocol;
    XCSensorUpdate m_sensorUpdate;
  }

  public abstract class XCSensorUpdate
  {
    /// <summary>
    /// PortStatus stays Invalid unless a derived constructor sets it from the buffer.
    /// </summary>
    protected XCSensorUpdate()
    {
      m_portStatus = SensorStatus.Invalid;
    }

    public SensorStatus PortStatus
    {
      get { return m_portStatus; }
      protected set { m_portStatus = value; }
    }

    SensorStatus m_portStatus;
  }

  public class RcuSensorUpdate : XCSensorUpdate
  {
    internal RcuSensorUpdate(byte[] buffer, int offset)
    {
      if (buffer == null)
      {
        throw new ArgumentNullException("buffer");
      }
      if (offset < 0)
      {
        throw new ArgumentException(Properties.Resources.ArgumentOutOfRange_NeedNonNegNum, "offset");
      }
      // Fifteen bytes are needed: port status at 0, firmware at 1-2, address at 3-5, RCU status at
      // 6, offset at 7-8, calibration date at 9-12 and reading at 13-14.
      if (buffer.Length - offset < 15)
      {
        throw new ArgumentException(Properties.Resources.Argument_InvalidOffLen, "offset");
      }

      PortStatus = (SensorStatus)buffer[offset];
      m_firmwareVersion = BitConverter.ToUInt16(buffer, offset + 1);
      // Reads four bytes in host byte order but masks to the low 24 bits, so the status byte at
      // offset+6 is dropped from the address.
      m_networkAddress = BitConverter.ToInt32(buffer, offset + 3) & 0xffffff;
      m_rcuSensorStatus = (RcuSensorStatus)buffer[offset + 6];
      m_sensorOffset = BitConverter.ToInt16(buffer, offset + 7);
      m_calibrationDate = BitConverter.ToUInt32(buffer, offset + 9);
      m_sensorReading = BitConverter.ToInt16(buffer, offset + 13);
    }

    /// <summary>
    /// Bits 12-15 give major, bits 8-11 minor and the low byte patch; for example 0x1203 decodes to
    /// 1.2.3.
    /// </summary>
    private static Version GetFirmwareVersion(ushort version)
    {
      int major = (version >> 12) & 0xf;
      int minor = (version >> 8) & 0xf;
      int patch = version & 0xff;

      return new Version(major, minor, patch);
    }

    /// <summary>
    /// Year sits in the high 16 bits, month in bits 8-15 and day in the low byte; DateTime throws
    /// if these do not form a valid date.
    /// </summary>
    private static DateTime GetCalibrationDate(uint date)
    {
      int year = (unchecked((int)date) & unchecked((int)0xffff0000)) >> 16;
      int month = (unchecked((int)date) & 0x0000ff00) >> 8;
      int day = unchecked((int)date) & 0xff;

      return new DateTime(year, month, day);
    }

    private static string GetSerialNumber(int address)
    {
      const char SerialNumberCharOffset = 'A';

      // The low 17 bits hold the serial; bits 17-21 hold a category code where 1 maps to 'A', and
      // bits 22-23 pick where that letter goes.
      int serial = address & (131072 - 1);
      char category = (char)(SerialNumberCharOffset + ((address & 4063232) >> 17) - 1);
      int productType = (address & 12582912) >> 22;
      int position;
      
      // Maps the two-bit product type to the insertion index of the category letter within the
      // digit string.
      switch (productType)
      {
        case 0:
          position = 1;
          break;

        case 1:
          position = 2;
          break;

        case 2:
          position = 0;
          break;

        case 3:
          position = 3;
          break;

        default:
          throw new ArgumentException(Properties.Resources.Argument_InvalidAddress, "address");
      }

      // Pad the serial number out to 5 digits, because Meltazo rely on this
      // property of the serial numbers for all future processing.
      StringBuilder sb = new StringBuilder(
        serial.ToString("D5", System.Globalization.CultureInfo.InvariantCulture),
        6);
      // Example: serial 42, category 2 and product type 0 give "00042" with 'B' inserted at index
      // 1, yielding "0B0042".
      sb.Insert(position, category);

      return sb.ToString();
    }

    #region Properties

    public Version FirmwareVersion
    {
      get { return GetFirmwareVersion(m_firmwareVersion); }
    }

    public int NetworkAddress
    {
      get { return m_networkAddress; }
    }

    public string SerialNumber
    {
      get { return GetSerialNumber(m_networkAddress); }
    }

    public int SensorOffset
    {
      get { return m_sensorOffset; }
    }

    public RcuSensorStatus RcuSensorStatus
    {
      get { return m_rcuSensorStatus; }
    }

    public int SensorReading
    {
      get { return m_sensorReading; }
    }

    public DateTime CalibrationDate
    {
      get { return GetCalibrationDate(m_calibrationDate); }
    }

    #endregion

    ushort m_firmwareVersion;
    int m_networkAddress;
    int m_sensorOffset;
    RcuSensorStatus m_rcuSensorStatus;
    int m_sensorReading;
    uint m_calibrationDate;
  }

  public class XCHumiditySensorUpdate : XCSensorUpdate
  {
    internal XCHumiditySensorUpdate(byte[] buffer, int offset)
    {
      if (buffer == null)
      {
        throw new ArgumentNullException("buffer");
      }
      if (offset < 0)
      {
        throw new ArgumentException(Properties.Resources.ArgumentOutOfRange_NeedNonNegNum, "offset");
      }
      if (buffer.Length - offset < 15)
      {
        throw new ArgumentException(Properties.Resources.Argument_InvalidOffLen, "offset");
      }

      // Ensure all independent fields hold zero. If not we have a misinterpretation of
      // the buffer.
      bool invalidData = (buffer[1 + offset] == 0);
      invalidData = invalidData && (buffer[2 + offset] == 0);
      invalidData = invalidData && (buffer[3 + offset] == 0);
      invalidData = invalidData && (buffer[4 + offset] == 0);
      invalidData = invalidData && (buffer[5 + offset] == 0);
      invalidData = invalidData && (buffer[9 + offset] == 0);
      invalidData = invalidData && (buffer[10 + offset] == 0);
      invalidData = invalidData && (buffer[11 + offset] == 0);
      invalidData = invalidData && (buffer[12 + offset] == 0);

      // Throws unless bytes 1-5 and 9-12 are all zero; in the RCU layout these bytes hold
      // firmware, address and calibration date.
      if (!invalidData)
      {
        throw new System.IO.InvalidDataException();
      }

      // Byte 6 holds the humidity sensor status, bytes 7-8 the temperature and bytes 13-14 the
      // humidity, each a signed 16-bit value in host byte order.
      PortStatus = (SensorStatus)buffer[offset];
      m_humiditySensorStatus = (XCHumiditySensorStatus)buffer[6 + offset];
      m_temperatureReading = BitConverter.ToInt16(buffer, 7 + offset);
      m_humidityReading = BitConverter.ToInt16(buffer, 13 + offset);
    }

    #region Properties

    public int HumidityReading
    {
      get { return m_humidityReading; }
    }

    public XCHumiditySensorStatus SensorStatus
    {
      get { return m_humiditySensorStatus; }
    }

    public int TemperatureReading
    {
      get { return m_temperatureReading; }
    }

    #endregion

    XCHumiditySensorStatus m_humiditySensorStatus;
    int m_temperatureReading;
    int m_humidityReading;
  }
}
