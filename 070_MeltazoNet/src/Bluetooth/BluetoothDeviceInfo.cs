using System;
using System.Runtime.InteropServices;

namespace Meltazo.Net.Bluetooth
{
	/// <summary>
	/// 
	/// </summary>
	[Serializable]
    public sealed class BluetoothDeviceInfo : IEquatable<BluetoothDeviceInfo>
    {
		/// <summary>
		/// Holds the device name and its end point; both are checked as non-null when constructed,
		/// so Equals, GetHashCode and ToString can use them without null checks.
		/// </summary>
		private string m_name;
        private BluetoothEndPoint m_endPoint;


		/// <summary>
		/// Initialises a new instance of the <see cref="BluetoothDeviceInfo"/> class.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="endPoint">The end point.</param>
        public BluetoothDeviceInfo(string name, BluetoothEndPoint endPoint)
        {
            m_name = name;
            m_endPoint = endPoint;


			// Validate parameters
			if (name == null)
				throw new ArgumentNullException("name");
			// The fields are assigned before this check, so a failing argument still throws before
			// the instance is returned to the caller.
			if (endPoint == null)
				throw new ArgumentNullException("endPoint");
        }


		/// <summary>
		/// 
		/// </summary>
        public BluetoothEndPoint EndPoint
        {
            get
            {
                return m_endPoint;
            }
        }


		/// <summary>
		/// 
		/// </summary>
        public string Name
        {
            get
            {
                return m_name;
            }
        }


		/// <summary>
		/// 
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public sealed override bool Equals(object obj)
        {
            if (object.ReferenceEquals(obj, null))
                return false;

            // The exact type must match, so an instance compared with a subclass object is never
            // equal, even if the fields agree.
            if (obj.GetType() != typeof(BluetoothDeviceInfo))
                return false;

            return this.Equals((BluetoothDeviceInfo)obj);
        }


		/// <summary>
		/// 
		/// </summary>
		/// <param name="other"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Equals(BluetoothDeviceInfo other)
        {
            // If other is null then it is impossible for it to be equal to this instance
            if (object.ReferenceEquals(other, null))
                return false;


			// Names and end points are compared by value
			bool isEqual = (m_name == other.m_name) && m_endPoint.Equals(other.m_endPoint);


			// Two device infos built from equal but separate end point objects compare equal
			// here, because the end point is compared by value.
			return isEqual;
        }


		/// <summary>
		/// 
		/// </summary>
		/// <param name="left"></param>
		/// <param name="right"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool operator ==(BluetoothDeviceInfo left, BluetoothDeviceInfo right)
        {
            // If left is null then equal only when right is also null
            if (object.ReferenceEquals(left, null))
                return object.ReferenceEquals(right, null);


			// Otherwise equal when left says it is
			return left.Equals(right);
        }


		/// <summary>
		/// 
		/// </summary>
		/// <param name="left"></param>
		/// <param name="right"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool operator !=(BluetoothDeviceInfo left, BluetoothDeviceInfo right)
        {
            // Delegates to == so both operators always agree, including when either side is null.
            return !(left == right);
        }


		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public sealed override int GetHashCode()
        {
			// Just combine the hash for the 2 members
			return m_endPoint.GetHashCode() ^ m_name.GetHashCode();
        }


		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public sealed override string ToString()
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();


			// Human readable representation of all data
			sb.AppendFormat("Name = {0}, ", m_name);
			// Produces text such as "Name = X, EndPoint = ..." using the end point's own ToString.
			sb.AppendFormat("EndPoint = {0}", m_endPoint.ToString());


			return sb.ToString();
		}
	}
}
