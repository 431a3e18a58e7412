/*
 * Describes the supported profile file formats as an enum. For each format it gives a display
 * name, a short extension list and a file dialog filter string. Filter builds on Name, so renaming
 * a format changes both. Extensions is separate, so its lists must be kept in step with the
 * patterns in Filter by hand. The constructor is private and every method is static, so the class
 * is used without instances.
 */
namespace LORDATIX.Profiles
{
    public sealed class FileType
    {
        //------------------------------------------
        public enum eFileType : int { None = 0, Ames = 1, Dynatest = 2, ERD=3, KJLaw=4,
                                      PavementProfile=5, Texas=6, Dipstick=7}

        //------------------------------------------
        private FileType()
        {
        }
        //------------------------------------------
        public static string Filter(FileType.eFileType Value)
        {
            // Each result has the "description|patterns" shape of a file dialog filter, with
            // patterns separated by semicolons. For example, Ames gives "Ames (*.ard,
            // *.adf)|*.ard;*.adf" and None gives "All (*.*)|*.*;". A value outside the enum
            // returns an empty string.
            switch (Value)
            {
                case (FileType.eFileType.Ames):
                    return FileType.Name(Value) + " (*.ard, *.adf)|*.ard;*.adf";
                case (FileType.eFileType.None):
                    return FileType.Name(Value) + " (*.*)|*.*;";
                case (FileType.eFileType.Dynatest):
                    return FileType.Name(Value) + " (*.rsp)|*.rsp";
                case (FileType.eFileType.ERD):
                    return FileType.Name(Value) + " (*.erd)|*.erd";
                case (FileType.eFileType.KJLaw):
                    return FileType.Name(Value) + " (*.a*, *.p*)|*.a*;*.p*";
                case (FileType.eFileType.PavementProfile):
                    return FileType.Name(Value) + " (*.ppf)|*.ppf";
                case (FileType.eFileType.Texas):
                    return FileType.Name(Value) + " (*.pro)|*.pro;";
                case (FileType.eFileType.Dipstick):
                    return FileType.Name(Value) + " (*.elv)|*.elv;";
                default:
                    return "";
            }
        }
        //------------------------------------------
        public static string Extensions(FileType.eFileType Value)
        {
            // Returns only the bracketed extension list shown beside a name, e.g. "(ard, adf)" for
            // Ames. KJLaw lists wildcards because its filter matches *.a* and *.p*.
            switch (Value)
            {
                case (FileType.eFileType.None):
                    return "(*)";
                case (FileType.eFileType.Ames):
                    return "(ard, adf)";
                case (FileType.eFileType.Dynatest):
                    return "(rsp)";
                case (FileType.eFileType.ERD):
                    return "(erd)";
                case (FileType.eFileType.KJLaw):
                    return "(a*,p*)";
                case (FileType.eFileType.PavementProfile):
                    return "(ppf)";
                case (FileType.eFileType.Texas):
                    return "(pro)";
                case (FileType.eFileType.Dipstick):
                    return "(elv)";
                default:
                    return "";
            }
        }
        //------------------------------------------
        public static string Name(FileType.eFileType Value)
        {
            // None is labelled "All" because its filter matches every file. Values outside the
            // enum give an empty string.
            switch (Value)
            {
                case (FileType.eFileType.None):
                    return "All";
                case (FileType.eFileType.Ames):
                    return "Ames";
                case (FileType.eFileType.Dynatest):
                    return "Dynatest";
                case (FileType.eFileType.ERD):
                    return "ERD";
                case (FileType.eFileType.KJLaw):
                    return "KJLaw";
                case (FileType.eFileType.PavementProfile):
                    return "Pavement Profile";
                case (FileType.eFileType.Texas):
                    return "Texas";
                case (FileType.eFileType.Dipstick):
                    return "Dipstick";
                default:
                    return "";
            }
        }
    }
}
