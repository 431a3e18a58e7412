using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Text;
using System.Threading.Tasks;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Reads a PSI scan: a 586-byte header (the 585 bytes PsiParser reads and one pad byte), the
    /// intensity block (DataSize2d bytes), the range block (DataSize3d bytes), the metadata block
    /// (MetadataDataSize bytes) and the trailer "@@@@". Blocks are read on demand and decoded by
    /// their codec; a block that runs past the end of the file reads as empty. The file is opened
    /// only while a block is read, so the folder's files can still be renamed or deleted.
    /// </summary>
    public class PsiFileReader : IFileReader
    {
        /// <summary>The header size that PsiStructureValidator counts.</summary>
        public const int HeaderLength = 586;

        /// <summary>The metadata type codes, one byte before each item's lengths.</summary>
        private static readonly Func<Metadata>[] MetadataTypes =
        {
            () => new MetadataInt32(), () => new MetadataUInt8(), () => new MetadataUInt32(), () => new MetadataInt64(),
            () => new MetadataFloat32(), () => new MetadataFloat64(), () => new MetadataString(),
            () => new MetadataInt32Array(), () => new MetadataUInt8Array(), () => new MetadataUInt32Array(), () => new MetadataInt64Array(),
            () => new MetadataFloat32Array(), () => new MetadataFloat64Array(), () => new MetadataStringArray(),
        };

        private readonly string _filePath;
        private readonly IImageReaderFactory _imageReaderFactory;
        private readonly PavementImageInfo _info = new();

        public PsiFileReader(string path, IImageReaderFactory imageReaderFactory)
        {
            _filePath = path;
            _imageReaderFactory = imageReaderFactory;
            Length = new FileInfo(path).Length;
            byte[] header = ReadBlock(0, HeaderLength);
            if (header.Length == HeaderLength)
            {
                PsiParser.ParseHeader(_info, header);
            }
        }

        /// <summary>Gets the file length in bytes.</summary>
        public long Length { get; }

        public uint Length2d => _info.IntensityHeaders.DataSize2d;

        public uint Length3d => _info.RangeHeaders.DataSize3d;

        public uint LengthMetadata => _info.MetadataDataSize;

        /// <summary>The first three bytes as text, "psi" in a valid file.</summary>
        public string ReadSignature() => Encoding.ASCII.GetString(ReadBlock(0, (int)Math.Min(3, Length)));

        /// <summary>The last four bytes as text, "@@@@" in a complete file.</summary>
        public string ReadTrailer() => Encoding.ASCII.GetString(ReadBlock(Math.Max(0, Length - 4), (int)Math.Min(4, Length)));

        public PavementImageInfo ReadInfo()
        {
            _info.FileName = Path.GetFileName(_filePath);
            _info.ImportTimestamp = DateTimeOffset.Now;
            return _info;
        }

        /// <summary>The intensity pixels, uncompressed, row by row.</summary>
        public byte[] GetIntensity()
        {
            byte[] block = ReadBlock(HeaderLength, Length2d);
            return block.Length == 0 ? block : _imageReaderFactory.CreateIntensityReader(block, _info.IntensityHeaders).GetIntensityValues();
        }

        /// <summary>The range samples, uncompressed, two bytes each in the platform byte order.</summary>
        public byte[] GetRange()
        {
            byte[] block = ReadBlock(HeaderLength + (long)Length2d, Length3d);
            if (block.Length == 0)
                return block;

            ushort[] samples = _imageReaderFactory.CreateRangeReader(block, _info.RangeHeaders).GetUnregisteredValues();
            var bytes = new byte[samples.Length * sizeof(ushort)];
            Buffer.BlockCopy(samples, 0, bytes, 0, bytes.Length);
            return bytes;
        }

        /// <summary>
        /// The metadata block holds items one after another: an Int32 name length, the ASCII name,
        /// a type code (0–6 the scalars Int32, UInt8, UInt32, Int64, Float32, Float64, String, 7–13
        /// the arrays in the same order), an Int32 byte length (strings) and an Int32 array length,
        /// then the value. An unknown type code ends the list.
        /// </summary>
        public Collection<Metadata> GetMetadata()
        {
            var result = new Collection<Metadata>();
            byte[] block = ReadBlock(HeaderLength + (long)Length2d + Length3d, LengthMetadata);
            using var reader = new BinaryReader(new MemoryStream(block));
            while (reader.BaseStream.Length - reader.BaseStream.Position >= 4)
            {
                int nameLength = reader.ReadInt32();
                string name = Encoding.ASCII.GetString(reader.ReadBytes(nameLength));
                int type = reader.ReadByte();
                int byteLength = reader.ReadInt32();
                int arrayLength = reader.ReadInt32();
                if (type >= MetadataTypes.Length)
                    break;

                Metadata item = MetadataTypes[type]();
                item.Name = name;
                if (type < 7)
                    PsiParser.ReadMetadataScalar(reader, item, byteLength);
                else
                    PsiParser.ReadMetadataArray(reader, item, byteLength, arrayLength);
                result.Add(item);
            }
            return result;
        }

        public void CopyIntensityTo(Stream stream) => stream.Write(GetIntensity());

        public Task CopyIntensityToAsync(Stream stream) => stream.WriteAsync(GetIntensity()).AsTask();

        public void CopyRangeTo(Stream stream) => stream.Write(GetRange());

        public Task CopyRangeToAsync(Stream stream) => stream.WriteAsync(GetRange()).AsTask();

        private byte[] ReadBlock(long offset, long length)
        {
            if (length <= 0 || offset + length > Length)
                return Array.Empty<byte>();

            var buffer = new byte[length];
            using var stream = new FileStream(_filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete);
            stream.Position = offset;
            stream.ReadExactly(buffer);
            return buffer;
        }

        public void Dispose()
        {
            // Nothing is held open between reads.
        }
    }
}
