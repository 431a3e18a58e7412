/*
 * Derived converters serve as XAML markup extensions that return their own instance.
 */
using System;
using System.Windows.Markup;

namespace LORDATIX.UI.Win
{
   public abstract class BaseConverter : MarkupExtension
   {
      public override object ProvideValue(IServiceProvider serviceProvider)
      {
         return this;
      }
   }
}
