/*
 * Takes inside and outside edge positions as text, holds them as metres, passes them to a rut
 * analyzer and displays the three rut depths it reports for one image row. Changing an edge writes
 * metres to the analyzer and millimetres to RuttingOptions, then recalculates; changing Location
 * also recalculates. DataFormat drives the unit conversion for both the inputs and the outputs.
 * While it is null, labels, input text and output text are left alone, although calculation still
 * runs.
 */
using System.ComponentModel.DataAnnotations;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.Analysis;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Options;
using LORDATIX.Units;

namespace ZaldaTix.Clarity
{
	/// <summary>
	/// Measures rut depth across one image row between two edge positions, keeping the text inputs
	/// in the chosen unit, the analyzer's metres and the stored options' millimetres in step.
	/// </summary>
	public class RuttingViewModel : ViewModelBase
	{
		private readonly INumberFormatter _formatter;
		private readonly IRuttingAnalyzer _analyzer;
		private readonly ImageData<float> _imageData;
		private readonly RuttingOptions _options;
		private RuttingResult _ruttingResult;
		private double _insideEdgeDistance;
		private double _outsideEdgeDistance;
		private string _insideEdgeLabel = "";
		private string _insideEdge = "";
		private string _outsideEdge = "";
		private string _outsideEdgeLabel = "";
		private string _insideDepth = "";
		private string _insideDepthLabel = "";
		private bool _isInsideDepthVisible;
		private bool _isOutsideDepthVisible;
		private bool _isCenterDepthVisible;
		private string _outsideDepth = "";
		private string _outsideDepthLabel = "";
		private string _centerDepth = "";
		private string _centerDepthLabel = "";
		private int _location;
		private DataFormatSpec? _dataFormat;

		private RuttingResult RuttingResult
		{
			get => _ruttingResult;
			set
			{
				// The setter does not compare values, so every calculation refreshes the output
				// text and visibility flags.
				_ruttingResult = value;
				UpdateOutputs();
			}
		}

		private double InsideEdgeDistance
		{
			get => _insideEdgeDistance;
			set
			{
				if (_insideEdgeDistance != value)
				{
					// Options hold millimetres, so 0.35 m is stored as 350.
					_insideEdgeDistance = value;
					// The same value goes to the saved options and to the analyzer, so later
					// views and this calculation agree.
					_options.InsideEdgePosition = value * 1000;
					_analyzer.InnerEdgeDistance = value;
					CalculateRutting();
				}
			}
		}

		public string InsideEdgeLabel
		{
			get => _insideEdgeLabel;
			private set => SetProperty(ref _insideEdgeLabel, value);
		}

		[CustomValidation(typeof(ViewModelBase), "ValidateSingle")]
		public string InsideEdge
		{
			get => _insideEdge;
			set
			{
				// The text is parsed only when SetProperty reports a change. Parsing converts from
				// the LongDistance unit to metres, so DataFormat must already be set when this
				// setter receives text.
				if (SetProperty(ref _insideEdge, value, true))
				{
					InsideEdgeDistance = _formatter.ParseDouble(value, DataFormat.LongDistance.Unit, UnitId.Meters);
				}
			}
		}

		private double OutsideEdgeDistance
		{
			get => _outsideEdgeDistance;
			set
			{
				if (_outsideEdgeDistance != value)
				{
					_outsideEdgeDistance = value;
					// Same conversion as the inside edge: metres times 1000 gives the millimetres
					// stored in the options.
					_options.OutsideEdgePosition = value * 1000;
					_analyzer.OuterEdgeDistance = value;
					CalculateRutting();
				}
			}
		}

		[CustomValidation(typeof(ViewModelBase), "ValidateSingle")]
		public string OutsideEdge
		{
			get => _outsideEdge;
			set
			{
				if (SetProperty(ref _outsideEdge, value, true))
				{
					// Parses the text the same way as InsideEdge, converting from the LongDistance
					// unit to metres.
					OutsideEdgeDistance = _formatter.ParseDouble(value, DataFormat.LongDistance.Unit, UnitId.Meters);
				}
			}
		}

		public string OutsideEdgeLabel
		{
			get => _outsideEdgeLabel;
			private set => SetProperty(ref _outsideEdgeLabel, value);
		}

		public bool IsInsideDepthVisible
		{
			get => _isInsideDepthVisible;
			private set => SetProperty(ref _isInsideDepthVisible, value);
		}

		public string InsideDepth
		{
			get => _insideDepth;
			set => SetProperty(ref _insideDepth, value);
		}

		public string InsideDepthLabel
		{
			get => _insideDepthLabel;
			private set => SetProperty(ref _insideDepthLabel, value);
		}

