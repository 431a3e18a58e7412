/*
 * This is an empty, sealed, internal attribute class with no members or usage settings.
 */
namespace Microsoft.CodeAnalysis
{
  internal sealed class EmbeddedAttribute : System.Attribute
  {

  }
}
