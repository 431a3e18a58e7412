/*
 * Starts the WinForms application. Main writes OpenTelemetry resource attributes into the
 * environment, then loads appsettings.json and decodes its Base64 key values. It builds the
 * dependency-injection container and, only when the saved options allow analytics, wires Azure
 * Monitor logging and tracing. Inside a "Startup" activity it registers exit and exception
 * handlers, sets DevExpress defaults, gives the decoded map key to the Azure services, creates the
 * map where WPF is available, and resolves the main form that runs the message loop. The static
 * configuration, provider and tracer fields are shared by the helpers, so CreateConfiguration has
 * to run before anything reads a key value.
 */
using System;
using System.Windows.Forms;
using ZaldaTix.Common;
using System.Net.Http;
using System.Threading;
using System.Reflection;
using Telerik.Windows.Controls.Map;
using System.Diagnostics;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Extensions.DependencyInjection;
using ZaldaTix.Common.Maps.Route;
using System.Runtime.CompilerServices;
using DevExpress.XtraEditors.Repository;
using Microsoft.Extensions.Logging;
using OpenTelemetry;
using OpenTelemetry.Logs;
using OpenTelemetry.Resources;
using OpenTelemetry.Trace;
using LORDATIX.Profiles;
using LORDATIX.Profiles.IO;
using RalteDex.Maps.Azure.Route;
using Microsoft.Extensions.Configuration;
using ZaldaTix.Wpf;
using ZaldaTix.Reports;
using Azure.Monitor.OpenTelemetry.Exporter;
using RalteDex.Maps.Azure.Render;

namespace ZaldaTix.WinForms
{
    internal sealed class Program
    {
        //Instrumentation
        private static IConfiguration _configuration;
        /// <summary>
        /// Root provider that every service is resolved from. Scoped registrations resolved from
        /// the root behave as one instance per application, so the Azure services keyed in Main are
        /// the same instances injected into frmMain.
        /// </summary>
        private static IServiceProvider _serviceProvider;
        /// <summary>
        /// Stays null when analytics are off; ShutdownTelemetry disposes it on exit.
        /// </summary>
        private static TracerProvider _tracerProvider;

