/*
 * User control that shows four text boxes with captions for a GrinderVM and copies them both ways
 * by hand. Assigning DataSource runs UpdateData, which loads values and captions into the
 * controls. Each TextChanged handler then writes its box's raw text to the matching view-model
 * property. AllowEvents gates the handlers so that text written by UpdateData does not echo back
 * into the view model.
 */
using System;
using System.Windows.Forms;
using LORDATIX.Units;
using LORDATIX.Properties;
using ZaldaTix.Common;

namespace ZaldaTix.WinForms;



public partial class GrinderV : UserControl
{
    public GrinderV()
    {
        InitializeComponent();
        // The handlers forward text only while AllowEvents is true. It stays false until an
        // UpdateData with a view model, so edits made without a data source are not forwarded.
        txtHeadPosition.TextChanged += txtHeadPosition_TextChanged;
        txtShortCutoffWavelength.TextChanged += txtShortCutoffWavelength_TextChanged;
        txtTandemSpread.TextChanged += txtTandemSpread_TextChanged;
        txtWheelbase.TextChanged += txtWheelbase_TextChanged;
    }

    private object _DataSource;

    private bool AllowEvents { get; set; }

    private GrinderVM ViewModel { get; set; }

    public object DataSource
    {
        get { return _DataSource; }
        set
        {
            // Any non-null value that is not a GrinderVM makes the cast throw. Null clears the
            // boxes.
            _DataSource = value;
            ViewModel = (GrinderVM)value;
            UpdateData();
        }
    }

    private void txtWheelbase_TextChanged(object sender, EventArgs e)
    {
        if (!AllowEvents)
        {
            return;
        }
        ViewModel.Wheelbase = txtWheelbase.Text;
    }

    private void txtTandemSpread_TextChanged(object sender, EventArgs e)
    {
        if (!AllowEvents)
        {
            return;
        }
        ViewModel.TandemSpread = txtTandemSpread.Text;
    }

    private void txtShortCutoffWavelength_TextChanged(object sender, EventArgs e)
    {
        if (!AllowEvents)
        {
            return;
        }
        ViewModel.ShortCutoffWavelength = txtShortCutoffWavelength.Text;
    }

    private void txtHeadPosition_TextChanged(object sender, EventArgs e)
    {
        if (!AllowEvents)
        {
            return;
        }
        ViewModel.HeadPosition = txtHeadPosition.Text;
    }

    /// <summary>
    /// Events are blocked while the boxes are written. With no view model the boxes are emptied but
    /// the labels keep their last captions, and events then stay blocked.
    /// </summary>
    private void UpdateData()
    {
        AllowEvents = false;

        if (ViewModel == null)
        {
            txtHeadPosition.Text = "";
            txtShortCutoffWavelength.Text = "";
            txtTandemSpread.Text = "";
            txtWheelbase.Text = "";
        }
        else
        {
            txtHeadPosition.Text = ViewModel.HeadPosition;
            txtShortCutoffWavelength.Text = ViewModel.ShortCutoffWavelength;
            txtTandemSpread.Text = ViewModel.TandemSpread;
            txtWheelbase.Text = ViewModel.Wheelbase;

            lblHeadPosition.Text = ViewModel.HeadPositionName;
            lblShortCutoffWavelength.Text = ViewModel.ShortCutoffWavelengthName;
            lblTandemSpread.Text = ViewModel.TandemSpreadName;
            lblWheelbase.Text = ViewModel.WheelbaseName;
        }

        AllowEvents = ViewModel != null;
    }
}
