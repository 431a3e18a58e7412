/*
 * Creates the longitudinal and transverse profile view models, passing along the shared dialog,
 * chart, number-formatting and profile-writer services. Both methods return null when the
 * surface's range-registered data is empty, so callers must check the result before use.
 */
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.Analysis;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Options;

namespace ZaldaTix.Clarity.Profiles
{
    public class ProfileViewModelFactory : IProfileViewModelFactory
    {
        private readonly IDialogFactory _dialogFactory;
        private readonly ProfileChartFactory _profileChartFactory;
        private readonly INumberFormatter _numberFormatter;
        private readonly IProfileWriterFactory _profileExporterFactory;

        public ProfileViewModelFactory(IDialogFactory dialogFactory, ProfileChartFactory profileChartFactory, INumberFormatter numberFormatter, IProfileWriterFactory profileExporterFactory)
        {
            _dialogFactory = dialogFactory;
            _profileChartFactory = profileChartFactory;
            _numberFormatter = numberFormatter;
            _profileExporterFactory = profileExporterFactory;
        }

        public LongitudinalProfileViewModel CreateLongitudinal(PavementSurface surface, Scale scale)
        {
            LongitudinalProfileViewModel model = null!;
            // Despite the non-nullable return type, a surface with DataLength 0 gives null.
            if (surface.RangeRegisteredData.DataLength > 0)
            {
                model = new LongitudinalProfileViewModel(_dialogFactory, _profileExporterFactory, _profileChartFactory, surface, scale, _numberFormatter);
            }
            return model;
        }

        public TransverseProfileViewModel CreateTransverse(PavementSurface surface, Scale scale, RuttingOptions ruttingOptions)
        {
            TransverseProfileViewModel model = null!;
            if (surface.RangeRegisteredData.DataLength > 0)
            {
                // The transverse model also gets its own rutting view model. That view model is
                // built on a new analyzer configured with the data's row resolution and on the
                // given rutting options, and a fresh analyzer is created on each call.
                var analyzer = new RuttingAnalyzer(surface.RangeRegisteredData.RowResolution);
                var ruttingViewModel = new RuttingViewModel(surface.RangeRegisteredData, _numberFormatter, analyzer, ruttingOptions);
                model = new TransverseProfileViewModel(_dialogFactory, _profileExporterFactory, _profileChartFactory, surface, scale, ruttingViewModel, _numberFormatter);
            }
            return model;
        }
    }
}
