/*
 * A list entry that pairs display text with a value of type T fixed in the constructor, plus
 * checked and selected flags. Text, Checked and IsSelected go through the SetProperty helper of
 * ObservableObject, while Group is a plain property. Items sort by Text, ignoring case.
 */
using System;

namespace LORDATIX.UI.Win
{
   public class CheckedListItem<T> : ObservableObject, IComparable
   {
      #region Protected Fields

      private string mText = "";

      private bool mChecked;

      private bool mIsSelected;

      #endregion

      #region Public Properties

      public T Value { get; }

      public string Text { get { return mText; } set { SetProperty(ref mText, value); } }

      public bool Checked { get { return mChecked; } set { SetProperty(ref mChecked, value); } }

      public bool IsSelected { get { return mIsSelected; } set { SetProperty(ref mIsSelected, value); } }

      public string Group { get; set; } = "";

      #endregion

      #region Public Methods

      public CheckedListItem(string asText, T aoValue)
      {
         Text = asText;
         Value = aoValue;
      }

      public override string ToString()
      {
         return Text;
      }

      /// <summary>
      /// Null sorts before any item, and an object of another type throws ArgumentException.
      /// </summary>
      public int CompareTo(object obj)
      {
         if (obj == null) return 1;
         CheckedListItem<T> loItem = obj as CheckedListItem<T>;
         if (loItem != null) return string.Compare(Text, loItem.Text, StringComparison.OrdinalIgnoreCase);
         throw new ArgumentException("Object is wrong type.");
      }

      #endregion
   }
}
