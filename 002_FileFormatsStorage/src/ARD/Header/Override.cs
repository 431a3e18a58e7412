using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml.Serialization;
using FenveDor;

namespace FileFormatsStorage.ARD.Header
{
	[Serializable]
	public class OverrideDescription
	{
		/// <summary>
		/// Type of override
		/// </summary>
		public int Type { get; set; }
		/// <summary>
		/// Name of the variable/property to override
		/// </summary>
		public string Name { get; set; }
	}

	/// <summary>
	/// an individual metadata override statement
	/// </summary>
	[Serializable]
	public class Override
	{
		/// <summary>
		/// override target is a header string
		/// </summary>
		public const int TYPE_HEADER = 0;
		/// <summary>
		/// override target is an RaltalinData object property
		/// </summary>
		public const int TYPE_AMESDATA = 1;

		/// <summary>
		/// Type code for override statement
		/// </summary>
		public int Type { get; set; }

		/// <summary>
		/// Name of the object/property to override value
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Value to override object/property with
		/// </summary>
		public string Value { get; set; }

		/// <summary>
		/// Apply override statement to RaltalinData object
		/// </summary>
		/// <param name="ad">RaltalinData object to update</param>
		public void Apply(RaltalinData ad)
		{
			object obj = null;
			object newval = null;

			switch (Type)
			{
				case TYPE_HEADER:
					// Header overrides go straight into the HeaderVals indexer, which adds a
					// missing key or replaces an existing one.
					ad.HeaderVals[Name] = Value;
					break;
				case TYPE_AMESDATA:
					obj = ad;
					break;
			}

			// Only RaltalinData overrides reach the reflection path; any unknown Type code is
			// quietly ignored.
			if (obj != null)
			{
				bool assigned = false;
				Type t = obj.GetType();
				// Public instance fields are tried first, then properties with the same name, and
				// the first one that converts and assigns wins.
				FieldInfo[] fi = t.GetFields(BindingFlags.Instance | BindingFlags.Public);
				PropertyInfo[] pi = t.GetProperties(BindingFlags.Instance | BindingFlags.Public);

				foreach (FieldInfo f in fi)
					if (f.Name == Name)
						try
						{
							newval = convertValTo(f.FieldType);
							f.SetValue(obj, newval);
							assigned = true;
							break;
						}
						catch (Exception) { continue; }

				if (!assigned)
					foreach (PropertyInfo p in pi)
						if (p.Name == Name)
							try
							{
								newval = convertValTo(p.PropertyType);
								p.SetValue(obj, newval, null);
								assigned = true;
								break;
							}
							catch (Exception) { continue; }
			}
		}

		/// <summary>
		/// Uses the type's TypeDescriptor converter, so Value must be text that converter parses,
		/// such as "True" for bool or an enum member name.
		/// </summary>
		private object convertValTo(Type t)
		{
			var c = TypeDescriptor.GetConverter(t);
			return c.ConvertFromString(Value);
		}
	}

	/// <summary>
	/// Class encapsulated metadata overriden
	/// </summary>
	[Serializable]
	public class HeaderOverrides
	{
		/// <summary>
		/// collection of metadata overriden by user
		/// </summary>
		public List<Override> Overrides { get { return _overrides; } set { if (_overrides != value) _overrides = value; } }
		private List<Override> _overrides = new List<Override>();

		/// <summary>
		/// Available RaltalinData properties that can be overriden
		/// </summary>
		public static OverrideDescription[] Descriptions;

		static HeaderOverrides()
		{
			// These are the only RaltalinData members captured by FromRaltalinData; add a name
			// here to make another member overridable.
			Descriptions = new OverrideDescription[]
			{
				new OverrideDescription { Type = Override.TYPE_AMESDATA, Name = "ReferenceUnits" },
				new OverrideDescription { Type = Override.TYPE_AMESDATA, Name = "BeginningReference" },
				new OverrideDescription { Type = Override.TYPE_AMESDATA, Name = "CollectionDir" },
			};
		}

		/// <summary>
		/// Updates an existing RaltalinData instance with stored values
		/// </summary>
		/// <param name="ad">RaltalinData instance to update</param>
		public void Apply(RaltalinData ad)
		{
			// Overrides run in list order, so a later entry with the same name wins.
			foreach (Override o in Overrides)
				o.Apply(ad);
		}

		/// <summary>
		/// Creates a new instance of the class from existing metadata
		/// </summary>
		/// <param name="ad">RaltalinData object to extra overrideable metadata from</param>
		/// <returns>New HeaderOverrides instance, contains all metadata from current RaltalinData instance</returns>
		public static HeaderOverrides FromRaltalinData(RaltalinData ad)
		{
			HeaderOverrides retVal = new HeaderOverrides();

			foreach (OverrideDescription od in Descriptions)
			{
				object obj = null;
				object newval = null;

				switch (od.Type)
				{
					case Override.TYPE_AMESDATA:
						obj = ad;
						break;
				}

				if (obj != null)
				{
					Type t = obj.GetType();
					// Properties are tried before fields, the reverse of the order Apply uses.
					PropertyInfo pi = t.GetProperty(od.Name);

					if (pi != null)
					{
						newval = pi.GetValue(obj, null);
						retVal.Overrides.Add(new Override
						{
							Type = od.Type,
							Name = od.Name,
							Value = (newval == null) ? null : newval.ToString()
						});
					}
					else
					{
						FieldInfo fi = t.GetField(od.Name);

						if (fi != null)
						{
							newval = fi.GetValue(obj);
							retVal.Overrides.Add(new Override
							{
								Type = od.Type,
								Name = od.Name,
								Value = (newval == null) ? null : newval.ToString()
							});
						}
					}
				}
			}

			// Header values follow the RaltalinData members, so reapplying writes every header key
			// back.
			foreach (KeyValuePair<string, string> entry in ad.HeaderVals)
				retVal.Overrides.Add(new Override
				{
					Type = Override.TYPE_HEADER,
					Name = entry.Key,
					Value = entry.Value
				});

			return retVal;
		}

		/// <summary>
		/// Serialize metadata object to file
		/// </summary>
		/// <param name="path">Destination file path</param>
		public void Serialize(string path)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(HeaderOverrides));
			using (TextWriter WriteFileStream = new StreamWriter(path, false, Encoding.Unicode))
			{
				try { serializer.Serialize(WriteFileStream, this); }
				catch (Exception e)
				{
					RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.RaltalinRunData.Header.HeaderOverrides", "Serialize error - " + e.Message);
				}
				return;
			}
		}

		/// <summary>
		/// Returns new defaulted instance of the class by deserializing a memory stream
		/// </summary>
		/// <param name="ms">MemoryStream</param>
		public static HeaderOverrides Deserialize(MemoryStream ms)
		{
			// Any load failure is logged and returns an empty override list, so Apply then changes
			// nothing.
			HeaderOverrides retVal = new HeaderOverrides();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(HeaderOverrides));

				// Rewinds so a stream that has just been filled can be read from the start.
				ms.Position = 0;
				try { retVal = (HeaderOverrides)serializer.Deserialize(ms); }
				catch (Exception e)
				{
					RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.RaltalinRunData.Header.HeaderOverrides", "Deserialize error - " + e.Message);
				}
			}
			catch (Exception e)
			{
				RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.RaltalinRunData.Header.HeaderOverrides", "Deserialize error - " + e.Message);
			}
			return retVal;
		}
	}
}
