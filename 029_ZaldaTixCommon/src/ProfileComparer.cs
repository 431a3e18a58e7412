/*
 * Orders selected profiles first by the ordinal name of their data file, then by the position of
 * their profile in that file's profile list.
 */
using System.Collections.Generic;
using LORDATIX.Profiles;

namespace ZaldaTix.Common;
public sealed class ProfileComparer : IComparer<SelectedProfile>
{
    private readonly IReadOnlyDictionary<string, DataFile> moFiles;

    internal ProfileComparer(IReadOnlyDictionary<string, DataFile> aoFiles)
    {
        moFiles = aoFiles;
    }

    public int Compare(SelectedProfile? x, SelectedProfile? y)
    {

        int xLocation = 0;
        int yLocation = 0;
        // A file key missing from the dictionary throws from the indexer.
        var file = moFiles[x!.FileKey.GetValue()];
        var filecompare = string.Compare(file.Name, moFiles[y!.FileKey.GetValue()].Name, System.StringComparison.Ordinal);
        if (filecompare == 0)
        {//files are the same get location
            // Both positions are found by scanning x's file. A key that is not found stays at 0,
            // and a repeated key takes its last index. Example: x at 2 and y at 0 gives
            // 2.CompareTo(0), which is positive.
            for (var k = 0; k < file.Profiles.Count; k++)
            {
                if (file.Profiles[k].Key == x.ProfileKey.GetValue())
                    xLocation = k;//get location of x
                if (file.Profiles[k].Key == y.ProfileKey.GetValue())
                    yLocation = k;//get location of y
            }
            return xLocation.CompareTo(yLocation);//sort by location in file
        }
        else
        {//files are different   
            return filecompare;
        }
    }
}
