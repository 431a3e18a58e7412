/*
 * Three header layouts coded 0, 1 and 2: Short, Long and Texas.
 */
namespace FenveDor
{
    public enum HeaderForm
    {
        Short = 0x00,

        Long = 0x01,

        Texas = 0x02
    }
}
