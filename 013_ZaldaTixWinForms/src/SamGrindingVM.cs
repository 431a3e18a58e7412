/*
 * Empty view model: change notification comes from ObservableObject, with no state of its own.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.WinForms;

public class SamGrindingVM : ObservableObject
{
    #region Constructor

    public SamGrindingVM()
    {
    }

    #endregion
}