		public bool IsOutsideDepthVisible
		{
			get => _isOutsideDepthVisible;
			private set => SetProperty(ref _isOutsideDepthVisible, value);
		}

		public string OutsideDepth
		{
			get => _outsideDepth;
			private set => SetProperty(ref _outsideDepth, value);
		}

		public string OutsideDepthLabel
		{
			get => _outsideDepthLabel;
			private set => SetProperty(ref _outsideDepthLabel, value);
		}

		public bool IsCenterDepthVisible
		{
			get => _isCenterDepthVisible;
			private set => SetProperty(ref _isCenterDepthVisible, value);
		}

		public string CenterDepth
		{
			get => _centerDepth;
			private set => SetProperty(ref _centerDepth, value);
		}

		public string CenterDepthLabel
		{
			get => _centerDepthLabel;
			private set => SetProperty(ref _centerDepthLabel, value);
		}

		/// <summary>
		/// The row index in the image which should be analyzed for rutting.
		/// </summary>
		public int Location
		{
			get => _location;
			set
			{
				if(_location != value)
				{
					_location = value;
					CalculateRutting();
				}
			}
		}

		public DataFormatSpec? DataFormat
		{
			get => _dataFormat;
			set
			{
				// Labels come first, then the inputs. Rewriting the input text goes back through
				// the InsideEdge and OutsideEdge setters, so the formatted text is parsed again
				// into the distances before the outputs are refreshed.
				if (_dataFormat != value)
				{
					_dataFormat = value;
					UpdateLabels();
					UpdateInputs();
					UpdateOutputs();
				}
			}
		}

		public RuttingViewModel(
			ImageData<float> imageData,
			INumberFormatter formatter,
			IRuttingAnalyzer analyzer,
			RuttingOptions options)
		{
			_imageData = imageData;
			_formatter = formatter;
			_analyzer = analyzer;
			_options = options;
			// Stored millimetres become metres, so 1500 becomes 1.5. The backing fields start at
			// 0, so a stored position of 0 changes nothing: it does not update the analyzer and
			// runs no calculation.
			InsideEdgeDistance = _options.InsideEdgePosition / 1000;
			OutsideEdgeDistance = _options.OutsideEdgePosition / 1000;
		}

		private void CalculateRutting()
		{
			// The analyzer receives the raw float values of the chosen row, and assigning the
			// result refreshes the outputs.
			float[] rowValues = _imageData.GetRowValues(Location);
			RuttingResult = _analyzer.CalculateRutDepth(rowValues);
		}

		private void UpdateInputs()
		{
			if (DataFormat == null)
			{
				return;
			}

			InsideEdge = _formatter.FormatNumber(InsideEdgeDistance, UnitId.Meters, DataFormat.LongDistance);
			OutsideEdge = _formatter.FormatNumber(OutsideEdgeDistance, UnitId.Meters, DataFormat.LongDistance);
		}

		private void UpdateLabels()
		{
			if (DataFormat == null)
			{
				return;
			}

			// Edge inputs use the LongDistance unit, while the three depths use ShortDistance.
			string unit = _formatter.FormatUnit(DataFormat.LongDistance.Unit);
			InsideEdgeLabel = "Inside edge (" + unit + ")";
			OutsideEdgeLabel = "Outside edge (" + unit + ")";

			unit = _formatter.FormatUnit(DataFormat.ShortDistance.Unit);
			CenterDepthLabel = "Center rut depth (" + unit + ")";
			InsideDepthLabel = "Inside rut depth (" + unit + ")";
			OutsideDepthLabel = "Outside rut depth (" + unit + ")";
		}

		private void UpdateOutputs()
		{
			if (DataFormat == null)
			{
				return;
			}

			// NaN depths are still formatted, but their visibility flag goes false. Each of the
			// three depths is hidden independently.
			CenterDepth = _formatter.FormatNumber(RuttingResult.CenterRutDepth, UnitId.Meters, DataFormat.ShortDistance);
			IsCenterDepthVisible = !float.IsNaN(RuttingResult.CenterRutDepth);
			InsideDepth = _formatter.FormatNumber(RuttingResult.InnerRutDepth, UnitId.Meters, DataFormat.ShortDistance);
			IsInsideDepthVisible = !float.IsNaN(RuttingResult.InnerRutDepth);
			OutsideDepth = _formatter.FormatNumber(RuttingResult.OuterRutDepth, UnitId.Meters, DataFormat.ShortDistance);
			IsOutsideDepthVisible = !float.IsNaN(RuttingResult.OuterRutDepth);
		}
	}
}
