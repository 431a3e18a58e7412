/*
 * A checked-list item for WPF lists that adds a Visibility property and exposes its value as its
 * IKey key.
 */
using System.Windows;
using LORDATIX.Collections;

namespace LORDATIX.UI.Win
{
   public sealed class CheckableItemWPF<T> : CheckedListItem<T>, IKey<T>
   {
      private Visibility mVisibility;
      public Visibility Visibility { get { return mVisibility; } set { SetProperty(ref mVisibility, value); } }

      public T Key { get { return Value; } }

      public CheckableItemWPF(string asText, T aoValue) : base(asText, aoValue)
      {
      }
   }
}
