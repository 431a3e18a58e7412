/*
 * Keeps a MetadataHeader and writes its serialized bytes to the header path, once when constructed
 * and again on Close. Close also writes the header's events to the event path. Write errors are
 * printed to the console and not thrown.
 */
using FileFormatsStorage.ARD.Header;
using System;
using System.IO;

namespace FileFormatsStorage.ARD.File
{
    internal class MetadataFile
    {
        internal MetadataHeader Header { get; set; }
        private string _headerPath;
        private string _eventPath;

        internal MetadataFile(string headerPath, string eventPath, MetadataHeader mh)
        {
            this._headerPath = headerPath;
            this._eventPath = eventPath;

            Header = mh;
            try
            {
                byte[] mha = Header.Serialize();

                // FileMode.Create replaces any existing file at the header path.
                BinaryWriter bw = new BinaryWriter(new FileStream(_headerPath, FileMode.Create));
                bw.Write(mha);
                bw.Flush();
                bw.Close();
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }

        }

        internal void Close (string EndNote)
        {
            // A blank or whitespace-only note adds no END_NOTE entry.
            if (!String.IsNullOrWhiteSpace(EndNote))
                Header.Parameter.Add(new HeaderItem("END_NOTE", EndNote));

            Close();
        }

        internal void Close()
        {
            try
            {
                byte[] mha = Header.Serialize();

                // Rewrites the whole header so changes made since construction are saved.
                BinaryWriter bw = new BinaryWriter(new FileStream(_headerPath, FileMode.Create));
                bw.Write(mha);
                bw.Flush();
                bw.Close();

                // Events are written only when the header has an event list.
                if (Header.Events != null)
                    Header.Events.Serialize(_eventPath, false);
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }
    }
}
