/*
 * Dialog window that binds to a HistogramInputsVM, mirrors the view model's DialogResult onto the
 * window, and detaches from the view model when it closes.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace ZaldaTix.Wpf;

public partial class HistogramInputsV : Window
{
    private readonly HistogramInputsVM _viewModel;

    public HistogramInputsV(HistogramInputsVM viewModel)
    {
        InitializeComponent();

        _viewModel = viewModel;
        DataContext = _viewModel;
        // The view model reports acceptance by raising DialogResult; this subscription carries it
        // to the window.
        _viewModel.PropertyChanged += ViewModelPropertyChanged;
        Closed += HistogramInputsV_Closed;
    }

    /// <summary>
    /// Clean up references to allow garbage collection.
    /// </summary>
    private void HistogramInputsV_Closed(object sender, EventArgs e)
    {
        // Unsubscribing stops the view model from holding a reference to the closed window.
        _viewModel.PropertyChanged -= ViewModelPropertyChanged;
        DataContext = null;
        Closed -= HistogramInputsV_Closed;
    }

    private void ViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        if (e.PropertyName == nameof(HistogramInputsVM.DialogResult))
        {
            // Setting the window's DialogResult ends the dialog with the view model's value.
            DialogResult = _viewModel.DialogResult;
        }
    }

    private void Cancel_Click(object sender, RoutedEventArgs e)
    {
        // Cancel closes without setting DialogResult.
        Close();
    }
}
