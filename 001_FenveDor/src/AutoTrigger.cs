namespace FenveDor
{
    /// <summary>
    /// Rolling Wheel Auto Trigger definition
    /// </summary>
    public class AutoTrigger
    {
        /// <summary>
        /// Gets or sets the type of the Auto Trigger.
        /// </summary>
        public static TriggerTypeEnum TriggerType { get; set; }

        /// <summary>
        /// Is the trigger a digital type
        /// </summary>
        public static bool IsDigital
        {
            get
            {
                return TriggerType == TriggerTypeEnum.Digital ||
                    TriggerType == TriggerTypeEnum.DigitalNetwork;
            }
        }
    }
}
