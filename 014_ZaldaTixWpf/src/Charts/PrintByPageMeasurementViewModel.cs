namespace ZaldaTix.Wpf.Charts;

/// <summary>
/// Adds no members of its own; all print-layout state and behaviour come from the base class.
/// </summary>
public class PrintByPageMeasurementViewModel : PrintStrategyViewModel
{
    /// <summary>
    /// Initializes a new instance of the <see cref="PrintByPageMeasurementViewModel"/> class.
    /// </summary>
    /// <param name="model">The model to initialize from.</param>
    public PrintByPageMeasurementViewModel(PrintStrategyModel model) : base(model)
    {
    }
}
