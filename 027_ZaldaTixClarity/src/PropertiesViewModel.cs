/*
 * Turns the header information of a PavementSurface into a flat, read-only list of group, name and
 * value rows for a properties display. Setting either Surface or DataFormat to a different value
 * rebuilds the whole list, so the two can be assigned in either order. Three loaders each append
 * one group (file info, intensity, range) to a single shared collection, which is published only
 * once it is complete. Speeds and distances are converted from metres per second or metres into
 * the units chosen in DataFormat, and that unit is written into the row name.
 */
using System;
using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Model;
using LORDATIX.Units;

namespace ZaldaTix.Clarity
{
	/// <summary>
	/// Exposes the formatted header rows for binding; callers set Surface and DataFormat and read
	/// AllItems.
	/// </summary>
	public class PropertiesViewModel : ObservableObject
	{
		private readonly INumberFormatter _numberFormatter;

		/// <summary>
		/// Both the surface and the format feed LoadProperties; a change to either one triggers a
		/// full rebuild.
		/// </summary>
		private PavementSurface? _surface;
		private ReadOnlyCollection<PropertyItemVM>? _allItems;
		private DataFormatSpec? _dataFormat;

		public PavementSurface? Surface
		{
			get => _surface;
			set
			{
				// Assigning a value equal to the current one skips the rebuild, so reassigning the
				// same surface costs nothing.
				if (_surface != value)
				{
					_surface = value;
					LoadProperties();
				}
			}
		}

		public ReadOnlyCollection<PropertyItemVM>? AllItems
		{
			get => _allItems;
			// Each rebuild assigns a new collection instance, so change notification is raised on
			// every rebuild even when the rows match the previous ones.
			private set => SetProperty(ref _allItems, value);
		}

		public DataFormatSpec? DataFormat
		{
			get => _dataFormat;
			set
			{
				if(_dataFormat != value)
				{
					_dataFormat = value;
					LoadProperties();
				}
			}
		}

		public PropertiesViewModel(INumberFormatter numberFormatter)
		{
			_numberFormatter = numberFormatter;
		}

		private void LoadProperties()
		{
			// With no surface the list becomes null rather than empty, so a bound view receives no
			// collection at all.
			if (Surface == null)
			{
				AllItems = null;
				return;
			}
			// If Surface is set but DataFormat is null, every loader returns early and the result
			// is an empty, non-null list.
			var allItems = new Collection<PropertyItemVM>();
			LoadFileInfo(allItems);
			LoadIntensity(allItems);
			LoadRange(allItems);
			// The rows are gathered into a local collection first, so the view receives one change
			// notification per rebuild instead of one per row.
			AllItems = new ReadOnlyCollection<PropertyItemVM>(allItems);
		}

