/*
 * Describes one tab of the project's detail area: a fixed title, plus content and visibility that
 * raise change notifications when ProjectViewModel updates them.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.Windows;

namespace ZaldaTix.Clarity
{
    public class TabItemViewModel : ObservableObject
    {
        public string Title { get; }

        private object? _content;
        public object? Content
        {
            get => _content;
            // Only code in this assembly can replace the content.
            internal set
            {
                SetProperty(ref _content, value);
            }
        }

        private Visibility _visibility;
        public Visibility Visibility
        {
            get => _visibility;
            set
            {
                SetProperty(ref _visibility, value);
            }
        }

        public TabItemViewModel(string title)
        {
            Title = title;
        }
    }
}
