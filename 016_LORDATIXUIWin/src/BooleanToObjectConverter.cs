using System;
using System.Globalization;
using System.Windows.Data;

namespace LORDATIX.UI.Win
{
   public sealed class BooleanToObjectConverter : BaseConverter, IValueConverter
   {
      public object TrueValue { get; set; }
      public object FalseValue { get; set; }

      /// <summary>
      /// Only a true bool yields TrueValue; null, false and any non-bool input all yield
      /// FalseValue.
      /// </summary>
      public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
      {
         bool lbValue = false;

         if (value is bool) lbValue = System.Convert.ToBoolean(value, culture);
         else if (value is bool?)
         {
            bool? lbNullable = (bool?)value;
            lbValue = (lbNullable.HasValue && lbNullable.Value);
         }
         
         if (!lbValue) return FalseValue;
         return TrueValue;
      }

      public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
      {
         // TrueValue is checked first, so when both values are equal the result is true; a value
         // matching neither gives null.
         if (IsEqual(value, TrueValue)) return true;
         if (IsEqual(value, FalseValue)) return false;
         return null;
      }

      /// <summary>
      /// Determines if the two parameters' values are equal (i.e. equal to referencing the same object instance) or comparing the two using IComparable
      /// </summary>
      /// <param name="x"></param>
      /// <param name="y"></param>
      /// <returns></returns>
      private static bool IsEqual(object x, object y)
      {
         // Uses IComparable to determine equality if the first value is IComparable
         if (Object.Equals(x, y)) return true;
         // After Equals fails, an IComparable first value still matches when CompareTo reports
         // zero.
         if (!(x is IComparable lvComparisonValue)) return false;
         return (lvComparisonValue.CompareTo(y) == 0);
      }
   }
}
