/*
 * A pick-only drop-down list whose items pair display text with an int or string value. Callers
 * can add, find and select items by value instead of by index.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using LORDATIX.UI.Win;


namespace ZaldaTix.WinForms
{
#pragma warning disable 0618

    #region class ComboBoxDxEx
    /// <summary>
    /// Items added with an int value are read through the Int32 methods, and those added with a
    /// string value through the string methods. Each lookup casts every item, so the list should
    /// hold only one kind.
    /// </summary>
    public sealed class DXComboBox3 : DevExpress.XtraEditors.ComboBoxEdit
    {
        /// <summary>
        /// The constructor.
        /// </summary>
        public DXComboBox3() : base()
        {
            // Hiding the text editor means the user can only choose from the list and cannot type.
            Properties.AccessibleRole = AccessibleRole.DropList;
            Properties.TextEditStyle = TextEditStyles.HideTextEditor;
        }

        #region methods

        /// <summary>
        /// This empties the list and also blanks the text shown in the box.
        /// </summary>
        public void Clear()
        {
            Properties.Items.Clear();
            this.Text = "";
        }

        public void AddItem(string asText, int Value)
        {
            Properties.Items.Add(new ListItem<int>(asText, Value));
        }

        /// <summary>
        /// This returns null when nothing is selected, and the cast throws if the selected item
        /// holds a string value.
        /// </summary>
        public ListItem<int> SelectedInt32Item()
        {
            ListItem<int> vo = null;
            if (this.SelectedItem != null)
            {
                vo = (ListItem<int>)this.SelectedItem;
            }
            return vo;
        }

        /// <summary>
        /// The first item whose value matches becomes selected. If nothing matches, index -1 clears
        /// the selection.
        /// </summary>
        public void SetCurrentItem( int aiValue )
        {
            foreach( ListItem<int> vo in Properties.Items )
            {
                if( vo.Value == aiValue )
                {
                    this.SelectedItem = vo;
                    return;
                }
            }
            this.SelectedIndex = -1;
        }

        public void AddItem(string asText, string Value)
        {
            Properties.Items.Add(new ListItem<string>(asText, Value ));
        }

        /// <summary>
        /// The search stops at the first match, and an empty list returns false. The == comparison
        /// is ordinal, so case matters.
        /// </summary>
        public bool ContainsListItem(string Value)
        {
            bool lbReturn = false;
            foreach (object lo in Properties.Items)
            {
                if (((ListItem<string>)lo).Value == Value)
                {
                    lbReturn = true;
                    break;
                }
            }
            return lbReturn;
        }

        public ListItem<string> SelectedStringItem()
        {
            ListItem<string> vo = null;
            if ( this.SelectedItem != null )
            {
                vo = (ListItem<string>)this.SelectedItem;
            }
            return vo;
        }

        /// <summary>
        /// This works like the int overload: the first match is selected, and with no match the
        /// selection is cleared.
        /// </summary>
        public void SetCurrentItem(string Value)
        {
            foreach (ListItem<string> vo in Properties.Items)
            {
                if (vo.Value == Value)
                {
                    this.SelectedItem = vo;
                    return;
                }
            }
            this.SelectedIndex = -1;
        }
        #endregion
    }
    #endregion

#pragma warning restore 0618
}
