/*
 * A ToolStripPanel made focusable: it joins the tab order and turns on the Selectable control
 * style.
 */
using System.Windows.Forms;

namespace ZaldaTix.WinForms
{
    public class ToolStripPanel2 : ToolStripPanel
    {
      //-------+---------+---------+---------+---------+---------+---------+---------+---------+---------+---------+

        public ToolStripPanel2()
        {
            TabStop = true;
            SetStyle( ControlStyles.Selectable, true );
        }
    }
}
