/*
 * Abstract base for values that have no boxed form: it passes its type code to the base class, and
 * any get or set of the boxed value throws InvalidOperationException.
 */
using System;
using System.Runtime.CompilerServices;

internal abstract class UnsupportedValue : CloneableValue
{
    public UnsupportedValue(int typeCode) : base(typeCode) 
    {
    }

    [SpecialName]
    public override Object GetBoxedValue()
    {
        throw new InvalidOperationException();
    }

    [SpecialName]
    public override void SetBoxedValue(Object value)
    {
        throw new InvalidOperationException();
    }
}
