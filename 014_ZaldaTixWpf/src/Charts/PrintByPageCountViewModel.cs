using System.ComponentModel.DataAnnotations;
using System.Globalization;

namespace ZaldaTix.Wpf.Charts;

/// <summary>
/// Provides data for the print strategy option that allows specifying the number of pages desired.
/// </summary>
public class PrintByPageCountViewModel : PrintStrategyViewModel
{
    private string _horizontalText;

    private int _horizontalValue;

    private int _verticalValue;

    private string _verticalText;

    /// <summary>
    /// Initializes a new instance of the <see cref="PrintByPageCountViewModel"/> class.
    /// </summary>
    /// <param name="model">The underlying model for this data object.</param>
    public PrintByPageCountViewModel(PrintStrategyModel model)
        : base(model)
    {
        // Setting the values validates them and works out the page count before the text fields
        // are filled in.
        HorizontalValue = Model.HorizontalPageCount;
        HorizontalText = HorizontalValue.ToString(CultureInfo.CurrentCulture);

        VerticalValue = Model.VerticalPageCount;
        VerticalText = VerticalValue.ToString(CultureInfo.CurrentCulture);
    }

    /// <summary>
    /// Gets or sets the string value of the HorizontalValue.
    /// </summary>
    /// <remarks>
    /// Since this property is validated, the UpdateSource trigger doesn't work properly unless this backing
    /// string is used.  Then the regular data binding can still use the UpdateSource trigger to get the
    /// validation correct.
    /// </remarks>
    [CustomValidation(typeof(ViewModelBase), nameof(ValidateInt32))]
    public override string HorizontalText
    {
        get => _horizontalText;
        set
        {
            // The final true validates the text through its CustomValidation attribute, so
            // HasErrors is current before Validate runs.
            if (SetProperty(ref _horizontalText, value, true))
            {
                if (int.TryParse(value, out int newHorizontal))
                {
                    // Text that does not parse leaves the last good number in place, and HasErrors
                    // makes the state invalid instead.
                    HorizontalValue = newHorizontal;
                }
            }

            Validate();
        }
    }

    /// <summary>
    /// Gets or sets the value of the HorizontalValue.
    /// </summary>
    /// <remarks>
    /// Has a trigger of PropertyChanged.  The validation works fine with the normal casting to an integer now that this property has the PropertyChanged trigger.
    /// </remarks>
    public int HorizontalValue
    {
        get => _horizontalValue;
        set
        {
            // Assigned without change notification; the page count and validity are recalculated
            // on every set.
            _horizontalValue = value;
            Validate();
            CalculateTotalPages();
        }
    }

    /// <summary>
    /// Gets or sets the value of the VerticalValue.
    /// </summary>
    /// <remarks>
    /// Has a trigger of PropertyChanged.  The validation works fine with the normal casting to an integer now that this property has the PropertyChanged trigger.
    /// </remarks>
    public int VerticalValue
    {
        get => _verticalValue;
        set
        {
            _verticalValue = value;
            Validate();
            CalculateTotalPages();
        }
    }

    /// <summary>
    /// Gets or sets the string value of the VerticalValue.
    /// </summary>
    /// <remarks>
    /// Since this property is validated, the UpdateSource trigger doesn't work properly unless this backing
    /// string is used.  Then the regular data binding can still use the UpdateSource trigger to get the
    /// validation correct.
    /// </remarks>
    [CustomValidation(typeof(ViewModelBase), nameof(ValidateInt32))]
    public override string VerticalText
    {
        get => _verticalText;
        set
        {
            if (SetProperty(ref _verticalText, value, true))
            {
                if (int.TryParse(value, out int newVertical))
                {
                    VerticalValue = newVertical;
                }
            }

            Validate();
        }
    }

    /// <summary>
    /// Recalculates the total pages if the data is valid.
    /// </summary>
    private void CalculateTotalPages()
    {
        if (IsValid)
        {
            // For example, 3 across by 2 down gives 6 pages. An invalid state reports 0.
            PageCount = HorizontalValue * VerticalValue;
        }
        else
        {
            PageCount = 0;
        }
    }

    private void Validate()
    {
        bool value = !HasErrors;
        if (value)
        {
            // Both counts must be at least 1 and there must be no validation errors.
            value = HorizontalValue > 0;
        }

        if (value)
        {
            value = VerticalValue > 0;
        }

        IsValid = value;
    }

    /// <summary>
    /// Updates the model object using the current values.
    /// </summary>
    public override void UpdateModel()
    {
        // Only the numbers are copied to the model, even when IsValid is false.
        Model.HorizontalPageCount = HorizontalValue;
        Model.VerticalPageCount = VerticalValue;
    }
}
