/*
 * Opens serial ports as Streams for the Connector base, with the port name held on a
 * SerialEndPoint. Line settings and timeouts are stored in fields and copied into a new
 * SerialStream only when Connect runs, so later changes do not reach a stream that is already
 * open. BeginConnect runs Connect through a delegate's asynchronous invocation, and EndConnect
 * collects the result. The m_connectDelegate field allows one pending asynchronous connect per
 * instance, so the two calls must be paired.
 */
using System;
using System.IO;
using System.IO.Ports;
using System.Threading;

namespace Meltazo.Net.SerialPort
{
    public class SerialConnector : Connector
    {
        private int m_baudRate;
        private int m_readTimeout;
        private int m_writeTimeout;
        private Parity m_parity;
        private int m_dataBits;
        private StopBits m_stopBits;
        private Handshake m_handshake;
        /// <summary>
        /// Non-null only between a BeginConnect and its EndConnect.
        /// </summary>
        private ConnectDelegate m_connectDelegate;

        /// <summary>
        /// These are used by the port-name-only and parameterless constructors. The timeout
        /// defaults are not read; those constructors assign the literal -1 instead.
        /// </summary>
        private static int DefaultBaudRate = 9600;
        private static int DefaultReadTimeout = -1;
        private static int DefaultWriteTimeout = -1;
        private static Parity DefaultParity = Parity.None;
        private static int DefaultDataBits = 8;
        private static StopBits DefaultStopBits = StopBits.One;
        private static Handshake DefaultHandshake = Handshake.None;

        /// <summary>
        /// Takes the line settings from the caller but always starts with no handshake and infinite
        /// (-1) timeouts.
        /// </summary>
        public SerialConnector(string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits)
            : base(new SerialEndPoint(portName))
        {
            m_baudRate = baudRate;
            m_parity = parity;
            m_dataBits = dataBits;
            m_stopBits = stopBits;
            m_handshake = DefaultHandshake;
            m_readTimeout = -1;
            m_writeTimeout = -1;
        }

        public SerialConnector(string portName)
            : base(new SerialEndPoint(portName))
        {
            m_baudRate = DefaultBaudRate;
            m_parity = DefaultParity;
            m_dataBits = DefaultDataBits;
            m_stopBits = DefaultStopBits;
            m_handshake = DefaultHandshake;
            m_readTimeout = -1;
            m_writeTimeout = -1;
        }

        public SerialConnector()
            : base(new SerialEndPoint())
        {
            m_baudRate = DefaultBaudRate;
            m_parity = DefaultParity;
            m_dataBits = DefaultDataBits;
            m_stopBits = DefaultStopBits;
            m_handshake = DefaultHandshake;
            m_readTimeout = -1;
            m_writeTimeout = -1;
        }

        /// <summary>
        /// Reads and writes the name on the endpoint object rather than on a field here, so a
        /// change takes effect at the next Connect.
        /// </summary>
        public string PortName
        {
            get { return ((SerialEndPoint)EndPoint).PortName; }
            set { ((SerialEndPoint)EndPoint).PortName = value; }
        }

        public int BaudRate
        {
            get { return m_baudRate; }
            set { m_baudRate = value; }
        }

        public Parity Parity
        {
            get { return m_parity; }
            set { m_parity = value; }
        }

        public int DataBits
        {
            get { return m_dataBits; }
            set { m_dataBits = value; }
        }

        public int ReadTimeout
        {
            get { return m_readTimeout; }
            set
            {
                // -1 is the only negative value allowed, and the stream treats it as no timeout.
                // For example, 0 and 500 are accepted and -2 throws. Checking here makes a bad
                // value fail at assignment rather than inside Connect.
                if ((value < 0) && (value != -1))
                    throw new ArgumentOutOfRangeException("ReadTimeout");
                else
                    m_readTimeout = value;
            }
        }

        public int WriteTimeout
        {
            get { return m_writeTimeout; }
            set
            {
                // Same rule as ReadTimeout.
                if ((value < 0) && (value != -1))
                    throw new ArgumentOutOfRangeException("WriteTimeout");
                else
                    m_writeTimeout = value;
            }
        }

        public StopBits StopBits
        {
            get { return m_stopBits; }
            set { m_stopBits = value; }
        }

        public Handshake Handshake
        {
            get { return m_handshake; }
            set { m_handshake = value; }
        }

        /// <summary>
        /// Writes every stored setting to the new stream before calling Open. An exception from a
        /// setter or from Open propagates to the caller, and no stream is returned.
        /// </summary>
        public override Stream Connect()
        {
            SerialStream objStream = new SerialStream(((SerialEndPoint)EndPoint).PortName);
            objStream.BaudRate = m_baudRate;
            objStream.Parity = m_parity;
            objStream.DataBits = m_dataBits;
            objStream.StopBits = m_stopBits;
            objStream.Handshake = m_handshake;
            objStream.ReadTimeout = m_readTimeout;
            objStream.WriteTimeout = m_writeTimeout;
            objStream.Open();
            return objStream;
        }

        public override IAsyncResult BeginConnect(AsyncCallback callback, Object state)
        {
            ConnectDelegate objDelegate = new ConnectDelegate(this.Connect);
            // Atomically installs the delegate only when none is pending. A second BeginConnect
            // before EndConnect throws InvalidOperationException and leaves the first one intact.
            if (Interlocked.CompareExchange<ConnectDelegate>(ref m_connectDelegate, objDelegate, null) != null)
                throw new InvalidOperationException();
            return m_connectDelegate.BeginInvoke(callback, state);
        }

        public override Stream EndConnect(IAsyncResult result)
        {
            // Takes and clears the pending delegate in one step before EndInvoke, so the instance
            // is ready for a new BeginConnect even when EndInvoke rethrows an exception from
            // Connect. Calling EndConnect with nothing pending throws.
            ConnectDelegate objDelegate = Interlocked.Exchange<ConnectDelegate>(ref m_connectDelegate, null);
            if (objDelegate == null)
                throw new InvalidOperationException();
            return objDelegate.EndInvoke(result);
        }

        private delegate Stream ConnectDelegate();
    }
}
