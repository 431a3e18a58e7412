/*
 * Starts the WPF application. The constructor sets up Magick.NET, the Telerik theme and HTTPS map
 * tiles, then builds the dependency container and hands it to the view model base as a static
 * locator. OnStartup loads the saved settings and then resolves and shows the main view. OnExit
 * writes the settings back, so settings persist from one run to the next.
 */
using ImageMagick;
using Microsoft.Extensions.DependencyInjection;
using Ookii.Dialogs.Wpf;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Api.Magick;
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Map;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Options;
using ZaldaTix.Clarity.Profiles;
using ZaldaTix.Clarity.Services;
using System;
using System.IO;
using System.Windows;
using Telerik.Windows.Controls;
using LORDATIX.Units;
using LORDATIX.Units.Categories;

namespace ZaldaTix.Clarity;

/// <summary>
/// Interaction logic for App.xaml
/// </summary>
public partial class App : Application
{
    /// <summary>
    /// Root provider, never disposed, so OnExit can still resolve the settings manager from it.
    /// </summary>
    private ServiceProvider ServiceProvider { get; }

    /// <summary>
    /// On Windows this resolves to %LOCALAPPDATA%\ZaldaTix Clarity\1.0\, the folder that both
    /// settings files are combined into.
    /// </summary>
    private static string AppDataPath { get; } =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            @"ZaldaTix Clarity\1.0\");

    public App()
    {
        // Runs first, before any image service can be resolved or used.
        MagickNET.Initialize();
        StyleManager.ApplicationTheme = new Office2019Theme();
        Telerik.Windows.Controls.Map.ProtocolHelper.UseHttpsScheme = true;

        ServiceCollection services = new();
        ConfigureServices(services);
        ServiceProvider = services.BuildServiceProvider();
        // Must be set before any view model is built, and OnStartup's resolves come only after the
        // constructor ends.
        ViewModels.ViewModelBase._ServiceProvider = ServiceProvider;
    }

    protected override void OnStartup(StartupEventArgs e)
    {
        base.OnStartup(e);
        // The settings saved at the last exit; the defaults stay when there are none.
        ServiceProvider.GetRequiredService<ISettingsManager>().Load();
        // Resolving the view builds its whole dependency graph, so a missing registration fails
        // here at launch.
        MainView view = ServiceProvider.GetRequiredService<MainView>();
        view.Show();
    }

    protected override void OnExit(ExitEventArgs e)
    {
        base.OnExit(e);
        // Settings are saved after the base exit handling, while the provider is still usable.
        ISettingsManager settingsManager = ServiceProvider.GetRequiredService<ISettingsManager>();
        settingsManager.Save();
    }

    private static void ConfigureServices(IServiceCollection services)
    {
        // Scoped services resolved from the root provider live as long as the app, so each is
        // created only once.
        services.AddScoped<MainView>();
        services.AddScoped<MainViewModel>();
        services.AddScoped<FilesPane>();
        services.AddScoped<ICommandHandlerService, CommandHandlerService>();
        // Built by the tools factory rather than by constructor injection; the lambda's return
        // type is the service type.
        services.AddScoped(provider => provider.GetRequiredService<ImageToolsFactory>().CreateProfileSelectorViewModel());
        services.AddScoped<IImageReaderFactory, ImageReaderFactory>();
        services.AddScoped<IMagickFactory<byte>, MagickFactory>();
        services.AddScoped<IMagickImageFactory<byte>, MagickImageFactory>();
        services.AddScoped<IMagickImageInfoFactory, MagickImageInfoFactory>();
        services.AddScoped<IImageFileReaderFactory, ImageFileReaderFactory>();
        services.AddScoped<MagickQ16ImageFactory>();
        services.AddScoped<IFileReaderFactory, FileReaderFactory>();
        services.AddScoped<ImageDataFactory>();
        services.AddScoped<PavementSurfaceBuilder>();
        services.AddScoped<ImageExporter>();
        services.AddScoped<ScaleFactory>();
        services.AddScoped<IProfileViewModelFactory, ProfileViewModelFactory>();
        services.AddScoped<IProjectViewModelFactory, ProjectViewModelFactory>();
        services.AddScoped<ViewModelFactory>();
        services.AddScoped<IDialogFactory, DialogFactory>();
        services.AddScoped<ICompressionFactory, CompressionFactory>();
        services.AddScoped<IClarityImageFactory, Q16ClarityImageFactory>();
        services.AddScoped<IProfileWriterFactory, ProfileWriterFactory>();
        services.AddScoped<ICache, NullCache>();
        services.AddScoped<IThumbnailManager, ThumbnailManager>();
        services.AddScoped<IWindowManagerFactory, WindowManagerFactory>();
        services.AddScoped<INumberFormatter, NumberFormatter>();
        services.AddScoped<ImageToolsFactory, ImageToolsFactory>();
        services.AddScoped<IUnitCategoryFactory, UnitCategoryFactory>();
        services.AddScoped<UnitConversion, UnitConversion>();
        services.AddScoped<DataFormatFactory>();
        services.AddScoped<ProfileChartFactory>();
        services.AddScoped<IModelSettingsFactory, ModelOptionsFactory>();
        services.AddScoped<IViewSettingsFactory, ViewSettingsFactory>();
        // Uses a lambda because the manager needs two file paths besides its two factories.
        services.AddScoped<ISettingsManager>(provider => new SettingsManager(
            provider.GetRequiredService<IModelSettingsFactory>(),
            Path.Combine(AppDataPath, "ModelSettings.json"),
            provider.GetRequiredService<IViewSettingsFactory>(),
            Path.Combine(AppDataPath, "ViewSettings.json")));
        // Single instance, created here during registration rather than on first use.
        services.AddSingleton<IMapProviderFactory>(
            new BingMapProviderFactory("<BING_MAPS_API_KEY>"));
    }
}