        [STAThread]
        private static void Main()
        {
            //Setup and configure service(s)
            var serviceInstanceId = Guid.NewGuid().ToString();
            var versionText = GetVersionText();
            var serviceName = "ZaldaTix";
            // OpenTelemetry reads this variable when providers build their resource, so it must be
            // set before logging or tracing is configured. Pairs are comma-separated, e.g.
            // "service.name=ZaldaTix,service.instance.id=<new
            // guid>,service.version=5.0,os.type=windows,...".
            Environment.SetEnvironmentVariable("OTEL_RESOURCE_ATTRIBUTES", $"service.name={serviceName},service.instance.id={serviceInstanceId},service.version={versionText}," +
                $"os.type=windows,os.build_id={Environment.OSVersion.Version.Build},os.description={Environment.OSVersion.VersionString},os.version={Environment.OSVersion.Version}");

            ReportUtils.VersionText = versionText;

            CreateConfiguration();

            // One flag decides both the log exporter in ConfigureServices and whether a tracer
            // provider exists at all.
            var loggingEnabled = ZaldaTix.Common.Options.LoadOptions().AllowAnalytics;
            var services = new ServiceCollection();
            ConfigureServices(services, loggingEnabled);

            _serviceProvider = services.BuildServiceProvider();

            // The processor is given the hashed id from CreateUserId, not the raw user name.
            if (loggingEnabled)
                _tracerProvider = BuildTracerProvider(new ActivityProcessor(CreateUserId()), serviceName);

            // Resolves in both cases: AddLogging registers a factory, and the else branch of
            // ConfigureServices registers NullLoggerFactory.
            var factory = _serviceProvider.GetRequiredService<ILoggerFactory>();
            // The source name equals the name passed to AddSource in BuildTracerProvider, so its
            // activities are exported only when that tracer was built.
            var diagnostics = new System.Diagnostics.ActivitySource(serviceName, versionText);
            TelemetryUtils.Instrumentation = new Instrumentation(factory, diagnostics);

            frmMain mainForm;
            // The null-conditional calls cover a null activity, which can occur when analytics are
            // off and nothing listens to the source.
            using (var startUp = TelemetryUtils.Instrumentation.StartActivity("Startup"))
            {
                startUp?.SetTag("os.version", Environment.OSVersion.Version);

                // Handlers are attached before any form exists, so failures during the rest of
                // startup are also logged and routed to CloseApplication.
                Application.ApplicationExit += Application_ApplicationExit;
                Application.ThreadException += ThreadExceptionHandler;
                AppDomain.CurrentDomain.UnhandledException += UnhandledExceptionHandler;

                // Enable Visual Styles
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);

                //Visual Styles
                DevExpress.Utils.ToolTipController.DefaultController.Rounded = true;
                DevExpress.Utils.ToolTipController.DefaultController.ToolTipLocation = DevExpress.Utils.ToolTipLocation.RightCenter;
                DevExpress.Utils.ToolTipController.DefaultController.ShowBeak = true;
                DevExpress.Utils.AppearanceObject.DefaultFont = System.Drawing.SystemFonts.MessageBoxFont;
                // Editors raise EditValueChanged 200 ms after the last change instead of on every
                // keystroke.
                RepositoryItem.EditValueChangedFiringDelay = 200;

				ProtocolHelper.UseHttpsScheme = true;

                // Already decoded from Base64 by CreateConfiguration; the same plain key goes to
                // all three Azure services.
                var apiKey = _configuration["MapOptions:KeyValue"];

                //Manage ZaldaTix services
                var azureRouteService = _serviceProvider.GetRequiredService<AzureRouteService>();
                azureRouteService.Key = apiKey;
                var snapToRoadsService = _serviceProvider.GetRequiredService<SnapToRoadsService>();
                snapToRoadsService.Key = apiKey;
                var attrService = _serviceProvider.GetRequiredService<AzureAttributionService>();
                attrService.Key = apiKey;

                var workspace = _serviceProvider.GetRequiredService<Workspace>();

                //Setup Mapping Service. The map is a WPF control: where WPF cannot load (Mono) there is none.
                if (WpfHost.IsAvailable)
                    MapUtils.CreateMap(_configuration["MapOptions:KeyValue"], TelemetryUtils.Instrumentation, attrService);

                // Resolved inside the using block so its construction is timed by the Startup
                // activity, which ends before Application.Run starts the loop.
                mainForm = _serviceProvider.GetRequiredService<frmMain>();
            }

            //Run Application
            Application.Run(mainForm);
        }

        private static void Application_ApplicationExit(object sender, EventArgs e)
        {
            ShutdownTelemetry();
        }

        private static void CreateConfiguration()
        {
            // AddJsonFile without the optional flag throws if appsettings.json is missing,
            // stopping startup.
            _configuration = new ConfigurationBuilder().AddJsonFile("appsettings.json").Build();
            // Values are stored Base64 in the file and replaced in place with their decoded text;
            // a missing key reaches FromBase64 as null and throws.
            _configuration["MapOptions:KeyValue"] = FromBase64(_configuration["MapOptions:KeyValue"]);
            _configuration["TelemetryOptions:KeyValue"] = FromBase64(_configuration["TelemetryOptions:KeyValue"]);
        }

        private static void ConfigureServices(IServiceCollection services, bool addLogging)
        {
            //Create Logging service factory
            if (addLogging == true)
            {
                services.AddLogging(builder =>
                {
                    builder.AddOpenTelemetry(logging => 
                    {
                        logging.IncludeFormattedMessage = true;
                        // The lambda reads the decoded telemetry key when the exporter options are
                        // built.
                        logging.AddAzureMonitorLogExporter(o => o.ConnectionString = _configuration["TelemetryOptions:KeyValue"]);                        
                        logging.AddProcessor(new LogProcessor());
                    });

                });
            }
            else
            {
                // Keeps ILoggerFactory resolvable when analytics are off, so later code can log
                // without checking the flag.
                services.AddSingleton<ILoggerFactory, Microsoft.Extensions.Logging.Abstractions.NullLoggerFactory>();
            }
            
            // A single client for the whole application, with relative requests resolved against
            // the Azure Maps host.
            services.AddSingleton(x => new HttpClient()
            {
                BaseAddress = new Uri("https://atlas.microsoft.com/"),
            });

            services.AddScoped<AzureAttributionService>();
            services.AddScoped<IRouteBuilder, AzureRouteBuilder>();
            services.AddScoped<IRouteExtender, RouteExtender>();
            services.AddScoped<AzureRouteService>();
            services.AddScoped<SnapToRoadsService>();
            services.AddScoped<IJointDetection, JointDetection>();
            services.AddScoped<DataFileProcessor>();
            services.AddScoped<DataFileFactory>();
            services.AddScoped<WriterHelpers>();
            services.AddScoped<Workspace>();
            services.AddScoped<EditorFactory>();
            services.AddScoped<ProjectFactory>();
            services.AddScoped<ProjectExporter>();
            services.AddScoped<ViewFactory>();
            services.AddScoped<frmMain>();
            services.AddScoped<ucViewer>();
            services.AddScoped<ucEditor>();
            services.AddScoped<FileExportFactory>();
        }

