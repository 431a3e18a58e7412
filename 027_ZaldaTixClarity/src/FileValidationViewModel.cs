namespace ZaldaTix.Clarity
{
    /// <summary>
    /// The structure-validation messages of the shown scan, one per line, for the Validation tab.
    /// </summary>
    public class FileValidationViewModel
    {
        public string Text { get; }

        public FileValidationViewModel(string text)
        {
            Text = text;
        }
    }
}
