/*
 * Holds the string keys that name header fields, such as unit identity, triggers, analysis range
 * and project details; each constant's value is the exact key text.
 */
using System;

namespace FenveDor
{
    public class HeaderKeys
    {
        public const String SerialNumber = "SerialNumber";
        public const String ModelNumber = "ModelNumber";
        public const String Type = "Type";
        /// <summary>
        /// The key text is upper case, unlike most keys here, so it must be matched as written.
        /// </summary>
        public const string Operator = "OPERATOR";
        public const string CollectedDateTime = "CollectedDateTime";
        public const string ReferenceUnits = "ReferenceUnits";
        public const string BeginTriggerSource = "BeginTriggerSource";
        public const string EndTriggerSource = "EndTriggerSource";
        public const string BeginTrigger = "BeginTrigger";
        public const string EndTrigger = "EndTrigger";
        /// <summary>
        /// Also upper case with an underscore, unlike the member name.
        /// </summary>
        public const string BeginningStation = "BEGINNING_STATION";
        public const string CollectionDirection = "CollectionDirection";
        /// <summary>
        /// The key texts are "AnalysStartFt" and "AnalysEndFt", not the member names, so the
        /// constants must be used to keep the stored spelling.
        /// </summary>
        public const string AnalysisStartFt = "AnalysStartFt";
        public const string AnalysisEndFt = "AnalysEndFt";
        public const string AnalysisDirection = "AnalysisDirection";
        public const string TargetSpeed = "TargetSpeed";
        public const string TexasProFilename = "TexasProFilename";
        public const string District = "District";
        public const string Job = "Job";
        /// <summary>
        /// Progject and Project both exist with different key text, so they read or write separate
        /// header entries.
        /// </summary>
        public const string Progject = "Progject";
        public const string Project = "Project";
        public const string County = "County";
        /// <summary>
        /// The key text is "Divison", which differs from the member name.
        /// </summary>
        public const string Division = "Divison";
        public const string Resident = "Resident";
        public const string Pavement = "Pavement";
        public const string Lane = "Lane";
        public const string Highway = "Highway";
        public const string WheelPath = "WheelPath";
        public const string Pass = "Pass";
        public const string Comments = "Comments";
        public const string Route = "Route";
        public const string PrePost = "PrePost";
        public const string HorizontalCalFactor = "HorizontalCalFactor";
        public const string Diagnostics = "Diagnostics";
        public const string LaneCode = "LaneCode";
        /// <summary>
        /// LaneCode and LaneCode2 are distinct keys, "LaneCode" and "LANE".
        /// </summary>
        public const string LaneCode2 = "LANE";
        public const string CertificationLevel = "CertificationLevel";
        public const string CrossSlopeDegrees = "CrossSlopeDegrees";


    }
}
