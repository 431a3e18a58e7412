namespace Packets.SevenByte
{
	/// <summary>
	/// The status in the low nibbles of a seven-byte packet's two header bytes (the high nibbles
	/// are the checksums). The first holds the event flags in the order of the sixteen-byte event
	/// byte (start/stop, ignore, marker) and, in bit 3, the special-packet flag; the second holds
	/// the PacketType of a special packet.
	/// </summary>
	public class Information
	{
		private readonly byte _first;
		private readonly byte _second;

		public Information(byte header1, byte header2)
		{
			_first = (byte)(header1 & 0x0F);
			_second = (byte)(header2 & 0x0F);
		}

		public bool Start { get { return (_first & 0x01) != 0; } }

		public bool Ignore { get { return (_first & 0x02) != 0; } }

		public bool Event { get { return (_first & 0x04) != 0; } }

		/// <summary>
		/// A special packet carries Type's data in place of the two profile sensors.
		/// </summary>
		public bool SpecialPacket { get { return (_first & 0x08) != 0; } }

		public PacketType Type { get { return (PacketType)_second; } }
	}
}
