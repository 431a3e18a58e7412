/*
 * Builds outgoing firmware command buffers. Byte 0 is a command id chosen by the pic flag and
 * bytes 1–6 hold the MAC. A data write also appends its payload and a two-byte CRC, and both
 * classes read the id and MAC back from the same buffer.
 */
namespace Packets.Module
{
	public class FirmwareClose
	{
		private byte[] _buffer = new byte[7];
		public FirmwareClose(byte[] mac, bool pic = false)
		{
			_buffer[0] = pic ? (byte)8 : (byte)4;
			if (mac.Length == 6)
				System.Array.Copy(mac, 0, _buffer, 1, mac.Length); 
		}
		public byte Id { get { return _buffer[0]; } }
		public string MACAddress { get { return string.Format("{0:x2}:{1:x2}:{2:x2}:{3:x2}:{4:x2}:{5:x2}", _buffer[1], _buffer[2], _buffer[3], _buffer[4], _buffer[5], _buffer[6]); } }
		public byte[] Buffer { get { return _buffer; } }
	}

	public class FirmwareDataWriteLegacy : IFirmwareDataWrite
	{
		private byte[] _buffer = new byte[7];

		public FirmwareDataWriteLegacy(byte[] mac, byte[] data, bool pic = false)
		{
            // Sized as id + MAC + payload + CRC, so a 6-byte MAC with 16 payload bytes gives 25
            // bytes. A MAC that is not six bytes is not copied, but its length still sets where
            // the payload starts.
            _buffer = new byte[1 + mac.Length + data.Length + 2];
			_buffer[0] = pic ? (byte)7 : (byte)3;
			if (mac.Length == 6)
				System.Array.Copy(mac, 0, _buffer, 1, mac.Length);
			System.Array.Copy(data, 0, _buffer, 1 + mac.Length, data.Length);
			// The CRC covers every byte before the last two, and the converter's byte 1 is written
			// before its byte 0.
			byte[] bcrc = System.BitConverter.GetBytes(CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2));
			_buffer[_buffer.Length - 2] = bcrc[1];
			_buffer[_buffer.Length - 1] = bcrc[0];
		}
		public byte Id { get { return _buffer[0]; } }
		public string MACAddress { get { return string.Format("{0:x2}:{1:x2}:{2:x2}:{3:x2}:{4:x2}:{5:x2}", _buffer[1], _buffer[2], _buffer[3], _buffer[4], _buffer[5], _buffer[6]); } }
		public byte[] Buffer { get { return _buffer; } }
	}
}
