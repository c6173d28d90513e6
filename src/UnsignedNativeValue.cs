/*
 * Holds a UIntPtr under type code 11 and converts into it from a fixed set of integer, character
 * and enum value nodes. CopyFrom widens each source to uint or ulong and then converts that to
 * UIntPtr; any other type code throws. SetBoxedValue accepts only a boxed UIntPtr.
 */
using System;
using System.Runtime.CompilerServices;

internal sealed class UnsignedNativeValue : CloneableValue
{
    private UIntPtr value;

    public UnsignedNativeValue() : base(11) 
    {
    }

    public UIntPtr NativeValue()
    {
        return this.value;
    }

    public void SetNativeValue(UIntPtr value)
    {
        this.value = value;
    }

    public override CloneableValue Clone()
    {
        UnsignedNativeValue copy = new UnsignedNativeValue();
        copy.SetNativeValue(this.value);
        copy.hh(this.bdd());
        return copy;
    }

    [SpecialName]
    public override Object GetBoxedValue()
    {
        return this.NativeValue();
    }

    [SpecialName]
    public override void SetBoxedValue(Object value)
    {
        // The unboxing cast needs exactly a boxed UIntPtr; a boxed uint or ulong throws
        // InvalidCastException.
        this.SetNativeValue((UIntPtr)value);
    }

    public override CloneableValue CopyFrom(CloneableValue source)
    {
        // The hh/bdd value is copied before the type code is checked, so it changes even when the
        // copy then fails.
        this.hh(source.bdd());
        switch (source.hh())
        {
            case 11:
                this.SetNativeValue(((UnsignedNativeValue)source).NativeValue());
                break;
            case 10:
                this.SetNativeValue((UIntPtr)(uint)((UIntValueNode)source).ii());
                break;
            case 21:
                // Sources routed through ulong can exceed 32 bits; in a 32-bit process, converting
                // such a value to UIntPtr throws OverflowException.
                this.SetNativeValue((UIntPtr)(ulong)((ULongValueNode)source).auc());
                break;
            case 0:
                this.SetNativeValue((UIntPtr)(uint)((ByteValueNode)source).auf());
                break;
            case 19:
                this.SetNativeValue((UIntPtr)(uint)((ShortValueNode)source).iw());
                break;
            case 7:
                this.SetNativeValue((UIntPtr)(ulong)((IntValueNode)source).iq());
                break;
            case 16:
                this.SetNativeValue((UIntPtr)((UnsignedLongValue)source).Value());
                break;
            case 14:
                this.SetNativeValue((UIntPtr)(uint)((CharValueNode)source).aza());
                break;
            case 26:
                this.SetNativeValue((UIntPtr)(ulong)((fa)source).atr());
                break;
            case 23:
                // The enum's underlying value goes through Convert.ToUInt64, so a negative
                // underlying value throws OverflowException.
                this.SetNativeValue(new UIntPtr(System.Convert.ToUInt64(((EnumValueHolder)source).EnumValue())));
                break;
            case 18:
                this.SetNativeValue((UIntPtr)(ulong)((eh)source).app());
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return this;
    }
}
