/*
 * Declares a callback taking a tar archive, entry and message.
 */
namespace FileFormatsStorage.Tar
{
    internal delegate void ProgressMessageHandler(TarArchive archive, TarEntry entry, string message);
}
