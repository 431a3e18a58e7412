/*
 * None is 0 and Home is 1; SelectLeft is pinned at 28, so ClearSelection is 32.
 */
namespace ZaldaTix.WinForms
{
    public enum eAction
    {
        None, 

        Home,
        SelectLeft = 28,
        SelectCenter,
        SelectRight,
        SelectAll,
        ClearSelection
    }
}
