namespace System.Runtime.CompilerServices
{
#pragma warning disable CS8618, CS8625 // Non-nullable / must contain a non-null value when exiting constructor
  using System;

  /// <summary>Indicates that the compiler can statically analyze usage for warnings associated with null-state analysis.</summary>
  [AttributeUsage( AttributeTargets.Class
                 | AttributeTargets.Property
                 | AttributeTargets.Field
                 | AttributeTargets.Event
                 | AttributeTargets.Parameter
                 | AttributeTargets.ReturnValue
                 | AttributeTargets.GenericParameter, 
                 AllowMultiple = false, 
                 Inherited = false )]
  internal sealed partial class NullableAttribute : Attribute
  {
    public NullableAttribute( byte a )
    {
      // A single flag is wrapped in a one-element array, so both constructors leave NullableFlags
      // holding an array.
      NullableFlags = new byte[] { a };
    }
    public NullableAttribute( byte[] a )
    {
      // Stores the caller's array reference itself, so later changes to that array show through
      // NullableFlags.
      NullableFlags = a;
    }
  }
  /// <summary>Indicates that the compiler can statically analyze usage for warnings associated with null-state analysis.</summary>
  [AttributeUsage( AttributeTargets.Class
                 | AttributeTargets.Struct
                 | AttributeTargets.Method
                 | AttributeTargets.Interface
                 | AttributeTargets.Delegate, 
                 AllowMultiple = false, 
                 Inherited = false )]
  internal sealed partial class NullableContextAttribute : Attribute 
  {
    /// <summary>
    /// Stores the one byte it receives as the context-wide flag.
    /// </summary>
    public NullableContextAttribute( byte a )
    {
      Flag = a;
    }
  }
#pragma warning restore CS8618, CS8625
}
