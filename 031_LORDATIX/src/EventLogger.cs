using System;
using System.Diagnostics;
using System.IO;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;

namespace LORDATIX
{
    /// <summary>
    /// Trace listener that writes errors and traces as XML entries to a log file.
    /// </summary>
    public sealed class EventLogger : TraceListener
    {
        /// <summary>
        /// Optional callback, set only by the two-argument constructor. AddError(Exception) passes
        /// it the cleaned exception after the file write.
        /// </summary>
        private readonly Action<Exception> ExceptionLogger;

        /// <summary>
        /// Filename of this event logger.
        /// </summary>
        public string Filename { get; set; }

        /// <summary>
        /// Specifies whether trace information is logged.
        /// </summary>
        public bool AllowTraceLogging { get; set; }

        /// <summary>
        /// Specifies whether errors are logged.
        /// </summary>
        public bool AllowErrorLogging { get; set; }

        /// <summary>
        /// Initializes a new instance that logs to the specified file.
        /// </summary>
        /// <param name="asFile"></param>
        public EventLogger(string asFile)
        {
            // Both kinds of logging start enabled; callers switch them off through the properties.
            AllowTraceLogging = true;
            AllowErrorLogging = true;

            // Log file
            Filename = asFile;
            if (File.Exists(Filename))
            {
                // Any failure while trimming is swallowed, and the logger keeps working with the
                // file untrimmed.
                try
                {
                    var loFile = new FileInfo(Filename);
                    // Files over 400000 bytes are trimmed once, at construction. The search below
                    // counts characters, not bytes, and keeps roughly the last 200000 characters.
                    if (loFile.Length > 400000)
                    {
                        var liIndex = 0;
                        var lsFileText = File.ReadAllText(asFile);
                        // Child elements and attributes are indented, so only top-level entries
                        // begin right after a line break. The loop stops at the first such break
                        // with fewer than 200000 characters after it, so the kept text starts at
                        // an entry boundary.
                        do // Find the last closed root element
                            liIndex = lsFileText.IndexOf("\r\n<", liIndex + 1, StringComparison.Ordinal);
                        while (liIndex >= 0 && lsFileText.Length - liIndex >= 200000);
                        // The whole file is rewritten in UTF-16, the same encoding the append
                        // calls use.
                        if (liIndex >= 0) File.WriteAllText(asFile, lsFileText.Substring(liIndex + 2), Encoding.Unicode); // Length of "\r\n".
                    }
                }
                catch
                {
                }
            }
            else
            {
                // File.AppendAllText does not create directories, so a missing one is created
                // here. A bare file name has no directory part and is left to the current
                // directory.
                var lsPath = Path.GetDirectoryName(asFile);
                if (!string.IsNullOrEmpty(lsPath) && !Directory.Exists(lsPath)) Directory.CreateDirectory(lsPath);
            }
        }

        /// <summary>
        /// Constructor with logging the exception.
        /// </summary>
        /// <param name="asFile"></param>
        /// <param name="aoExceptionLogger"></param>
        public EventLogger(string asFile, Action<Exception> aoExceptionLogger) : this(asFile) => ExceptionLogger = aoExceptionLogger;

        /// <summary>
        ///     Adds an error to the log.
        /// </summary>
        /// <param name="exception">Exception to add to log.</param>
        public void AddError(Exception exception)
        {
            // A null exception, or disabled error logging, writes nothing and also skips the
            // callback and the activity update.
            if (!AllowErrorLogging || exception == null) return;

            // Only the cleaned copy is written, passed to the callback and attached to the
            // activity. IOException and UnauthorizedAccessException messages are replaced by the
            // generic text for their HResult.
            var loException = CleanException(exception);

            // Build the XML entry that is appended to the log file;
            // set a couple of writer properties prior to writing.
            var loSettings = new XmlWriterSettings {CheckCharacters = false, CloseOutput = true, ConformanceLevel = ConformanceLevel.Fragment, Encoding = Encoding.Unicode, Indent = true, NewLineOnAttributes = true, NewLineHandling = NewLineHandling.None};

            try
            {
                var loEntryText = new StringBuilder();
                // Fragment conformance lets each entry be written as a lone element without a
                // document root. The file as a whole is a sequence of elements, not one XML
                // document.
                using (var loEntryWriter = XmlWriter.Create(loEntryText, loSettings))
                {
                    loEntryWriter.WriteStartElement("Event");
                    // Local time in a fixed invariant format, so the text does not depend on the
                    // current culture.
                    loEntryWriter.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
                    loEntryWriter.WriteAttributeString("Source", loException.Source);
                    loEntryWriter.WriteAttributeString("Description", loException.Message);
                    loEntryWriter.WriteElementString("StackTrace", AggregateStackTraces(loException));
                    loEntryWriter.WriteEndElement();
                    // The trailing newline puts the next entry at the start of a line, which the
                    // trimming in the constructor relies on to find entry boundaries.
                    loEntryWriter.WriteWhitespace(Environment.NewLine);
                    loEntryWriter.Flush();
                }
                // Each entry opens, appends to and closes the file on its own. Failures while
                // building or writing the entry are swallowed, so they do not reach the caller.
                File.AppendAllText(Filename, loEntryText.ToString(), Encoding.Unicode);
            }
            catch
            {
            }

            // The callback and the activity update run even when the file write failed.
            ExceptionLogger?.Invoke(loException);
            var loActivity = Activity.Current;
            if (loActivity != null)
            {
                // If a diagnostics Activity is in progress, it is marked as failed and the
                // exception is recorded on it.
                loActivity.SetStatus(ActivityStatusCode.Error, null);
                loActivity.AddException(loException);
            }
        }

