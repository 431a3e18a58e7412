// Stand-in for the Ookii.Dialogs.Wpf package, which no registry here serves (see the README). Clarity
// imports its namespace and calls none of its members, so the namespace holds one empty marker class.
namespace Ookii.Dialogs.Wpf
{
    public static class OokiiDialogsStandIn
    {
    }
}
