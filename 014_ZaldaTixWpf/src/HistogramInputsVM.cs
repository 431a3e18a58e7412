/*
 * Edits the lower bound, upper bound and class interval of a HistogramInputs model as text. Each
 * text setter parses its value to a float, using NaN for text that does not parse, marks the
 * inputs changed and re-queries AcceptCommand. CanAccept allows Accept only after an edit, when
 * all three parse, the interval is positive and lower is below upper. Accept writes the parsed
 * values into the model and sets DialogResult, which the view turns into the dialog's result.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Common;
using ZaldaTix.Languages;

namespace ZaldaTix.Wpf;

public sealed class HistogramInputsVM : ObservableObject
{
    private HistogramInputs Model { get; }

    private bool _dialogResult;

    private string _lowerValue;

    private string _upperValue;

    private string _intervalValue;

    /// <summary>
    /// Set by each value setter and cleared at the end of construction and by Reset, so the initial
    /// values alone never enable Accept.
    /// </summary>
    private bool IsChanged { get; set; }

    public string LowerLabel { get; set; }

    public string UpperLabel { get; set; }

    public string IntervalLabel { get; set; }

    public RelayCommand AcceptCommand { get; }

    public bool DialogResult
    {
        get => _dialogResult;
        set => SetProperty(ref _dialogResult, value);
    }

    public string LowerValue
    {
        get => _lowerValue;
        set
        {
            if (SetProperty(ref _lowerValue, value))
            {
                if (float.TryParse(_lowerValue, out var parsedValue))
                {
                    LowerValueParsed = parsedValue;
                }
                else
                {
                    // NaN marks unparseable text so that CanAccept can reject it.
                    LowerValueParsed = float.NaN;
                }

                IsChanged = true;
                // The null check covers the constructor, which assigns the values before
                // AcceptCommand exists.
                AcceptCommand?.NotifyCanExecuteChanged();
            }
        }
    }

    private float LowerValueParsed { get; set; }

    public string UpperValue
    {
        get => _upperValue;
        set
        {
            if (SetProperty(ref _upperValue, value))
            {
                if (float.TryParse(_upperValue, out var parsedValue))
                {
                    UpperValueParsed = parsedValue;
                }
                else
                {
                    UpperValueParsed = float.NaN;
                }

                IsChanged = true;
                AcceptCommand?.NotifyCanExecuteChanged();
            }
        }
    }

    private float UpperValueParsed { get; set; }

    public string IntervalValue
    {
        get => _intervalValue;
        set
        {
            if (SetProperty(ref _intervalValue, value))
            {
                if (float.TryParse(_intervalValue, out var parsedValue))
                {
                    IntervalValueParsed = parsedValue;
                }
                else
                {
                    IntervalValueParsed = float.NaN;
                }

                IsChanged = true;
                AcceptCommand?.NotifyCanExecuteChanged();
            }
        }
    }

    private float IntervalValueParsed { get; set; }

    public HistogramInputsVM(HistogramInputs model)
    {
        Model = model;

        if (Model.Interval.HasUnits)
        {
            IntervalLabel = string.Format("{0} ({1})", Strings.ClassInterval, Model.Interval.Unit);
        }
        else
        {
            IntervalLabel = Strings.ClassInterval;
        }

        if (Model.LowerBound.HasUnits)
        {
            LowerLabel = string.Format("{0} ({1})", Strings.LowerBound, Model.LowerBound.Unit);
        }
        else
        {
            LowerLabel = Strings.LowerBound;
        }

        if (Model.UpperBound.HasUnits)
        {
            UpperLabel = string.Format("{0} ({1})", Strings.UpperBound, Model.UpperBound.Unit);
        }
        else
        {
            UpperLabel = Strings.UpperBound;
        }

        // The initial assignments go through the setters so the parsed fields are filled;
        // IsChanged is reset right after.
        IntervalValue = Model.Interval.ToString();
        LowerValue = Model.LowerBound.ToString();
        UpperValue = Model.UpperBound.ToString();

        IsChanged = false;

        AcceptCommand = new RelayCommand(Accept, CanAccept);
    }

    public void Accept()
    {
        if (float.TryParse(IntervalValue, out float result))
        {
            Model.Interval.SetValue(result);
        }

        if (float.TryParse(LowerValue, out result))
        {
            Model.LowerBound.SetValue(result);
        }

        if (float.TryParse(UpperValue, out result))
        {
            Model.UpperBound.SetValue(result);
        }

        // An empty property name signals that every property may have changed.
        OnPropertyChanged("");
        DialogResult = true;
    }

    public bool CanAccept()
    {
        bool result = false;
        if (IsChanged)
        {
            result = !float.IsNaN(IntervalValueParsed)
                     && !float.IsNaN(LowerValueParsed)
                     && !float.IsNaN(UpperValueParsed);
        }

        if (result)
        {
            // Example: lower 10, upper 5 and interval 2 fail because lower is not below upper;
            // lower 0, upper 10 and interval 0 fail because the interval is not positive.
            result = IntervalValueParsed > 0.0f && LowerValueParsed < UpperValueParsed;
        }
        
        return result;
    }

    /// <summary>
    /// Clears the change flag and DialogResult; a DialogResult change raises PropertyChanged like
    /// any other.
    /// </summary>
    public void Reset()
    {
        IsChanged = false;
        DialogResult = false;
    }
}
