/*
 * Builds a ProjectViewModel for a folder path by wrapping the path in a DirectorySource,
 * refreshing that source once, and passing it, the caller's settings and the services this factory
 * received at construction into the new view model. Every call creates its own MapViewModel, while
 * the other services are passed through as the same instances each time.
 */
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Map;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Profiles;

namespace ZaldaTix.Clarity
{
	public class ProjectViewModelFactory : IProjectViewModelFactory
	{
		private readonly ImageExporter _imageExporter;
		private readonly INumberFormatter _numberFormatter;
		private readonly ScaleFactory _scaleFactory;
		private readonly IProfileViewModelFactory _profileViewModelFactory;

		private ViewModelFactory ViewModelFactory { get; }
		private PavementSurfaceBuilder SurfaceBuilder { get; }
		private IDialogFactory DialogFactory { get; }
		private MagickQ16ImageFactory ImageFactory { get; }
		private IMapProviderFactory MapProviderFactory { get; }

		public ProjectViewModelFactory(
			ViewModelFactory viewModelFactory,
			PavementSurfaceBuilder surfaceBuilder,
			IDialogFactory dialogFactory,
			ImageExporter imageExporter,
			MagickQ16ImageFactory magickImageFactory,
			IMapProviderFactory mapProviderFactory,
			INumberFormatter numberFormatter,
			IProfileViewModelFactory profileViewModelFactory,
			ScaleFactory scaleFactory)
		{
			ViewModelFactory = viewModelFactory;
			SurfaceBuilder = surfaceBuilder;
			DialogFactory = dialogFactory;
			_imageExporter = imageExporter;
			ImageFactory = magickImageFactory;
			MapProviderFactory = mapProviderFactory;
			_numberFormatter = numberFormatter;
			_profileViewModelFactory = profileViewModelFactory;
			_scaleFactory = scaleFactory;
		}

		public ProjectViewModel CreateProjectViewModel(string path, Settings settings)
		{
			var projectSource = new DirectorySource(path);
			// Refresh runs before construction, so the view model receives a source that has
			// already been refreshed rather than a bare path wrapper.
			projectSource.Refresh();

			// The initializer runs after the constructor returns: the new view model shows valid
			// pixels and leaves invalid-pixel highlighting off.
			return new ProjectViewModel(
				projectSource,
				ViewModelFactory,
				SurfaceBuilder,
				DialogFactory,
				_imageExporter,
				ImageFactory,
				settings,
				new MapViewModel(MapProviderFactory),
				_numberFormatter,
				_profileViewModelFactory,
				_scaleFactory
			)
			{
				ShowValidPixels = true,
				HighlightInvalidPixels = false
			};
		}
	}
}
