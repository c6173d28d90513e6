/*
 * Holds a UInt64 under type code 16 and converts into it from boxed objects and from many other
 * value node types. Signed integers and floating-point values are converted with explicit casts,
 * while every other boxed type goes through Convert.ToUInt64. CopyFrom selects a conversion by the
 * source's type code and throws for any code it does not list.
 */
using System;
using System.Runtime.CompilerServices;

internal sealed class UnsignedLongValue : CloneableValue
{
    private UInt64 value;

    public UnsignedLongValue() : base(16) 
    {
    }

    public UInt64 Value()
    {
        return this.value;
    }

    public void SetValue(UInt64 value)
    {
        this.value = value;
    }

    [SpecialName]
    public override Object GetBoxedValue()
    {
        return this.Value();
    }

    [SpecialName]
    public override void SetBoxedValue(Object value)
    {
        // Int16, Int32 and Int64 are cast directly, so negatives wrap: boxed Int32 -1 becomes
        // 18446744073709551615. Types that are not listed go through Convert.ToUInt64, which
        // throws OverflowException for negatives, so a boxed SByte -1 throws instead.
        if (value is Int16)
        {
            this.SetValue((UInt64)(Int16)value);
            return;
        }
        if (value is Int32)
        {
            this.SetValue((UInt64)(Int32)value);
            return;
        }
        if (value is Int64)
        {
            this.SetValue((UInt64)(Int64)value);
            return;
        }
        // Single and Double are cast directly, which drops the fractional part: 3.9 becomes 3.
        if (value is Single)
        {
            this.SetValue((UInt64)(Single)value);
            return;
        }
        if (value is Double)
        {
            this.SetValue((UInt64)(Double)value);
            return;
        }
        this.SetValue(Convert.ToUInt64(value));
    }

    public override CloneableValue Clone()
    {
        UnsignedLongValue copy = new UnsignedLongValue();
        copy.SetValue(this.value);
        copy.hh(this.bdd());
        return copy;
    }

    public override CloneableValue CopyFrom(CloneableValue source)
    {
        // Copies the hh/bdd value before dispatching, so it is already overwritten when an unknown
        // code throws.
        this.hh(source.bdd());
        switch (source.hh())
        {
            case 5:
                // This value passes through Convert.ToByte first, so it must fit in 0 to 255
                // before it is widened.
                this.SetValue(System.Convert.ToByte(((dk)source).akx()));
                break;
            case 10:
                this.SetValue((UInt64)((UIntValueNode)source).ii());
                break;
            case 20:
                this.SetValue((UInt64)((LongValueNode)source).agz());
                break;
            case 21:
                this.SetValue((UInt64)((ULongValueNode)source).auc());
                break;
            case 1:
                this.SetValue((UInt64)((SByteValueNode)source).apt());
                break;
            case 0:
                this.SetValue((UInt64)((ByteValueNode)source).auf());
                break;
            case 19:
                this.SetValue((UInt64)((ShortValueNode)source).iw());
                break;
            case 7:
                this.SetValue((UInt64)((IntValueNode)source).iq());
                break;
            case 16:
                this.SetValue(((UnsignedLongValue)source).Value());
                break;
            case 23:
                this.SetValue(Convert.ToUInt64(((EnumValueHolder)source).EnumValue()));
                break;
            case 14:
                this.SetValue(Convert.ToUInt64(((CharValueNode)source).aza()));
                break;
            case 12:
                // This source is cast through Int64 before becoming UInt64, so a negative value
                // wraps instead of throwing.
                this.SetValue((UInt64)(Int64)((gm)source).ayy());
                break;
            case 11:
                this.SetValue((UInt64)((UnsignedNativeValue)source).NativeValue());
                break;
            case 26:
                this.SetValue((UInt64)((fa)source).atr());
                break;
            case 18:
                this.SetValue((UInt64)((eh)source).app());
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return this;
    }
}
