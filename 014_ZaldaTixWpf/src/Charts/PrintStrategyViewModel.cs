/*
 * Base for the print strategy view models: derived classes turn user text into values, set
 * PageCount and IsValid through the protected setters, and copy values into the shared Model in
 * UpdateModel. Notifications from IsValid let the setup dialog enable its accept command.
 */
using System.ComponentModel.DataAnnotations;
using System.Windows;

namespace ZaldaTix.Wpf.Charts
{
    public abstract class PrintStrategyViewModel : ViewModelBase
    {
        private bool _isValid;
        private int _pageCount;

        // Required by derived classes
        public abstract string HorizontalText { get; set; }
        
        // Required by derived classes
        public abstract string VerticalText { get; set; }
        
        // Required by derived classes
        public abstract void UpdateModel();

        public bool IsValid
        {
            get { return _isValid; }
            protected set { SetProperty(ref _isValid, value); }
        } 

        /// <summary>
        /// Plain auto-properties set by the setup view model; they raise no change notification.
        /// </summary>
        public string HorizontalCaption { get; set; }

        public string VerticalCaption { get; set; }

        public PrintStrategyModel Model { get; }

        public int PageCount
        {
            get { return _pageCount; }
            protected set { SetProperty(ref _pageCount, value); }
        }

        protected PrintStrategyViewModel(PrintStrategyModel model)
        {
            Model = model;
        }
    }
}
