/*
 * Decodes a 7-byte packet made of two halves, each a status byte (0 and 3) with two data bytes
 * (1–2 and 4–5), plus a sequence byte 6. IsValid checks a nibble checksum for each half, and the
 * value properties read the data bytes under different scalings. Samples picks which values apply
 * from the Information flags built from the two status bytes. Marker and start events are
 * rate-limited through static timestamps shared by every packet.
 */
using FenveDor;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Packets.SevenByte
{
	public class Packet
	{
		private byte[] _packet = new Byte[7];
		public Information Status;
		private static DateTime _lastMarker = DateTime.Now;
		private static DateTime _lastStart = DateTime.Now;

		public Packet(byte[] aData)
		{
			// A wrong-length array leaves all seven bytes zero, yet Status is still built from
			// them.
			if (aData.Length == _packet.Length)
			{
				System.Array.Copy(aData, _packet, _packet.Length);
			}
			Status = new Information(_packet[0], _packet[3]);
		}

		public bool IsValid
		{
			get
			{
				// Each half sums its four data nibbles and the low nibble of its status byte,
				// keeps the low 4 bits, and must match the status byte's high nibble. Data 0x12,
				// 0x34 with status low nibble 1 sum to 11, so the status byte must be 0xB1.
				byte p1CheckSum1   = (byte)((byte)(_packet[1] & 0x0f) + (byte)((_packet[1] & 0xf0) >> 4) + (byte)(_packet[2] & 0x0f) + (byte)((_packet[2] & 0xf0) >> 4) + (byte)(_packet[0] & 0x0f));
				byte p2CheckSum1   = (byte)((byte)(_packet[4] & 0x0f) + (byte)((_packet[4] & 0xf0) >> 4) + (byte)(_packet[5] & 0x0f) + (byte)((_packet[5] & 0xf0) >> 4) + (byte)(_packet[3] & 0x0f));

				byte p1CheckSum = (byte)(p1CheckSum1 & 0x0f); 
				byte p2CheckSum = (byte)(p2CheckSum1 & 0x0f); 

				byte p1_checksum = (byte)(_packet[0] >> 4);
				byte p2_checksum = (byte)(_packet[3] >> 4);

				return ((p1CheckSum == p1_checksum) && (p2CheckSum == p2_checksum));

			}
		}

		public byte[] Data
		{
			get
			{
                return new byte[] { _packet[1], _packet[2], _packet[4], _packet[5] };
			}
		}

		public double Sensor1
		{
			get
			{
				// A 13-bit reading from byte 1 and the low 5 bits of byte 2, scaled so that 0
				// gives −20.0 and 8191 gives 19.995.
				return ((_packet[1] | ((_packet[2] & 0x1f) << 8)) / 204.8) - 20.0;
			}
		}

		public double Sensor2
		{
			get
			{
				return ((_packet[4] | ((_packet[5] & 0x1f) << 8)) / 204.8) - 20.0;
			}
		}

		public byte ErrorCode
		{
			get
			{
				return (byte)(_packet[1] & 0x0F);
			}
		}

		public double Battery
		{
			get
			{
				// Byte 1 maps linearly onto 0–15, so 255 gives 15.0.
				return (_packet[1] / 255.0) * 15.0;
			}
		}

		public double Speed
		{
			get
			{
				// Bytes 4 and 5 form a 16-bit little-endian count of tenths, so 1234 gives 123.4.
				return ((_packet[4] | (_packet[5] << 8)) / 10.0);
			}
		}

		public FenveDor.Sample[] Samples
		{
			get
			{
				List<Sample> samples = new List<Sample>();
				try
				{
					if (!Status.SpecialPacket)
					{
						samples.Add(new Sample(DefaultSamples.Profile_1.Profile, Sensor1));
						samples.Add(new Sample(DefaultSamples.Profile_2.Profile, Sensor2));
                    
                        if (Status.Ignore)
							samples.Add(new Sample(DefaultSamples.Events.Ignore, BitConverter.GetBytes(int.MaxValue)));

						// A marker needs more than 500 ms since the last marker and 750 ms since
						// the last start, so a start also holds back nearby markers. The static
						// stamps span all packets.
						if (Status.Event && _lastMarker.AddMilliseconds(500) < DateTime.Now && _lastStart.AddMilliseconds(750) < DateTime.Now)
						{
							samples.Add(new Sample(DefaultSamples.Events.Marker, BitConverter.GetBytes(int.MaxValue)));
							_lastMarker = DateTime.Now;
						}

						if (Status.Start && _lastStart.AddMilliseconds(750) < DateTime.Now)
						{
							samples.Add(new Sample(DefaultSamples.Events.StartStop, BitConverter.GetBytes(int.MaxValue)));
							_lastStart = DateTime.Now;
						}
					}
					else
					{
						switch (Status.Type)
						{
							case PacketType.ErrorCode:
								break;
							case PacketType.SpeedAndBattery:
								samples.Add(new Sample(DefaultSamples.System.Speed, Speed));
								samples.Add(new Sample(DefaultSamples.System.Battery, Battery));
								break;
							case PacketType.GPS_1:
								samples.Add(new Sample(DefaultSamples.GPS.Part_1, Data));
								break;
							case PacketType.GPS_2:
								samples.Add(new Sample(DefaultSamples.GPS.Part_2, Data));
								break;
							case PacketType.GPS_3:
								samples.Add(new Sample(DefaultSamples.GPS.Part_3, Data));
								break;
							case PacketType.GPS_4:
								samples.Add(new Sample(DefaultSamples.GPS.Part_4, Data));
								break;
							case PacketType.Sensor3and4Data:
								samples.Add(new Sample(DefaultSamples.Profile_3.Profile, Sensor1));
								samples.Add(new Sample(DefaultSamples.Profile_4.Profile, Sensor2));
								break;
							case PacketType.Sensor5and6Data:
								//Sensor one Only
								samples.Add(new Sample(DefaultSamples.Profile_5.Profile, Sensor1));
								break;
							default:
								break;
						}

					}
				}
				catch { }
				// An exception from the flags or a sample constructor falls through to here,
				// returning whatever samples were added before it.
				return samples.ToArray();
			}
		}

		public byte SequenceNumber
		{
			get
			{
				return _packet[6];
			}				
		}
	}
}
