using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System;

namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// Represents a ViewModel that facilitates printing a chart by page size
    /// </summary>
    public class PrintByPageSizeViewModel : PrintStrategyViewModel
    {
        private string _horizontalText;
        private string _verticalText;
        private double _horizontalValue;
        private double _verticalValue;

        /// <summary>
        /// The text that represents the horizontal page size
        /// </summary>
        [CustomValidation(typeof(ViewModelBase), "ValidateDouble")]
        public override string HorizontalText
        {
            get { return _horizontalText; }
            set
            {
                // SetProperty with validation on runs the ValidateDouble rule, so HasErrors
                // reflects the new text before Validate runs below.
                if (SetProperty(ref _horizontalText, value, true))
                {
                    // When printing per page size, the text the user enters is the data height/width per page.
                    // If the user's input can be parsed successfully, the data height/width per page will be updated
                    // AND the data height/width will be automatically calculated based on the page count.
                    if (Double.TryParse(value, out double result))
                    {
                        HorizontalValue = result;
                    }
                }

                // Runs even when the text is unchanged, so IsValid follows a validation error that
                // SetProperty just raised or cleared.
                Validate();
            }
        }

        /// <summary>
        /// The double representing the horizontal page size
        /// </summary>
        public double HorizontalValue
        {
            get { return _horizontalValue; }
            set
            {
                // Order matters: Validate sets IsValid, which CalculateTotalPages reads, so the
                // count must come second.
                _horizontalValue = value;
                Validate();
                CalculateTotalPages();
            }
        }

        /// <summary>
        /// The text that represents the vertical page size
        /// </summary>
        [CustomValidation(typeof(ViewModelBase), "ValidateDouble")]
        public override string VerticalText
        {
            get { return _verticalText; }
            set
            {
                if (SetProperty(ref _verticalText, value, true))
                {
                    // When printing per page size, the text the user enters is the data height/width per page.
                    // If the user's input can be parsed successfully, the data height/width per page will be updated
                    // AND the data height/width will be automatically calculated based on the page count.
                    if (Double.TryParse(value, out double result))
                    {
                        VerticalValue = result;
                    }
                }

                Validate();
            }
        }

        /// <summary>
        /// The double representing the vertical page size
        /// </summary>
        public double VerticalValue
        {
            get { return _verticalValue; }
            set
            {
                _verticalValue = value;
                Validate();
                CalculateTotalPages();
            }
        }

        /// <summary>
        /// Creates a new instance of PrintByPageSizeViewModel
        /// </summary>
        /// <param name="model">The model used by this View Model</param>
        public PrintByPageSizeViewModel(PrintStrategyModel model) : base(model)
        {
            // Values are set before the texts, so the numbers are already in place when the text
            // setters validate; Double.TryParse and ToString both use the current culture, so the
            // text round-trips.
            HorizontalValue = model.DataWidthPerPage;
            VerticalValue = model.DataHeightPerPage;
            HorizontalText = HorizontalValue.ToString(CultureInfo.CurrentCulture);
            VerticalText = VerticalValue.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Determines the total page count based on the values provided by the user.
        /// </summary>
        void CalculateTotalPages()
        {
            if (IsValid)
            {
                // Each axis rounds up separately, so a partial page still counts. For example, a
                // width of 100 at 30 per page gives 4 and a height of 50 at 50 per page gives 1,
                // for 4 pages.
                PageCount = (int)Math.Ceiling(Model.DataWidth / HorizontalValue) * (int)Math.Ceiling(Model.DataHeight / VerticalValue);
            }
            else
            {
                // Zero marks an invalid entry; the division above is only reached once both values
                // are above zero.
                PageCount = 0;
            }
        }

        /// <summary>
        /// Updates the model with the horizontal/vertical print information.
        /// </summary>
        public override void UpdateModel()
        {
            Model.DataHeightPerPage = VerticalValue;
            Model.DataWidthPerPage = HorizontalValue;
        }

        /// <summary>
        /// Determines if the ViewModel is in a valid state
        /// </summary>
        void Validate()
        {
            // Validation errors from the text come first; a positive value is only checked once
            // the text itself is valid.
            var isValid = !HasErrors;

            if (isValid)
            {
                isValid = HorizontalValue > 0;
            }

            if (isValid)
            {
                isValid = VerticalValue > 0;
            }

            IsValid = isValid;
        }
    }
}
