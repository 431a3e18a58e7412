/*
 * Parses a highway reference string: digits and dots form one number, capital letters give the
 * suffix, and a plus sign sets Forward. Int holds the hundreds, Dec the remainder, and
 * BeginningReference rebuilds the number with Dec signed by direction.
 */
namespace FenveDor
{
using System;
using System.Xml.Serialization;
using System.Text.RegularExpressions;
/// <summary>
/// Structure to hold highway reference locations and to convert them to distance.
/// </summary>
[Serializable]
public class TexasRef
{
    public int Int;
    public double Dec;
    public char Sufix = ' ';
    public bool Forward = true;
    public TexasRef()
    {
    }
    public TexasRef(string s)
    {
        double value = 0.0;
        // Example: "0012+34.5" gives 1234.5, so Int 12, Dec 34.5 and BeginningReference 1234.5;
        // with "-" instead it is 1165.5. An unparseable number leaves 0.
        double.TryParse(Regex.Replace(s, "[^0-9^.]", string.Empty), out value);
        string sufix = Regex.Replace(s, "[^A-Z]", string.Empty);
        string forward = Regex.Replace(s, "[^+^-]", string.Empty);
        Int = (int)(value / 100.0);
        Dec = value % 100.0;
        Sufix = sufix.Length > 0 ? sufix[0] : ' ';
        Forward = forward.Contains("+");
    }
    public string IntString => $"{Int,4:0000}";
    public string SufString => Sufix.ToString();
    public string DirString => (Forward ? "+" : "-");
    public string DecString => $"{Dec,6:00.000}";
    public string Formated => $"{Int,4:0000}{Sufix}{(Forward ? "+" : "-")}{Dec,3:00.000}";
    public double BeginningReference => Int * 100 + ((Forward) ? Dec : -(Dec));
}
}
