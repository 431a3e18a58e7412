/*
 * Collects header key strings as private constants, each constant name paired with the exact text
 * it stands for. Because the constants are private, only code inside this class can refer to them
 * by name. The class keeps no state.
 */
using System;
using UnitsLib;

namespace FenveDor
{
	public class KnownHeaderNames
	{
        private const string Version                 = "Version";
		/// <summary>
		/// This is the only value that begins with '$'; any comparison must include that character.
		/// </summary>
		private const string AssemblyVersion			= "$AssemblyVersion";
        private const string WheelPath               = "WheelPath";
        private const string Type                    = "Type";
        private const string District                = "District";
        private const string County                  = "County";
        /// <summary>
        /// Some values are upper-case with underscores, such as ROAD, SITE and BEGINNING_STATION,
        /// while others are camel-case. Code that compares text exactly must use the value as
        /// written here, not the constant's name.
        /// </summary>
        private const string Road                    = "ROAD";
        private const string AnalysisDir				= "AnalysisDir";
        private const string CollectionDir			= "CollectionDir";
        private const string Operator				= "Operator";
        /// <summary>
        /// OperatorIFB differs from Operator only in letter case, and LaneIFB from Lane likewise. A
        /// case-insensitive comparison would make each pair collide.
        /// </summary>
        private const string OperatorIFB             = "OPERATOR";
        private const string Route                   = "Route";
        private const string Lane                    = "Lane";
        private const string LaneIFB                 = "LANE";
        private const string Vehicle                 = "VEHICLE";
        private const string Division                = "Division";
        private const string Job                     = "Job";
        private const string Site                    = "SITE";
        private const string Texture                 = "Texture";
        private const string Pavement                = "Pavement";
        private const string Pass                    = "Pass";
        private const string Filter                  = "FILTER";
        private const string SampleRate              = "SampleRate";
        /// <summary>
        /// The station and description values use underscores between words, unlike the camel-case
        /// constant names that hold them.
        /// </summary>
        private const string BeginningStation        = "BEGINNING_STATION";
        private const string EndingStation           = "ENDING_STATION";
        private const string BeginningDescription    = "BEGINNING_DESCRIPTION";
        private const string EndingDescription       = "ENDING_DESCRIPTION";
        private const string Spike                   = "SPIKE";
        private const string EndNote                 = "END_NOTE";
        private const string FileName                = "FileName";
        private const string PrePost                 = "PrePost";
        private const string Resident                = "Resident";
        private const string FilePath                = "FilePath";
        private const string CertificationDate       = "CertificationDate";
        private const string CollectedDateTime       = "CollectedDateTime";
		private const string AnalysisEnd				= "AnalysisEnd";
		private const string AnalysisStart			= "AnalysisStart";
		private const string BeginningReference		= "BeginningReference";
		private const string CertificationNumber		= "CertificationNumber";
        private const string Company					= "Company";
		private const string Comments				= "Comments";
		private const string CloudConditions			= "CLOUD_CONDITIONS";
        private const string TexasProFilename        = "TexasProFilename";
        private const string TexasReference          = "TexasReference";
        private const string UserModified            = "UserModified";
        private const string UserParameter           = "UserParameter";
		/// <summary>
		/// The value is shortened to HORIZ_OFFSET, so it does not match the constant name's
		/// spelling.
		/// </summary>
		private const string HorizontalOffset		= "HORIZ_OFFSET";
        private const string UserSurfaceTemp = "USER_SURFACE_TEMP";
        private const string UserAirTemp = "USER_AIR_TEMP";
        private const string OtherWeather = "OTHER_WEATHER";
        private const string UserDistance = "USER_DISTANCE";
        private const string HorizontalCalFactor = "HorizontalCalFactor";
        private const string TargetSpeed = "TargetSpeed";
        private const string SerialNumber = "SerialNumber";
        private const string SurfaceType = "SURFACE_TYPE";
		private const string ReferenceUnits			= "ReferenceUnits";
        private const string SurfaceCondition		= "SURFACE_CONDITION";
		private const string TapeWidth				= "TAPE_WIDTH";
		private const string Diagnostics				= "Diagnostics";
		private const string StartMethod				= "START_METHOD";
		private const string EndMethod				= "END_METHOD";
		private const string ModelNumber				= "ModelNumber";
		private const string CertificationLevel		= "CertificationLevel";
		private const string Travel					= "TRAVEL";
    }
}