        private static void ThreadExceptionHandler(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            LogUnhandledException(e.Exception);
            CloseApplication();
        }

        private static void UnhandledExceptionHandler(object sender, UnhandledExceptionEventArgs e)
        {
            // ExceptionObject is not always an Exception, in which case null is logged.
            LogUnhandledException(e.ExceptionObject as Exception);

            CloseApplication();
        }

        private static void CloseApplication()
        {
            // Looks the form up by its Name; setting the flag before Close lets the form tell an
            // exception-driven close from a user close.
            if (Application.OpenForms["frmMain"] is frmMain main)
            {
                main.IsCloseReasonException = true;
                main.Close();
            }
        }

        private static string GetVersionText()
        {
            string text = null;
            try
            {
                // Any failure reading the file version, as well as a missing ProductVersion, falls
                // through to the fixed "5.0".
                text = FileVersionInfo.GetVersionInfo(typeof(Program).Assembly.Location).ProductVersion;
            }
            catch
            {
            }

            if (text == null)
            {
                text = "5.0";
            }

            return text;
        }

        /// <summary>
        /// The exporter is added before the supplied processor, and only activities from the named
        /// source are traced.
        /// </summary>
        private static TracerProvider BuildTracerProvider(BaseProcessor<Activity> processor, string serviceName)
        {
            //Create the OpenTelemetry tracker
            // Mono has no Marshal.GetExceptionPointers, on which the error status on exceptions rests.
            return Sdk.CreateTracerProviderBuilder()
                .SetErrorStatusOnException(Type.GetType("Mono.Runtime") == null)
                .AddSource(serviceName)
                .AddAzureMonitorTraceExporter(o => o.ConnectionString = _configuration["TelemetryOptions:KeyValue"])
                .AddProcessor(processor)
                .Build();
        }

        private static void LogUnhandledException(Exception e)
        {
            var logger = Instrumentation.LoggerFactory.CreateLogger<Program>();
            // The empty message leaves the exception itself as the logged content.
            logger?.LogError(e, "");

            //Set official telemetry status for activity to error
            Activity.Current?.SetStatus(ActivityStatusCode.Error, null);
        }

        private static void ShutdownTelemetry()
        {
            // The tracer is disposed before the shared Instrumentation it records through.
            _tracerProvider?.Dispose();
            TelemetryUtils.Instrumentation?.Dispose();
        }

        private static string CreateUserId()
        {
            var userId = "";
            try
            {
                // Plain concatenation with no separator, e.g. domain "DOM" and user "u1" give
                // "DOMu1"; a throw leaves the empty string for the fallback.
                userId = Environment.UserDomainName + Environment.UserName;
            }
            catch
            {
            }

            //Fallback
            if (string.IsNullOrEmpty(userId)) 
            {
                try
                {
                    userId = Environment.MachineName + Environment.UserName;
                }
                catch
                {
                }
            }

            //Turn this into a pseudo/semi anonymous id
            if (!string.IsNullOrEmpty(userId))
            {
                // The 32-bit hash is written as lowercase hex, e.g. 255 becomes "ff" and -1
                // becomes "ffffffff"; an empty id stays empty.
                userId = userId.GetHashCode().ToString("x", System.Globalization.CultureInfo.InvariantCulture); //return hash HEX as a string;
            }

            return userId;
        }

        private static string FromBase64(string text)
        {
            // Throws FormatException on text that is not valid Base64; the bytes are read as
            // UTF-8.
            var encodedBytes = System.Convert.FromBase64String(text);
            return System.Text.Encoding.UTF8.GetString(encodedBytes);
        }
    }
}
