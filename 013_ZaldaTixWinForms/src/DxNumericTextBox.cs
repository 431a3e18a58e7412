using System;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Mask;

namespace ZaldaTix.WinForms
{
    /// <summary>
    /// Text box only capable of indicating a valid number. 
    /// </summary>
    /// <remarks>
    /// This text box uses the system number format to indicate a valid number.
    /// </remarks>
    public class DxNumericTextBox : DevExpress.XtraEditors.TextEdit
    {
        public DxNumericTextBox()
        {
            // Empty input is not allowed to become null, so the box always holds a number.
            Properties.AllowNullInput = DefaultBoolean.False;
            Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
            Properties.Mask.AutoComplete = AutoCompleteType.None;
            Properties.Mask.MaskType = MaskType.Numeric;
            Properties.Mask.ShowPlaceHolders = false;
            Properties.Mask.UseMaskAsDisplayFormat = true;
            // With validation off, leaving this box does not trigger validation in its container.
            CausesValidation = false;
            Enter += DxNumericTextBox_Enter;
        }

        private void DxNumericTextBox_Enter(object sender, EventArgs e)
        {
            // Selecting everything on entry lets typing replace the old value.
            SelectAll();
        }

        /// <summary>
        /// Returns the .NET Single (float) value currently displayed on this control.
        /// </summary>
        /// <returns></returns>
        public float GetSingle()
        {
            // The text is parsed with the current culture, matching the mask's system number
            // format, and text that does not parse is returned as 0.
            if (float.TryParse(Text, NumberStyles.Float | NumberStyles.AllowThousands, NumberFormatInfo.CurrentInfo, out float returnValue))
            {
                return returnValue;
            }
            return 0;
        }

    }
}
