/*
 * Declares option sets for attachment icon shapes and list bullet styles.
 */
using C1.C1Pdf;

namespace LORDATIX.Reports.PDF 
{
    public enum eAttachmentIcon {
        Paperclip,
        PushPin,
        Tag,
        Graph
    }
    public enum eListStyle 
    {
        None,
        Bullet
    }
}
