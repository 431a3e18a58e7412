using ZaldaTix.Clarity.Api.IO;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace ZaldaTix.Clarity.Api
{
    public class PsiStructureValidator
    {
        /// <summary>
        /// Runs the signature, size and trailer checks in that order and stops at the first
        /// failure, so at most one message is added. messages may be null.
        /// </summary>
        public static bool Validate(PsiFileReader source, ICollection<string>? messages)
        {
            bool result = ValidateSignature(source.ReadSignature(), messages);

            // Ensure the file has a valid signature before continuing.
            if (result)
            {
                result = ValidateSize(source.Length, source.Length2d, source.Length3d, source.LengthMetadata, messages);
            }

            // NOTE: A valid file size implies that the last 4 bytes are '@', but we explicitly
            // check this case in the unlikely event that writing of the file had started but
            // was interrupted.
            if (result)
            {
                result = ValidateTrailer(source.ReadTrailer(), messages);
            }

            return result;
        }

        public static bool ValidateSize(long lengthFile, uint length2d, uint length3d, uint metadataLength, ICollection<string>? messages)
        {
            // Expected length header (586) + intensity length + range length + metadata length + trailer length (4)
            long lengthExpected = PsiFileReader.HeaderLength + length2d + length3d + metadataLength + 4u;
            // Example: 2D 1000, 3D 2000 and metadata 100 bytes give 586 + 3100 + 4 = 3690.
            bool result = (lengthExpected == lengthFile);

            if (!result && messages != null)
                messages.Add(string.Format(CultureInfo.CurrentCulture, Resources.InvalidFileSize, lengthFile, lengthExpected));

            return result;
        }

        public static bool ValidateSignature(ReadOnlySpan<char> value, ICollection<string>? messages)
        {
            bool result = false;
            if (value.Length >= 3)
            {
                // Only a lowercase 'psi' in the first three characters passes. Characters after
                // those three are allowed.
                result = ((value[0] == 'p') && (value[1] == 's') && (value[2] == 'i'));
            }

            if (!result)
            {
                messages?.Add(Resources.InvalidSignature);
                result = false;
            }

            return result;
        }

        public static bool ValidateTrailer(ReadOnlySpan<char> value, ICollection<string>? messages)
        {
            bool result = false;
            if (value.Length >= 4)
            {
                // Compares the last four characters, so value may be longer than the trailer
                // itself.
                result = ((value[^1] == '@') && (value[^2] == '@') && (value[^3] == '@') && (value[^4] == '@'));
            }

            if (!result)
            {
                messages?.Add(Resources.InvalidTrailer);
                result = false;
            }

            return result;
        }
    }
}
