/*
 * Mutable bundle of a selected data file with an optional key, section, profile and filter inputs.
 * Title is the file's name, followed by an underscore and the profile name when a profile is set;
 * File must be set before Title is read.
 */
using LORDATIX.Profiles;

namespace ZaldaTix.Common;

public class ExpandedSelection
{
    #region Properties (6)

    public string? Key { get; set; }
    public DataFile? File { get; set; }
    public Section? Section { get; set; }
    public Profile? Profile { get; set; }
    public string Title
    {
        get
        {
            if (Profile == null)
            {
                return File!.Name;
            }
            return File!.Name + "_" + Profile.Name.GetValue();
        }
    }
    public WavelengthFilterInputs? WavelengthFilterInputs { get; set; }

    #endregion Properties
}
