/*
 * Trigger kinds coded 0 to 3: None, Legacy, Digital and DigitalNetwork.
 */
namespace FenveDor
{
    public enum TriggerTypeEnum
    {
        None = 0,

        Legacy = 1,

        Digital = 2,

        DigitalNetwork = 3
    }
}
