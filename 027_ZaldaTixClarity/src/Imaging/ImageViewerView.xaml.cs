/*
 * Code-behind for a Telerik image editor bound to an ImageViewerViewModel through its DataContext.
 * It runs the view model's active tool and copies the editor's actual scale factor back to the
 * view model. It re-raises scale and scroll changes as its own events. Double-click, mouse wheel
 * and the numeric keypad plus and minus keys call ZoomIn and ZoomOut on the view model. Work that
 * needs the editor's layout to be current goes through the dispatcher at ContextIdle. Tool commits
 * are always cancelled, so tools only show or measure and never change the image.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using Telerik.Windows.Controls;
using Telerik.Windows.Imaging.Tools;
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity.Imaging
{
  /// <summary>
  /// Interaction logic for ImageViewerView.xaml
  /// </summary>
  public partial class ImageViewerView : UserControl
  {
    /// <summary>
    /// Keeps the last DataContext as the typed view model, so its PropertyChanged handler can be
    /// removed when the DataContext is replaced.
    /// </summary>
    private ImageViewerViewModel ViewModel { get; set; }

    /// <summary>
    /// Read from the editor's template in RadImageEditor_Loaded and null before that, which is why
    /// the scroll methods check it.
    /// </summary>
    private ScrollViewer ScrollViewer { get; set; }

    private Grid ImageGrid { get; set; }

    public event EventHandler<ScaleFactorChangedEventArgs> ScaleFactorChanged;
    public event EventHandler<ScrollChangedEventArgs> ScrollChanged;

    public ImageViewerView()
    {
      InitializeComponent();

      DataContextChanged += ImageViewerView_DataContextChanged;
      // The empty container takes the editor's tool settings, so no settings panel is shown while
      // a tool runs.
      imageEditor.ToolSettingsContainer = new EmptyImageToolSettingsContainer();
    }

    private void ImageViewerView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
      if (ViewModel is not null)
        ViewModel.PropertyChanged -= ViewModel_PropertyChanged;

      // This is an explicit cast, so a non-null DataContext of any other type throws
      // InvalidCastException.
      ViewModel = (ImageViewerViewModel)DataContext;

      if (ViewModel is not null)
        ViewModel.PropertyChanged += ViewModel_PropertyChanged;
    }

    private void ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      switch (e.PropertyName)
      {
        case nameof(ImageViewerViewModel.Image):
          // Deferred to ContextIdle so the editor has handled the new image before its scale
          // factor is read and the tool is run again.
          App.Current.Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(ImageLoaded));
          break;
        case nameof(ImageViewerViewModel.ActiveTool):
          RefreshActiveTool();
          break;
      }
    }

    private void RadImageEditor_Loaded(object sender, RoutedEventArgs e)
    {
      var control = (Control)sender;
      // Looks up the named part in the editor's control template.
      ScrollViewer = (ScrollViewer)control.Template.FindName("ScrollViewer", control);
      ScrollViewer.ScrollChanged += ScrollViewer_ScrollChanged;

      var view = (Grid)control.Template.FindName("ImageView", control);
      if (view is not null)
      {
        ImageGrid = view.ChildrenOfType<Grid>().First();
        // The binding has no source, so it resolves ImageBackgroundBrush against the inherited
        // DataContext.
        ImageGrid.SetBinding(Grid.BackgroundProperty, new System.Windows.Data.Binding(nameof(ImageViewerViewModel.ImageBackgroundBrush)));
      }
    }

    private void ScrollViewer_ScrollChanged(object sender, ScrollChangedEventArgs e)
    {
      ScrollChanged?.Invoke(this, e);
    }

    private void RadImageEditor_MouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
      if (e.ChangedButton != MouseButton.Left)
        return;

      // The view model zooms first. The scroll is queued at ContextIdle, so it runs against the
      // zoomed layout.
      ViewModel.ZoomIn();

      // Scroll to mouse position
      if (ScrollViewer is not null)
      {
        var mousePosition = e.GetPosition(ScrollViewer);
        App.Current.Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(() => ScrollToPosition(mousePosition)));
      }
    }

    /// <summary>
    /// Moves the viewport so the given point, in viewport coordinates, lands in its centre. With
    /// ViewportWidth 800, X 600 and HorizontalOffset 100, xOffset is 200 and the new offset is 300.
    /// </summary>
    private void ScrollToPosition(Point position)
    {
      if (ScrollViewer is null)
        return;

      var xOffset = position.X - (ScrollViewer.ViewportWidth / 2);
      var horizontalOffset = ScrollViewer.HorizontalOffset + xOffset;
      ScrollViewer.ScrollToHorizontalOffset(horizontalOffset);

      var yOffset = position.Y - (ScrollViewer.ViewportHeight / 2);
      var verticalOffset = ScrollViewer.VerticalOffset + yOffset;
      ScrollViewer.ScrollToVerticalOffset(verticalOffset);
    }

    private void ImageEditor_ToolCommitting(object sender, ToolCommittingEventArgs e)
    {
      // Every commit is cancelled, so an executing tool never applies its result to the image.
      e.Cancel = true;
    }

    private void ImageEditor_SizeChanged(object sender, SizeChangedEventArgs e)
    {
      UpdateViewModelActualScaleFactor();
    }

    private void ImageEditor_ScaleFactorChanged(object sender, EventArgs e)
    {
      UpdateViewModelActualScaleFactor();
      // Listeners receive the editor's ScaleFactor, while the view model receives
      // ActualScaleFactor.
      ScaleFactorChanged?.Invoke(this, new ScaleFactorChangedEventArgs(imageEditor.ScaleFactor));
    }

    private void ImageLoaded()
    {
      UpdateViewModelActualScaleFactor();
      RefreshActiveTool();
    }

    private void RefreshActiveTool()
    {
      // Must reset tool settings to fully deselect previous tool.
      if (imageEditor.ExecutingTool is not null)
        imageEditor.ResetToolSettings();

      // With no active tool, any running tool is cancelled.
      if (ViewModel?.ActiveTool is not null)
        imageEditor.ExecuteTool(ViewModel.ActiveTool.Tool);
      else
        imageEditor.CancelExecuteTool();
    }

    /// <summary>
    /// Does nothing before the template's ScrollViewer has been found.
    /// </summary>
    public void ScrollToHorizontalOffset(double offset)
    {
      ScrollViewer?.ScrollToHorizontalOffset(offset);
    }

    public void ScrollToVerticalOffset(double offset)
    {
      ScrollViewer?.ScrollToVerticalOffset(offset);
    }

    private void UpdateViewModelActualScaleFactor()
    {
      if (ViewModel is not null)
        ViewModel.ActualScaleFactor = imageEditor.ActualScaleFactor;
    }

    private void ImageEditor_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
      // Marking the event handled keeps the editor from acting on the wheel itself. A negative
      // delta zooms out, while zero or a positive delta zooms in.
      e.Handled = true;

      if (e.Delta < 0)
        ViewModel.ZoomOut();
      else
        ViewModel.ZoomIn();
    }

    private void ImageEditor_KeyDown(object sender, KeyEventArgs e)
    {
      switch(e.Key)
      {
        // Only the numeric keypad keys match here. All other keys fall through.
        case Key.Add:
          ViewModel.ZoomIn();
          break;
        case Key.Subtract:
          ViewModel.ZoomOut();
          break;
      }
    }
  }
}
