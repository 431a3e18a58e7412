/*
 * Writes a collection's joints in binary as three metadata blocks: profile index, location index
 * and joint note, with one value per joint. WriteMetadataInfo writes each block's header. All
 * three loops walk the profiles and joints in the same order, so entry x in every block describes
 * the same joint. The tags match the parallel arrays that JointHelper.Create looks up.
 */
using System.IO;
using System.Linq;
using System.Text;

namespace LORDATIX.Profiles.IO
{
    public static class PpfWriterHelpers
    {
        public static void WriteJoints(BinaryWriter stream, ProfileCollection profiles)
        {
            // do we really have joints?
            int totalJointCount = profiles.Sum(item => item.Joints.Count);
            // With no joints, nothing is written, not even the headers.
            if (totalJointCount == 0)
            {
                return;
            }

            //write joint indices
            WriteMetadataInfo(stream, (int)eMetadata.JointProfileIndex, (int)DataTypes.Int32, totalJointCount, 1, null);
            // The profile index repeats once per joint. For example, profiles with 2, 0 and 1
            // joints write 0, 0, 2.
            for (int profileIndex = 0; profileIndex < profiles.Count; profileIndex++)
            {
                for (int w = 0; w < profiles[profileIndex].Joints.Count; w++)
                {
                    stream.Write(profileIndex);
                }
            }

            //write location indexes
            WriteMetadataInfo(stream, (int)eMetadata.JointLocationIndex, (int)DataTypes.Double, totalJointCount, 1, null);
            for (int profileIndex = 0; profileIndex < profiles.Count; profileIndex++)
            {
                foreach (Joint joint in profiles[profileIndex].Joints)
                {
                    stream.Write(joint.LocationIndex.GetValue());
                }
            }

            //write joint notes
            WriteMetadataInfo(stream, (int)eMetadata.JointType, (int)DataTypes.Int32, totalJointCount, 1, null);
            for (int profileIndex = 0; profileIndex < profiles.Count; profileIndex++)
            {
                foreach (Joint joint in profiles[profileIndex].Joints)
                {
                    // The note is cast to int to match the Int32 type declared in this block's
                    // header.
                    stream.Write((int)(joint.JointNote.GetValue()));
                }
            }
        }

        /// <summary>
        /// The header is four Int32 values (tag, data type, array size, count), followed by a name
        /// length and, for named tags, the name bytes.
        /// </summary>
        public static void WriteMetadataInfo(BinaryWriter stream, int tag, int dataType, int arraySize, int count, string name)
        {
            stream.Write(tag);
            stream.Write(dataType);
            stream.Write(arraySize);
            stream.Write(count);

            // Tags below 1024, and entries with no name, write a zero name length and no bytes.
            // Only tags of 1024 and up carry an ASCII name.
            if (tag < 1024 || string.IsNullOrEmpty(name))
            {
                stream.Write(0);
                return;
            }

            byte[] bytes = Encoding.ASCII.GetBytes(name);
            stream.Write(bytes.Length);
            stream.Write(bytes);
        }
    }
}
