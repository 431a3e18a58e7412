/*
 * Shared Instrumentation instance that other code, such as EventsViewModel, uses for telemetry
 * activities.
 */
using ZaldaTix.Common;

namespace ZaldaTix.Wpf;

public static class TelemetryUtils
{
    public static Instrumentation Instrumentation { get; set; }
}
