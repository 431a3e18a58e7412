/*
 * Enumerations shared by the reports: map drawing layers, report outcome statuses and the report
 * formats callers can request.
 */
namespace ZaldaTix.Reports
{
    public enum eMapZOrder
    {
        #region Members (5) 

        Undefined = 0,
        TotalSection = 1,
        GenericSection = 2,
        LeaveOutSection = 3,
        EventMarker = 4

        #endregion Members 
    }

    /// <summary>
    /// None is the zero default; Generator sets Success, or a value returned by its exception
    /// handlers.
    /// </summary>
    public enum eReportStatus
    {
        #region Members (10) 

        None = 0,
        Success,
        Failed,
        ExcelRowLimitExceeded,
        FileLocked,
        DirectoryNotFound,
        ExcelFileLocked,
        AccessDenied,
        PathTooLong,
        UnknownSaveError

        #endregion Members 
    }

    public enum eReportType
    {
        #region Members (6) 

        None = 0,
        SummaryPDF,
        SummaryXLS,
        SummaryTXT,
        DetailedXLS,
        DetailedTXT

        #endregion Members 
    }
}
