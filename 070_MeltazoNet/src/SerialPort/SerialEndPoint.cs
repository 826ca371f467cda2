namespace Meltazo.Net.SerialPort
{
	using System;
	using System.Net;
	using System.Runtime.InteropServices;
	
	#pragma warning disable SA1503, SA1101


	/// <summary>Represents an endpoint to a serial port.</summary>
	public class SerialEndPoint : EndPoint, IEquatable<SerialEndPoint>
	{
		/// <summary>
		/// Used by the parameterless constructor.
		/// </summary>
		private static string DefaultComPortName = "COM1";
		private string m_portName;

		/// <summary>Initializes a new instance of the <see cref="SerialEndPoint" /> class.</summary>
		/// <param name="portName">The name of the COM port.</param>
		public SerialEndPoint(string portName)
		{
			// Goes through the PortName setter, so every instance holds a non-null, non-empty
			// name; Equals and GetHashCode rely on that.
			this.PortName = portName;
		}

		/// <summary>Initializes a new instance of the <see cref="SerialEndPoint" /> class.</summary>
		public SerialEndPoint()
		{
			this.PortName = DefaultComPortName;
		}

		/// <summary>Allocates a new <see cref="EndPoint" /> instance.</summary>
		/// <param name="socketAddress">The socket address to create.</param>
		/// <returns>Throws a <see cref="NotSupportedException" />.</returns>
		/// <exception cref="NotSupportedException">Always thrown.</exception>
		public override EndPoint Create(SocketAddress socketAddress)
		{
			// This endpoint has no socket address form: Create throws, Serialize returns null, and
			// AddressFamily is Unspecified.
			throw new NotSupportedException();
		}

		/// <summary>Determines whether the specified <see cref="Object" /> is equal to the current <see cref="SerialEndPoint" />.</summary>
		/// <param name="obj">The <see cref="Object" /> to compare to the current <see cref="SerialEndPoint" />.</param>
		/// <returns>Returns true if the specified <see cref="Object" /> is equal to the current <see cref="SerialEndPoint" />; otherwise, false.</returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			// Requires an exact type match, so a subclass instance never equals a base instance;
			// this keeps equality symmetric.
			if (obj.GetType() != typeof(SerialEndPoint))
			{
				return false;
			}
			return this.Equals((SerialEndPoint)obj);
		}

		/// <summary>Determines whether the specified <see cref="SerialEndPoint" /> is equal to the current <see cref="SerialEndPoint" />.</summary>
		/// <param name="other">The <see cref="SerialEndPoint" /> to compare to the current <see cref="SerialEndPoint" />.</param>
		/// <returns>Returns true if the specified <see cref="SerialEndPoint" /> is equal to the current <see cref="SerialEndPoint" />; otherwise, false.</returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool Equals(SerialEndPoint other)
		{
			if (other == null)
			{
				return false;
			}
			// Ordinal, case-sensitive comparison, so "COM1" does not equal "com1". GetHashCode
			// uses the same string, so equal endpoints hash alike.
			return other.m_portName.Equals(this.m_portName);
		}

		/// <summary>Serves as a hash function for a particular type.</summary>
		/// <returns>Returns a hash code for the current <see cref="Object" />.</returns>
		public override int GetHashCode()
		{
			return m_portName.GetHashCode();
		}

		/// <summary>Returns the name of the connected device.</summary>
		/// <returns>Returns the <see cref="PortName" /> of the connected realm/area.</returns>
		public override string ToString()
		{
			return this.m_portName;
		}

		/// <summary>Returns a <see cref="SocketAddress" /> instance for the current <see cref="SerialEndPoint" />.</summary>
		/// <returns>Returns a null reference.</returns>
		public override SocketAddress Serialize()
		{
			return null;
		}

		/// <summary>Returns the address family used by the current <see cref="EndPoint" />.</summary>
		public override System.Net.Sockets.AddressFamily AddressFamily
		{
			get
			{
				return System.Net.Sockets.AddressFamily.Unspecified;
			}
		}

		/// <summary>Gets or sets the name of the connected port.</summary>
		/// <value>The name of the serial port.</value>
		/// <returns>Returns the name of the connected port.</returns>
		public string PortName
		{
			get
			{
				return this.m_portName;
			}
			set
			{
				if (value == null)
				{
					throw new ArgumentNullException("value");
				}
				if (value.Length == 0)
				{
					throw new ArgumentException("The port name cannot be empty.", "value");
				}
				// A name starting with two backslashes, such as a device path, is rejected; plain
				// names such as "COM3" pass.
				if (value.StartsWith("\\\\", StringComparison.Ordinal))
				{
					throw new ArgumentException("The port name cannot start with ''.", "value");
				}
				this.m_portName = value;
			}
		}
	}
}
