/*
 * Base view model with validation support, plus static validators used by CustomValidation
 * attributes, such as the ones on PrintByPageCountViewModel.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.Wpf;

/// <summary>
/// Serves as a base class for view models
/// </summary>
public class ViewModelBase : ObservableValidator
{
    public static ValidationResult ValidateDouble(string value, ValidationContext _1)
    {
        // Parsing uses the current culture; "12.5" passes here but fails ValidateInt32.
        if (double.TryParse(value, out _))
        {
            return ValidationResult.Success;
        }

        // Failure returns a result with the message "Not a number", which the validation system
        // reports as an error.
        return new ValidationResult("Not a number");
    }

    [SuppressMessage("Performance", "CA1822:Mark members as static")]
    public static ValidationResult ValidateInt32(string value, ValidationContext _1)
    {
        if (int.TryParse(value, out _))
        {
            return ValidationResult.Success;
        }

        return new ValidationResult("Not a number");
    }
}
