/*
 * Keeps the selected-profile list of a screener analysis, adding a file with its section key or
 * clearing the list, and builds a profile selector that shows only the interval.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.Screener;

namespace ZaldaTix.WinForms.Analyses.Screener
{
    public class InputsVM : ObservableObject
    {
        public ZaldaTix.Common.Analyses.Screener.Analysis Model { get; }
        public ProfileSelectorVM ProfileSelector { get; }


        public InputsVM(ZaldaTix.Common.Analyses.Screener.Analysis analysis)
        {
            Model = analysis;
            ProfileSelector = new();
            ProfileSelector.ShowAvailable = false;
            ProfileSelector.ShowInterval = true;
            ProfileSelector.ShowSection = false;
            ProfileSelector.ShowProfiles = false;
        }

        public void AddSelection(string fileKey, string sectionKey)
        {
            // A file already in the list is skipped, so repeated calls never add a second entry
            // for the same file.
            if (Model.SelectedProfiles.ContainsFile(fileKey))
            {
                return;
            }
            var item = new SelectedProfile(fileKey, "");
            item.SectionKey.SetValue(sectionKey);
            Model.SelectedProfiles.Add(item);
        }

        public void ClearSelections()
        {
            Model.SelectedProfiles.Clear();
        }
    }
}