		private void LoadFileInfo(Collection<PropertyItemVM> destination)
		{
			// The whole group is skipped without a format, including the rows that need no unit
			// conversion.
			if(Surface == null || DataFormat == null)
			{
				return;
			}

			string itemName;
			string valueString;

			const string groupName = "File info";

			// Numeric values use the current culture, so decimal separators follow the user's
			// locale.
			var info = Surface.Info;
			destination.Add(new PropertyItemVM(groupName, Resources.Version, info.FileVersion));
			destination.Add(new PropertyItemVM(groupName, Resources.SoftwareVersion, info.SoftwareVersion));
			destination.Add(new PropertyItemVM(groupName, Resources.StateName, info.StateName));
			destination.Add(new PropertyItemVM(groupName, Resources.RouteName, info.RouteName));
			destination.Add(new PropertyItemVM(groupName, Resources.Heading, info.Heading.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.LaneIndex, info.LaneIndex.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.FileSerialNumber, info.FileSerialNumber.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.Longitude, info.GpsLongitude.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.Latitude, info.GpsLatitude.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.DmiReading, info.DmiReading.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			// The "o" round-trip format is culture-invariant, unlike the numeric rows around it.
			destination.Add(new PropertyItemVM(groupName, Resources.DateCollected, info.CollectionTimestamp.ToString("o")));
			// Speed is stored in metres per second and converted to DataFormat.Speed; the row name
			// gets the formatted unit in parentheses so the value can be shown as a bare number.
			itemName = Resources.Speed + " (" + _numberFormatter.FormatUnit(DataFormat.Speed.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(info.Speed, UnitId.MetersPerSec, DataFormat.Speed);
			destination.Add(new PropertyItemVM(groupName, itemName,  valueString));
			destination.Add(new PropertyItemVM(groupName, Resources.TimeStamp, info.CreationTimestamp.ToString("o")));
			destination.Add(new PropertyItemVM(groupName, Resources.VehicleName, info.VehicleName));
			destination.Add(new PropertyItemVM(groupName, Resources.OperatorName, info.OperatorName));
			destination.Add(new PropertyItemVM(groupName, Resources.ContractorName, info.ContractorName));
			destination.Add(new PropertyItemVM(groupName, Resources.SensorSystem, info.SensorSystem));
		}

		private void LoadIntensity(Collection<PropertyItemVM> destination)
		{
			if (Surface == null || DataFormat == null)
			{
				return;
			}

			string itemName;
			string valueString;

			const string groupName = "Intensity";

			var intensity = Surface.Info.IntensityHeaders;
			// These values use their default ToString with no culture argument.
			destination.Add(new PropertyItemVM(groupName, Resources.IntensityPixelStorageOrder, intensity.PixelStorage2d.ToString()));
			destination.Add(new PropertyItemVM(groupName, Resources.IntensityCodec, intensity.Codec2d.ToString()));
			itemName = Resources.IntensityLongitudinalResolution + " (" + _numberFormatter.FormatUnit(DataFormat.ShortDistance.Unit) + ")";
			// Resolutions are stored in metres and shown in the ShortDistance unit.
			valueString = _numberFormatter.FormatNumber(intensity.LongitudinalResolution2d, UnitId.Meters, DataFormat.ShortDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
			itemName = Resources.IntensityTransverseResolution + " (" + _numberFormatter.FormatUnit(DataFormat.ShortDistance.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(intensity.TransverseResolution2d, UnitId.Meters, DataFormat.ShortDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
			// Width and length are pixel counts, so they need no conversion and carry a fixed "px"
			// label.
			itemName = Resources.IntensityWidth + " (px)";
			destination.Add(new PropertyItemVM(groupName, itemName, intensity.Width2d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			itemName = Resources.IntensityLength + " (px)";
			destination.Add(new PropertyItemVM(groupName, itemName, intensity.Length2d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.IntensityDataBitDepth, intensity.DataBitDepth2d.ToString()));
			itemName = Resources.IntensityDataSize + " (bytes)";
			destination.Add(new PropertyItemVM(groupName, itemName, intensity.DataSize2d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.IntensityCompressionQuality, intensity.CompressionQuality2d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			// The f0 format rounds to a whole number with no decimals, so 12.6 is shown as "13".
			destination.Add(new PropertyItemVM(groupName, Resources.IntensityInvalidPixelValue, $"{intensity.InvalidPixelValue2d:f0}"));
		}

		private void LoadRange(Collection<PropertyItemVM> destination)
		{
			if (Surface == null || DataFormat == null)
			{
				return;
			}

			string itemName;
			string valueString;

			const string groupName = "Range";

			// The range group follows the intensity layout and adds vertical resolution,
			// registration and the baseline range value.
			var range = Surface.Info.RangeHeaders;

			destination.Add(new PropertyItemVM(groupName, Resources.RangePixelStorageOrder, range.PixelStorage3d.ToString()));
			destination.Add(new PropertyItemVM(groupName, Resources.RangeCodec, range.Codec3d.ToString()));

			itemName = Resources.RangeLongitudinalResolution + " (" + _numberFormatter.FormatUnit(DataFormat.ShortDistance.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(range.LongitudinalResolution3d, UnitId.Meters, DataFormat.ShortDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
			itemName = Resources.RangeTransverseResolution + " (" + _numberFormatter.FormatUnit(DataFormat.ShortDistance.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(range.TransverseResolution3d, UnitId.Meters, DataFormat.ShortDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
			// Vertical resolution is converted from metres to the ShortDistance unit in the same
			// way as the other two resolutions.
			itemName = Resources.RangeVerticalResolution + " (" + _numberFormatter.FormatUnit(DataFormat.ShortDistance.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(range.VerticalResolution3d, UnitId.Meters, DataFormat.ShortDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
			itemName = Resources.RangeWidth + " (px)";
			destination.Add(new PropertyItemVM(groupName, itemName, range.Width3d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			itemName = Resources.RangeLength + " (px)";
			destination.Add(new PropertyItemVM(groupName, itemName, range.Length3d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.RangeDataBitDepth, range.DataBitDepth3d.ToString()));
			itemName = Resources.RangeDataSize + " (bytes)";
			destination.Add(new PropertyItemVM(groupName, itemName, range.DataSize3d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.RangeCompressionQuality, range.CompressionQuality3d.ToString(System.Globalization.CultureInfo.CurrentCulture)));
			destination.Add(new PropertyItemVM(groupName, Resources.RangeRegistration, range.Registration3d.ToString()));
			destination.Add(new PropertyItemVM(groupName, Resources.RangeInvalidPixelValue, $"{range.InvalidPixelValue3d:f0}"));
			// The baseline value uses the LongDistance unit, unlike the resolutions above, which
			// use ShortDistance.
			itemName = Resources.RangeBaselineRangeValue + " (" + _numberFormatter.FormatUnit(DataFormat.LongDistance.Unit) + ")";
			valueString = _numberFormatter.FormatNumber(range.BaselineRangeValue, UnitId.Meters, DataFormat.LongDistance);
			destination.Add(new PropertyItemVM(groupName, itemName, valueString));
		}
	}

	/// <summary>
	/// An immutable display row: Group is the heading it is listed under, Name already includes any
	/// unit, and Value is finished text.
	/// </summary>
	public class PropertyItemVM
	{
		public string Group { get; }
		public string Name { get; }
		public string Value { get; }

		public PropertyItemVM(string group, string name, string value)
		{
			Group = group;
			Name = name;
			Value = value;
		}
	}
}
