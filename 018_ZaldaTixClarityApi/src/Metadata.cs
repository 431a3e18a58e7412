namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// One item of a scan's metadata block. PsiParser.ReadMetadataScalar and ReadMetadataArray
    /// fill the value by the runtime type of the item.
    /// </summary>
    public abstract class Metadata
    {
        /// <summary>The item's name, as stored before its value.</summary>
        public string Name { get; set; } = "";
    }

    public class MetadataInt32 : Metadata { public int Value { get; set; } }
    public class MetadataUInt8 : Metadata { public byte Value { get; set; } }
    public class MetadataUInt32 : Metadata { public uint Value { get; set; } }
    public class MetadataInt64 : Metadata { public long Value { get; set; } }
    public class MetadataFloat32 : Metadata { public float Value { get; set; } }
    public class MetadataFloat64 : Metadata { public double Value { get; set; } }
    public class MetadataString : Metadata { public string Value { get; set; } = ""; }

    public class MetadataInt32Array : Metadata { public int[] Values { get; set; } = System.Array.Empty<int>(); }
    public class MetadataUInt8Array : Metadata { public byte[] Values { get; set; } = System.Array.Empty<byte>(); }
    public class MetadataUInt32Array : Metadata { public uint[] Values { get; set; } = System.Array.Empty<uint>(); }
    public class MetadataInt64Array : Metadata { public long[] Values { get; set; } = System.Array.Empty<long>(); }
    public class MetadataFloat32Array : Metadata { public float[] Values { get; set; } = System.Array.Empty<float>(); }
    public class MetadataFloat64Array : Metadata { public double[] Values { get; set; } = System.Array.Empty<double>(); }
    public class MetadataStringArray : Metadata { public string[] Values { get; set; } = System.Array.Empty<string>(); }
}
