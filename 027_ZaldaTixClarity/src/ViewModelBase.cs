/*
 * Base for the app's view models, adding validation support and two static validators that
 * CustomValidation attributes can name. Each validator accepts any text that parses in the current
 * culture and otherwise reports "Not a number".
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace ZaldaTix.Clarity
{
    public class ViewModelBase : ObservableValidator
    {
        public static ValidationResult ValidateDouble(string value, ValidationContext _1)
        {
            if (double.TryParse(value, out _))
            {
                return ValidationResult.Success!;
            }
            return new ValidationResult("Not a number");
        }

        public static ValidationResult ValidateSingle(string value, ValidationContext _1)
        {
            if (float.TryParse(value, out _))
            {
                return ValidationResult.Success!;
            }
            return new ValidationResult("Not a number");
        }
    }
}
