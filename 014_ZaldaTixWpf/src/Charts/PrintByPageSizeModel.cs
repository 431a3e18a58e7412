namespace ZaldaTix.Wpf.Charts;

/// <summary>
/// Derives the page counts from the data extent and a size per page chosen by the user.
/// </summary>
public class PrintByPageSizeModel : PrintStrategyModel
{
    public override double DataHeight
    {
        get => base.DataHeight;
        set
        {
            base.DataHeight = value;
            // The first extent set with no page size yet makes one page span the whole extent.
            if (DataHeightPerPage == 0)
            {
                DataHeightPerPage = value;
            }
            else
            {
                CalculateVertical();
            }
        }
    }

    public override double DataWidth
    {
        get => base.DataWidth;
        set
        {
            base.DataWidth = value;
            if (DataWidthPerPage == 0)
            {
                DataWidthPerPage = value;
            }
            else
            {
                CalculateHorizontal();
            }
        }
    }

    public override double DataHeightPerPage
    {
        get => base.DataHeightPerPage;
        set
        {
            base.DataHeightPerPage = value;
            CalculateVertical();
        }
    }

    public override double DataWidthPerPage
    {
        get => base.DataWidthPerPage;
        set
        {
            base.DataWidthPerPage = value;
            CalculateHorizontal();
        }
    }

    /// <summary>
    /// Recalculates the page count base on the horizontal width and the width per page.
    /// </summary>
    private void CalculateHorizontal()
    {
        if (DataWidthPerPage > 0)
        {
            // The count is rounded up, so a width of 250 at 100 per page gives 3
            // pages and the rest falls on the last one.
            HorizontalPageCount = (int)System.Math.Ceiling(DataWidth / DataWidthPerPage);
        }
        else
        {
            // A per-page size of zero or less yields zero pages instead of dividing by it.
            HorizontalPageCount = 0;
        }
    }

    /// <summary>
    /// Recalculates the page count base on the vertical height and the height per page.
    /// </summary>
    private void CalculateVertical()
    {
        if (DataHeightPerPage > 0)
        {
            VerticalPageCount = (int)System.Math.Ceiling(DataHeight / DataHeightPerPage);
        }
        else
        {
            VerticalPageCount = 0;
        }
    }
}