        /// <summary>
        /// Writes a full event entry from separate fields. Unlike AddError(Exception), this does no
        /// cleaning, no callback and no activity update.
        /// </summary>
        public void AddError(string asSource, string asMethod, string asParameters, eEventType aiEventType, string asDescription, string asStackTrace)
        {
            XmlWriter loEntryWriter = null;
            // Build the XML entry that is appended to the log file;
            // set a couple of writer properties prior to writing.
            var loSettings = new XmlWriterSettings();
            var loEntryText = new StringBuilder();

            if (!AllowErrorLogging) return;

            try
            {
                // With character checking off, text containing characters outside the XML range is
                // written instead of making the writer throw.
                loSettings.CheckCharacters = false;
                loSettings.CloseOutput = true;
                loSettings.ConformanceLevel = ConformanceLevel.Fragment;
                loSettings.Encoding = Encoding.Unicode;
                loSettings.Indent = true;
                // Error entries put each attribute on its own line; trace entries keep them on
                // one. NewLineHandling.None leaves line breaks inside messages and stack traces
                // unchanged.
                loSettings.NewLineOnAttributes = true;
                loSettings.NewLineHandling = NewLineHandling.None;

                loEntryWriter = XmlWriter.Create(loEntryText, loSettings);
                loEntryWriter.WriteStartElement("Event");
                loEntryWriter.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
                loEntryWriter.WriteAttributeString("Source", asSource);
                loEntryWriter.WriteAttributeString("Method", asMethod);
                loEntryWriter.WriteAttributeString("Parameters", asParameters);
                loEntryWriter.WriteAttributeString("Type", aiEventType.ToString());
                loEntryWriter.WriteAttributeString("Description", asDescription);
                loEntryWriter.WriteElementString("StackTrace", asStackTrace);
                loEntryWriter.WriteEndElement();
                loEntryWriter.WriteWhitespace(Environment.NewLine);
                loEntryWriter.Flush();

                File.AppendAllText(Filename, loEntryText.ToString(), Encoding.Unicode);
            }
            catch
            {
            }
            finally
            {
                // Closing also closes the StringBuilder-backed output; the entry text was already
                // appended to the file by then.
                if (loEntryWriter != null) loEntryWriter.Close();
            }
        }

        /// <summary>
        ///     Adds a trace to the trace log.
        /// </summary>
        /// <param name="asSource">Identifier of who generated the trace.</param>
        /// <param name="asMethod">Method name that generated the trace.</param>
        public void AddTrace(string asSource, [CallerMemberName] string asMethod = "") => AddTrace(asSource, asMethod, string.Empty);

        /// <summary>
        ///     Adds a trace to the trace log.
        /// </summary>
        /// <param name="asSource">Identifier of who generated the trace.</param>
        /// <param name="asMethod">Method name that generated the trace.</param>
        /// <param name="asParameters">Optional comma separated string of parameters passed.</param>
        public void AddTrace(string asSource, string asMethod, string asParameters)
        {
            if (!AllowTraceLogging) return;

            XmlWriter loEntryWriter = null;
            // Build the XML entry that is appended to the log file;
            // set a couple of writer properties prior to writing.
            var loSettings = new XmlWriterSettings();
            var loEntryText = new StringBuilder();

            try
            {
                loSettings.CheckCharacters = false;
                loSettings.CloseOutput = true; // Automatically closes when calling Close().
                loSettings.ConformanceLevel = ConformanceLevel.Fragment;
                loSettings.Encoding = Encoding.Unicode;
                loSettings.Indent = true;
                loSettings.NewLineOnAttributes = false;
                loSettings.NewLineHandling = NewLineHandling.None;

                loEntryWriter = XmlWriter.Create(loEntryText, loSettings);
                loEntryWriter.WriteStartElement("Trace");
                loEntryWriter.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
                loEntryWriter.WriteAttributeString("Source", asSource);
                loEntryWriter.WriteAttributeString("Method", asMethod);
                // The Parameters attribute is omitted when empty. A null asParameters throws
                // inside the try, and that trace is dropped.
                if (asParameters.Length > 0) loEntryWriter.WriteAttributeString("Parameters", asParameters);
                loEntryWriter.WriteEndElement();
                loEntryWriter.WriteWhitespace(Environment.NewLine);
                loEntryWriter.Flush();

                File.AppendAllText(Filename, loEntryText.ToString(), Encoding.Unicode);
            }
            catch
            {
            }
            finally
            {
                if (loEntryWriter != null) loEntryWriter.Close(); // Automatically flushes.
            }
        }

