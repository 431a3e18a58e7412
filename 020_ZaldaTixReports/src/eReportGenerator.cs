namespace ZaldaTix.Reports
{
   /// <summary>
   /// None is pinned to 0, so a default or uninitialised value means no report. The other members
   /// are numbered implicitly in declaration order, so inserting or reordering entries changes
   /// every later member's integer value.
   /// </summary>
   public enum eReportGenerator
   {
      /// <summary>
      /// Will not produce any report
      /// </summary>
      None = 0,
      /// <summary>
      /// The full application view before any specific report generation
      /// </summary>
      Viewer,
      /// <summary>
      /// Generate AFM Report
      /// </summary>
      AFM,
      /// <summary>
      /// Generate APS Report
      /// </summary>
      APS,
      /// <summary>
      /// Generate OWL Report
      /// </summary>
      OWL,
      /// <summary>
      /// Generate PB Report
      /// </summary>
      PB,
      /// <summary>
      /// Generate PC Report
      /// </summary>
      PC,
      /// <summary>
      /// Generate PSD Report
      /// </summary>
      PSD,
      /// <summary>
      /// Generate RQ Report
      /// </summary>
      RQ,
      /// <summary>
      /// Generate RSE Report
      /// </summary>
      RSE,
      /// <summary>
      /// Generate SAM Report
      /// </summary>
      SAM,
      /// <summary>
      /// Generates the Profilograph Report
      /// </summary>
      Profilograph
   }
}
