using System.Runtime.InteropServices;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// The entry points of the OpenCRG library that CrgFile calls. Ids are handles: a data set id
    /// of 0 and a contact point id of -1 mean failure; the queries return 1 on success.
    /// </summary>
    internal static class CrgApi
    {
        private const string Library = "OpenCRG";

        /// <summary>The contact point options that CrgFile sets.</summary>
        public enum CrgOption
        {
            /// <summary>What an evaluation beyond the U range gives; 0 = none (an error).</summary>
            BorderModeU = 1,
            /// <summary>What an evaluation beyond the V range gives; 0 = none (an error).</summary>
            BorderModeV = 2,
        }

        [DllImport(Library)]
        public static extern int crgLoaderReadFile(string filename);

        [DllImport(Library)]
        public static extern int crgContactPointCreate(int dataSetId);

        [DllImport(Library)]
        public static extern int crgContactPointOptionSetInt(int contactPointId, CrgOption optionId, int optionValue);

        [DllImport(Library)]
        public static extern int crgContactPointDelete(int contactPointId);

        [DllImport(Library)]
        public static extern int crgDataSetRelease(int dataSetId);

        [DllImport(Library)]
        public static extern int crgEvaluv2z(int contactPointId, double u, double v, out double z);

        [DllImport(Library)]
        public static extern int crgDataSetGetIncrements(int dataSetId, out double uIncrement, out double vIncrement);

        [DllImport(Library)]
        public static extern int crgDataSetGetURange(int dataSetId, out double uMin, out double uMax);

        [DllImport(Library)]
        public static extern int crgDataSetGetVRange(int dataSetId, out double vMin, out double vMax);
    }
}
