/*
 * OpenTelemetry log processor that, while CanCleanExceptions is true, replaces each record's
 * exception with ExceptionCleaner's result before passing the record on.
 */
using OpenTelemetry;
using OpenTelemetry.Logs;
using System;

namespace ZaldaTix.Common
{
    public class LogProcessor : BaseProcessor<LogRecord>
	{
		public bool CanCleanExceptions { get; set; } = true;

		public override void OnEnd(LogRecord data)
		{
			if (CanCleanExceptions && (data.Exception is not null))
			{
				data.Exception = ExceptionCleaner.Clean(data.Exception);
			}
			base.OnEnd(data);
		}
	}
}
