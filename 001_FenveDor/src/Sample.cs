/*
 * Wraps one typed sample as a descriptor plus four data bytes, convertible to and from a five-byte
 * form that puts the identifier byte first. When the descriptor's Resolution is zero the bytes
 * hold a float; otherwise they hold an int scaled by Resolution. Byte order follows BitConverter,
 * the machine's endianness.
 */
using System;
using System.Runtime.InteropServices;

namespace FenveDor
{
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class Sample
	{
		#region Locals
		SampleDescript _description;
		byte[] _data = new byte[4];
		#endregion

		#region Construction
		public Sample(byte[] aValue)
		{
			// aValue[0] is read before the length check, so an empty array throws. Any length
			// other than 5 leaves the data at four zero bytes.
			_description = DefaultSamples.GetByteIdentifier(aValue[0]);
			if (aValue.Length == 5)
			{
				Array.Copy(aValue, 1, _data, 0, _data.Length);
			}
		}

		public Sample(SampleDescript aDescription, byte[] aData)
		{
			_description = aDescription;
			if (aData.Length == 4)
			{
				Array.Copy(aData, _data, _data.Length);
			}
		}

		public Sample(SampleDescript aDescription, double aData)
		{
			_description = aDescription;
			if (aDescription.Resolution == 0)
			{
				_data = BitConverter.GetBytes((float)aData);
			}
			else
			{
				// With Resolution 100, the value 12.345 stores int 1234, because the cast
				// truncates toward zero. Value then reads it back as 12.34.
				_data = BitConverter.GetBytes((int)(aData * _description.Resolution));
			}
		}

		public Sample(SampleDescript aDescription, uint aData)
		{
			_description = aDescription;
			_data = BitConverter.GetBytes(aData);
		}
		#endregion
		#region Public Methods
		public byte Identifier
		{
			get
			{
				return _description.Identifier;
			}
		}

		public uint Resolution
		{
			get
			{
				return _description.Resolution;
			}
		}

		public byte[] Data
		{
			get
			{
				return _data;
			}
			set
			{
				// Arrays of any other length are ignored without error. An accepted array is
				// stored by reference, not copied.
				if (value.Length == 4)
				{
					_data = value;
				}
			}
		}

		public byte[] FiveByteFormat
		{
			get
			{
				return new byte[]{_description.Identifier,_data[0],_data[1],_data[2],_data[3]};
			}
			set
			{
				if (value.Length == 5)
				{
					_description = DefaultSamples.GetByteIdentifier(value[0]);
					Array.Copy(value, 1, _data, 0, _data.Length);
				}
			}
		}

        public double Value
        {
            get
            {
                if (_description.Resolution != 0)
                {
                    return (double)BitConverter.ToInt32(_data, 0) / _description.Resolution;
                }
                return BitConverter.ToSingle(_data, 0);
            }
        }

        public uint ValueUInt32
        {
            get
            {
                // Reinterprets the raw bytes as unsigned and ignores Resolution.
                return BitConverter.ToUInt32(_data, 0);
            }
        }
		#endregion
	}
}
