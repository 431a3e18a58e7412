/*
 * Connects a set of ride-quality input models to a WinForms panel by hand, without data binding.
 * The view model builds a choice list headed by a "(None)" item, maps the chosen item to a model
 * by key, and copies that model's segment length and threshold into strings, labels and visibility
 * flags. Text typed in the view is parsed back into the model. The view listens to PropertyChanged
 * and repaints everything on an empty property name. Both classes set IsLoading while filling
 * values, which the view model uses to drop its own change events. UpdateData must run before the
 * view model is given to the view, because LoadAll reads RideQualityList.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using ZaldaTix.Languages;
using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;
using System.Windows.Interop;
using LORDATIX.Properties;
using LORDATIX.UI.Win;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.SAM;
using ZaldaTix.Wpf;

namespace ZaldaTix.WinForms
{
    public sealed class SamRideQualityInputsVM : ObservableObject
    {
      //-------+---------+---------+---------+---------+---------+---------+---------+---------+---------+---------+

        private IEnumerable<RideQualityInputs> Models { get; set; }
        /// <summary>
        /// Null when no model has the chosen key, and after a null selection.
        /// </summary>
        private RideQualityInputs SelectedModel { get; set; }
        /// <summary>
        /// Holder passed in by UpdateData; each new selection writes its key into it, so the
        /// caller's key follows the combo box.
        /// </summary>
        private TGString SelectedModelKey { get; set; }

        /// <summary>
        /// While true, OnPropertyChanged drops every event; UpdateData and the view's LoadAll set
        /// it around their bulk updates.
        /// </summary>
        public bool IsLoading { get; set; } = false;

        public string Title { get; set; }
        public string RideQualityName { get; private set; }
        public ReadOnlyCollection<ListItem<string>> RideQualityList { get; private set; }

        private ListItem<string> _selectedRideQuality;
        public ListItem<string> SelectedRideQuality
        {
            get => _selectedRideQuality;
            set
            {
                _selectedRideQuality = value;
                if (value == null)
                {
                    SelectedModelKey.SetValue("");
                    SelectedModel = null;
                }
                else
                {
                    SelectedModelKey.SetValue(value.Value);
                    // SingleOrDefault gives null when no model has the key and throws if two
                    // models share it.
                    SelectedModel = Models.SingleOrDefault(item => item.Key == value.Value);

                }
                // The setter raises no event for SelectedRideQuality itself; LoadModel refreshes
                // the derived fields and the view repaints them by calling LoadRideQuality.
                LoadModel();
            }
        }

        public string SegmentLengthName { get; private set; }
        private string _segmentLengthValue;
        public string SegmentLengthValue
        {
            get => _segmentLengthValue;
            set
            {
                _segmentLengthValue = value;
                // Text that does not parse stays in the field for display but leaves the model as
                // it was; for example "12a" stays in the box while the model keeps its old length.
                // SelectedModel is dereferenced only when the text parses.
                if (float.TryParse(value, out float result))
                {
                    SelectedModel.SegmentLength.SetValue(result);
                }
                OnPropertyChanged();
            }
        }

        public string ThresholdName { get; private set; }
        private string _thresholdValue;
        public string ThresholdValue
        {
            get => _thresholdValue;
            set
            {
                _thresholdValue = value;
                // Same rule as SegmentLengthValue: only text that parses as a float reaches the
                // model's threshold.
                if (float.TryParse(value, out float result))
                {
                    SelectedModel.Threshold.SetValue(result);
                }
                OnPropertyChanged();
            }
        }

        public bool SegmentVisible { get; private set; }
        public bool ThresholdVisible { get; private set; }
        public bool HistogramVisible { get; private set; }

        public string HistogramName { get; private set; }
        /// <summary>
        /// Replaced on every LoadModel and null when no model is selected.
        /// </summary>
        public HistogramInputsVM Histogram { get; private set; }

      //-------+---------+---------+---------+---------+---------+---------+---------+---------+---------+---------+

        public void UpdateData(IEnumerable<RideQualityInputs> models, TGString selectedModelKey)
        {
            // Set before the list and selection are rebuilt, so the SelectedRideQuality assignment
            // below raises no events halfway through.
            IsLoading = true;
            Models = models;
            SelectedModelKey = selectedModelKey;
            RideQualityName = Strings.RQIndex;
            HistogramName = Strings.Histogram;

            var rideQualityItems = new Collection<ListItem<string>>();
            // The "(None)" item sits at index 0 and the models follow in enumeration order; the
            // view adds the same items in the same order, so combo indexes match this list.
            rideQualityItems.Add(new ListItem<string>("(None)", ""));
            foreach (var model in Models)
            {
                var text = RQIndexType.ToString(model.RideQualityIndex);
                var item = new ListItem<string>(text, model.Key);
                rideQualityItems.Add(item);
            }
            RideQualityList = new ReadOnlyCollection<ListItem<string>>(rideQualityItems);

            // The selection is restored by matching the stored key against item values; if no item
            // matches, the selection becomes null, and duplicate values throw.
            SelectedRideQuality = RideQualityList.SingleOrDefault(item => item.Value == SelectedModelKey.GetValue());
            IsLoading = false;
        }

        private void LoadModel()
        {
            // The old histogram view model is unhooked before it is replaced, so a discarded one
            // can no longer raise Histogram changes.
            if (Histogram != null)
            {
                Histogram.PropertyChanged -= HistogramVM_PropertyChanged;
            }
            if (SelectedModel == null)
            {
                SegmentLengthName = Strings.SegmentLength;
                SegmentLengthValue = "";
                ThresholdName = Strings.RQThreshold;
                ThresholdValue = "";
                SegmentVisible = false;
                ThresholdVisible = false;
                HistogramVisible = false;
                Histogram = null;
            }
            else
            {
                // The unit goes in brackets after the label; if Unit gives "m", the label reads
                // the SegmentLength text followed by " (m)".
                SegmentLengthName = $"{Strings.SegmentLength} ({SelectedModel.SegmentLength.Unit})";
                SegmentLengthValue = SelectedModel.SegmentLength.ToString();
                // A threshold without units gets the bare label, with no empty brackets.
                if (SelectedModel.Threshold.HasUnits)
                {
                    ThresholdName = $"{Strings.RQThreshold} ({SelectedModel.Threshold.Unit})";
                }
                else
                {
                    ThresholdName = Strings.RQThreshold;
                }
                ThresholdValue = SelectedModel.Threshold.ToString();
                SegmentVisible = true;
                ThresholdVisible = true;
                // The histogram view model is built even when the button is hidden, so Histogram
                // is non-null whenever a model is selected.
                HistogramVisible = SelectedModel.HistogramInputs.IsEnabled;
                Histogram = new HistogramInputsVM(SelectedModel.HistogramInputs);
                Histogram.PropertyChanged += HistogramVM_PropertyChanged;
            }
            HistogramName = Strings.Histogram;
        }

        private void HistogramVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a DialogResult that becomes true is passed on, as a Histogram change; a
            // cancelled dialog raises nothing.
            if (e.PropertyName == nameof(Histogram.DialogResult)
                && Histogram.DialogResult == true)
            {
                OnPropertyChanged(nameof(Histogram));
            }
        }

        protected override void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            // Every change event passes through this gate, including those raised by the value
            // setters.
            if (IsLoading)
            {
                return;
            }
            base.OnPropertyChanged(e);
        }
    }

    public partial class SamRideQualityInputsV : UserControl
    {
      //-------+---------+---------+---------+---------+---------+---------+---------+---------+---------+---------+

        private SamRideQualityInputsVM _ViewModel;
        /// <summary>
        /// The old view model is unhooked, the controls are filled, and only then is the handler
        /// attached to the new one.
        /// </summary>
        public SamRideQualityInputsVM ViewModel
        {
            get => _ViewModel;
            set
            {
                if (_ViewModel is not null)
                {
                    _ViewModel.PropertyChanged -= ViewModel_PropertyChanged;
                }
                _ViewModel = value;
                LoadAll();
                if (_ViewModel is not null)
                {
                    _ViewModel.PropertyChanged += ViewModel_PropertyChanged;
                }
            }
        }

        private void ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // An empty or null property name means that all properties changed, so every control
            // is reloaded.
            if (string.IsNullOrEmpty(e.PropertyName))
            {
                LoadAll();
                return;
            }
            switch (e.PropertyName)
            {
                case nameof(ViewModel.SelectedRideQuality):
                    LoadRideQuality();
                    break;
            }
        }

        private void cboRideQuality_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The combo index maps straight into RideQualityList because LoadAll adds the same
            // items in the same order.
            ViewModel.SelectedRideQuality = ViewModel.RideQualityList[cboRideQuality.SelectedIndex];
            // The view repaints here because the setter raises no SelectedRideQuality event.
            LoadRideQuality();
        }

        private void txtThreshold_TextChanged(object sender, EventArgs e)
        {
            // Runs on every keystroke; the model changes only once the text parses.
            ViewModel.ThresholdValue = txtThreshold.Text;
        }

        private void txtSegmentLength_TextChanged(object sender, EventArgs e)
        {
            ViewModel.SegmentLengthValue = txtSegmentLength.Text;
        }

        private void btnHistogram_Click(object sender, EventArgs e)
        {
            ViewModel.Histogram.Reset();
            // The dialog is WPF: where WPF cannot load (Mono), it is skipped.
            if (WpfHost.IsAvailable) ShowHistogramInputs();
        }

        private void ShowHistogramInputs()
        {
            var inputsWindow = new HistogramInputsV(ViewModel.Histogram);
            // Making the form's handle the owner of the WPF window keeps the dialog tied to and
            // above the WinForms form.
            var helper = new WindowInteropHelper(inputsWindow);
            helper.Owner = ParentForm.Handle;
            // Blocks until the dialog closes; a true DialogResult reaches the view model through
            // its Histogram handler.
            inputsWindow.ShowDialog();
        }

      //-------+---------+---------+---------+---------+---------+---------+---------+---------+---------+---------+

        public SamRideQualityInputsV()
        {
            InitializeComponent();
            AutoSizeHeight();
        }

        private void AutoSizeHeight()
        {
            // The bottom margin copies the gap to the right of the table. With the designer layout
            // at zero left offset, Right is 421 and the table ends at 6 + 409 = 415, so the margin
            // is 6; the height is 19 + 108 + 6 = 133.
            var rightMargin = Right - tblLayout.Right;
            Height = tblLayout.Bottom + rightMargin;
        }

        private void LoadAll()
        {
            if (ViewModel is null)
            {
                return;
            }
            // The flag stays set while the controls are filled, because setting the combo and text
            // boxes fires handlers that write back into the view model.
            ViewModel.IsLoading = true;

            grpInputs.Text = ViewModel.Title;
            lblRideQuality.Text = ViewModel.RideQualityName;
            cboRideQuality.Items.Clear();
            foreach (ListItem<string> item in ViewModel.RideQualityList)
            {
                cboRideQuality.Items.Add(item);
            }
            // Setting SelectedItem can fire SelectedIndexChanged, which assigns the same item
            // through the view model again and reruns LoadModel.
            cboRideQuality.SelectedItem = ViewModel.SelectedRideQuality;

            btnHistogram.Text = ViewModel.HistogramName;

            LoadRideQuality();
            ViewModel.IsLoading = false;
        }

        private void LoadRideQuality()
        {
            // Visibility is set before the text, and the height is fitted at the end after the
            // table has resized around the hidden rows.
            lblSegmentLength.Visible = ViewModel.SegmentVisible;
            txtSegmentLength.Visible = ViewModel.SegmentVisible;
            lblThreshold.Visible = ViewModel.ThresholdVisible;
            txtThreshold.Visible = ViewModel.ThresholdVisible;
            btnHistogram.Visible = ViewModel.HistogramVisible;

            lblSegmentLength.Text = ViewModel.SegmentLengthName;
            // Writing Text fires TextChanged, which sends the same string back into the view
            // model, where it is parsed again.
            txtSegmentLength.Text = ViewModel.SegmentLengthValue;
            lblThreshold.Text = ViewModel.ThresholdName;
            txtThreshold.Text = ViewModel.ThresholdValue;

            // The table grows and shrinks with its visible rows, so the control's height is fitted
            // again after each reload.
            AutoSizeHeight();
        }
    }
}
