/*
 * A Freezable wrapper with a single Data dependency property. Because it is a Freezable, it can
 * sit in resources and still take bindings.
 */
using System.Windows;

namespace LORDATIX.UI.Win
{
   public sealed class BindingProxy : Freezable
   {
      public static readonly DependencyProperty DataProperty = DependencyProperty.Register("Data", typeof(object), typeof(BindingProxy));

      public object Data
      {
         get { return GetValue(DataProperty); }
         set { SetValue(DataProperty, value); }
      }

      /// <summary>
      /// Freezable clones through this factory, which returns a new, empty proxy.
      /// </summary>
      protected override Freezable CreateInstanceCore()
      {
         return new BindingProxy();
      }
   }
}