        /// <summary>
        /// Builds the text innermost first. Each inner exception's type, message and stack trace
        /// comes before its outer one, separated by an "End of inner exception stack trace" line.
        /// </summary>
        private static string AggregateStackTraces(Exception exception)
        {
            if (exception == null)
            {
                return "";
            }

            var stackTrace = "";
            if (exception.InnerException != null)
            {
                stackTrace =
                    AggregateStackTraces(exception.InnerException)
                    + " \r\n   --- End of inner exception stack trace ---";
            }

            stackTrace = stackTrace
                         + "\r\n" + exception.GetType().FullName 
                         + ": " + exception.Message + "\r\n"
                         + exception.StackTrace;

            return stackTrace;
        }

        /// <summary>
        /// Only IOException, its subclasses, and UnauthorizedAccessException get a new message;
        /// every other type keeps its own.
        /// </summary>
        private static bool CanCleanException(Exception exception)
        {
            if (exception == null)
            {
                return false;
            }

            return exception is IOException || exception is UnauthorizedAccessException;
        }

        /// <summary>
        /// Creates a new exception that is a clean copy of the original one, only retaining messages that we
        /// can safely show the user.  This removes all file path references within Sushi that can compromise the user.
        /// </summary>
        /// <param name="exception">The exception to clean.</param>
        /// <returns>A newly created exception that is cleansed of any path information that can compromised the user.</returns>
        private static Exception CleanException(Exception exception)
        {
            if (exception == null)
            {
                return null;
            }

            // The inner chain is cleaned first, so the decision for this level can see whether
            // anything below was replaced.
            var cleanedException = CleanException(exception.InnerException);

            // Wrapped in CleanedException when this exception is an IO or access error, or when
            // anything in its inner chain was wrapped. Such an outer exception also gets the
            // HResult-based message, which keeps the rebuilt chain linked. Otherwise the original
            // object is returned unchanged.
            return CanCleanException(exception)
                ? new CleanedException(exception, CreateCleanMessage(exception), cleanedException)
                : cleanedException is CleanedException
                    ? new CleanedException(exception, CreateCleanMessage(exception), cleanedException)
                    : exception;
        }

        /// <summary>
        ///     Clear the file.
        /// </summary>
        public void Clear()
        {
            // Deletes rather than truncates; the next append creates the file again. Failures are
            // ignored.
            if (File.Exists(Filename))
                try
                {
                    File.Delete(Filename);
                }
                catch
                {
                }
        }

        /// <summary>
        ///     Writes trace information.
        /// </summary>
        /// <param name="message">Message to log.</param>
        // Override of TraceListener.Write, called when someone calls Trace.Write.
        public override void Write(string message)
        {
            // Handles Trace.Write, and through WriteLine also Trace.WriteLine, when this listener
            // is registered. Each call becomes its own entry, so text built from several Write
            // calls is split across entries.
            if (AllowTraceLogging)
            {
                var loSettings = new XmlWriterSettings();
                loSettings.CheckCharacters = false;
                loSettings.CloseOutput = true;
                loSettings.ConformanceLevel = ConformanceLevel.Fragment;
                loSettings.Encoding = Encoding.Unicode;
                loSettings.Indent = true;
                loSettings.NewLineOnAttributes = false;
                loSettings.NewLineHandling = NewLineHandling.None;

                // Build the XML entry that is appended to the log file
                try
                {
                    var loEntryText = new StringBuilder();
                    using (var loEntryWriter = XmlWriter.Create(loEntryText, loSettings))
                    {
                        loEntryWriter.WriteStartElement("Trace");
                        loEntryWriter.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
                        loEntryWriter.WriteAttributeString("Message", message);
                        loEntryWriter.WriteEndElement();
                        loEntryWriter.WriteWhitespace(Environment.NewLine);
                        loEntryWriter.Flush();
                    }
                    File.AppendAllText(Filename, loEntryText.ToString(), Encoding.Unicode);
                }
                catch
                {

                }
            }
        }

        /// <summary>
        ///     Writes trace information; each entry already ends with a new line, so this is the same as <see cref="Write(string)"/>.
        /// </summary>
        /// <param name="message">Message to log.</param>
        public override void WriteLine(string message) => Write(message);

        /// <summary>
        /// The message is built from the type name and the HResult alone, so the original message
        /// text is dropped.
        /// </summary>
        private static string CreateCleanMessage(Exception exception) => exception.GetType().FullName + ": " + ErrorHelpers.MessageFromHResult(exception.HResult);

        // Types of logged error events.
        public enum eEventType
        {
            /// <summary>
            /// The Type attribute holds the member name through ToString, so renaming a member
            /// changes the text written to the log.
            /// </summary>
            None = 0,
            Critical = 1,
            Warning = 2,
            Information = 3
        }
    }
}
