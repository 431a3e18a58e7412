/*
 * Five signal quality grades whose values are the character codes N, P, W, G and E.
 */
namespace FenveDor
{
    public enum ProGpsDmiQuality
    {
        NoSignal = 'N',

        Poor = 'P',

        Weak = 'W',

        Good = 'G',

        Excellent = 'E'
    }
}
