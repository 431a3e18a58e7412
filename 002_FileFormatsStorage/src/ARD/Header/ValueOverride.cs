using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using UnitsLib;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// One value that replaces a header setting when a run is read (see OverrideKey).
	/// </summary>
	[XmlInclude(typeof(LengthUnits))]
	public class ValueOverride
	{
		[XmlElement] public OverrideKey Key { get; set; }
		[XmlElement] public object Value { get; set; }

		public ValueOverride() { }

		public ValueOverride(OverrideKey key, object value)
		{
			Key = key;
			Value = value;
		}
	}

	/// <summary>
	/// The overrides of a run, one per key; stored in the .vor entry and handed in by the caller.
	/// </summary>
	[XmlRoot("ValueOverrides")]
	public class ValueOverrides
	{
		[XmlElement("ValueOverride")] public List<ValueOverride> Items { get; set; } = new List<ValueOverride>();

		/// <summary>
		/// Like a dictionary, adding a key that is already there throws ArgumentException.
		/// </summary>
		public void Add(ValueOverride vo)
		{
			if (ContainsKey(vo.Key)) { throw new ArgumentException(vo.Key + " is already overridden."); }
			Items.Add(vo);
		}

		public void Add(OverrideKey key, object value)
		{
			Add(new ValueOverride(key, value));
		}

		public bool ContainsKey(OverrideKey key)
		{
			return Items.Any(x => x.Key == key);
		}

		public object GetValue(OverrideKey key)
		{
			return Items.First(x => x.Key == key).Value;
		}

		/// <summary>
		/// The overriding value of key, or defaultValue where the key is not overridden.
		/// </summary>
		public T GetOverrideValude<T>(OverrideKey key, T defaultValue)
		{
			return ContainsKey(key) ? (T)GetValue(key) : defaultValue;
		}

		public static ValueOverrides Deserialize(MemoryStream ms)
		{
			ms.Seek(0, SeekOrigin.Begin);
			return (ValueOverrides)new XmlSerializer(typeof(ValueOverrides)).Deserialize(ms);
		}
	}
}
