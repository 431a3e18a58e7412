namespace ZaldaTix.Wpf.Charts;

/// <summary>
/// Derives the data width and height per page from the data extent and a page count chosen by the
/// user.
/// </summary>
public class PrintByPageCountModel : PrintStrategyModel
{
    public override double DataHeight
    {
        get => base.DataHeight;
        set
        {
            base.DataHeight = value;
            CalculateVertical();
        }
    }

    public override double DataWidth
    {
        get => base.DataWidth;
        set
        {
            base.DataWidth = value;
            CalculateHorizontal();
        }
    }

    public override int HorizontalPageCount
    {
        get => base.HorizontalPageCount;
        set
        {
            base.HorizontalPageCount = value;
            CalculateHorizontal();
        }
    }

    public override int VerticalPageCount
    {
        get => base.VerticalPageCount;
        set
        {
            base.VerticalPageCount = value;
            CalculateVertical();
        }
    }

    /// <summary>
    /// Recalculates the width per page base on the horizontal width and the horizontal page count.
    /// </summary>
    private void CalculateHorizontal()
    {
        // A page count of zero gives Infinity, or NaN when the width is also zero, because the
        // division is done in floating point.
        DataWidthPerPage = DataWidth / HorizontalPageCount;
    }

    /// <summary>
    /// Recalculates the height per page base on the vertical height and the vertical page count.
    /// </summary>
    private void CalculateVertical()
    {
        // For example, a height of 300 over 3 vertical pages gives 100 per page.
        DataHeightPerPage = DataHeight / VerticalPageCount;
    }
}
