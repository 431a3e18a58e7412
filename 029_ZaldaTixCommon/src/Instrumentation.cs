/*
 * Routes diagnostics either into the current Activity or into ILogger output. An instance holds an
 * ActivitySource and its constructor replaces the static LoggerFactory that every static helper
 * uses. Until an instance is built, those helpers log through the null factory. Disposing the
 * instance disposes both the source and the factory.
 */
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using System;
using System.Diagnostics;
using LORDATIX;

namespace ZaldaTix.Common
{
	public class Instrumentation : IDisposable
	{
		private bool disposedValue;

		public ActivitySource ActivitySource { get; }
		public Instrumentation(ILoggerFactory loggerFactory, ActivitySource activitySource)
		{
			LoggerFactory = loggerFactory;
			ActivitySource = activitySource;
		}

		/// <summary>
		/// A set disposedValue makes later calls do nothing. When disposing is false, nothing is
		/// disposed but the flag is still set.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing)
				{
					ActivitySource.Dispose();
					LoggerFactory.Dispose();
				}

				disposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}

		#region Static
		public static ILoggerFactory LoggerFactory { get; private set; } = NullLoggerFactory.Instance;

		private static bool CanCleanExceptions { get; set; } = true;

		/// <summary>
		/// StartActivity returns null when no listener samples the source, so callers must allow
		/// for a null Activity.
		/// </summary>
		public Activity StartActivity(string name) => ActivitySource.StartActivity(name, ActivityKind.Server);

		public static void AddError(FortranEvent fortranEvent, ILogger logger)
		{
			var current = Activity.Current;
			if (current is null)
			{
				// The escaped braces make the template the literal text {Source}: {Description},
				// so the trimmed source and description become named structured-log arguments.
				logger.LogError($"{{Source}}: {{Description}}", fortranEvent.Source.Trim(), fortranEvent.Description.Trim());
				return;
			}
			// With an active Activity nothing goes to the logger; the event is attached to the
			// Activity and its status becomes Error.
			current.AddEvent(fortranEvent.ToActivityEvent());
			current.SetStatus(ActivityStatusCode.Error);
		}

		public static void AddError(FortranEvent fortranEvent, Type type)
		{
			var current = Activity.Current;
			if (current is null)
			{
				LoggerFactory.CreateLogger(type)
					.LogError($"{{Source}}: {{Description}}", fortranEvent.Source.Trim(), fortranEvent.Description.Trim());
				return;
			}
			current.AddEvent(fortranEvent.ToActivityEvent());
			current.SetStatus(ActivityStatusCode.Error);
		}

		public static void AddException(Exception exception, Type type)
		{
			// While CanCleanExceptions is set, the exception goes through ExceptionCleaner first.
			// The message is empty, so the exception carries all the detail.
			var cleanedException = CanCleanExceptions ? ExceptionCleaner.Clean(exception) : exception;
			LoggerFactory.CreateLogger(type).LogError(cleanedException, "");
			Activity.Current?.SetStatus(ActivityStatusCode.Error);
		}

		public static void AddException(Exception exception, ILogger logger)
		{
			var cleanedException = CanCleanExceptions ? ExceptionCleaner.Clean(exception) : exception;
			logger.LogError(cleanedException, "");
			Activity.Current?.SetStatus(ActivityStatusCode.Error);
		}

		public static void Log(FortranEvent fortranEvent, Type type)
		{
			var current = Activity.Current;
			if (current is null)
			{
				var logger = LoggerFactory.CreateLogger(type);
				var logLevel = GetLogLevelForPrisaviaEventType(fortranEvent.Type);
				if (logger.IsEnabled(logLevel))
				{
					logger.Log(logLevel,
						fortranEvent.Number,
						$"{{Source}}: {{Description}}",
						fortranEvent.Source.Trim(),
						fortranEvent.Description.Trim());
				}
				return;
			}
			// Unlike AddError, an event recorded on an Activity here leaves the Activity's status
			// unchanged.
			current.AddEvent(fortranEvent.ToActivityEvent());
		}

		/// <summary>
		/// Critical maps to Error; any type not listed maps to LogLevel.None.
		/// </summary>
		static LogLevel GetLogLevelForPrisaviaEventType(EventLogger.eEventType eventType) => eventType switch
		{
			EventLogger.eEventType.Critical => LogLevel.Error,
			EventLogger.eEventType.Warning => LogLevel.Warning,
			EventLogger.eEventType.Information => LogLevel.Information,
			_ => LogLevel.None,
		};
		#endregion
	}
}
