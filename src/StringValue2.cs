/*
 * Holds a string value under type code 3 and copies values in from other nodes of the same value
 * hierarchy. CopyFrom accepts another StringValue2 or a CharValueNode, turning its character into
 * a one-character string; any other type code throws.
 */
using System;
using System.Runtime.CompilerServices;

internal sealed class StringValue2 : CloneableValue
{
    private String text;

    public StringValue2() : base(3) 
    {
    }

    public String Text()
    {
        return this.text;
    }

    public void SetText(String value)
    {
        this.text = value;
    }

    [SpecialName]
    public override Object GetBoxedValue()
    {
        return this.Text();
    }

    [SpecialName]
    public override void SetBoxedValue(Object value)
    {
        this.SetText((String)value);
    }

    public override CloneableValue CopyFrom(CloneableValue source)
    {
        // The hh/bdd value is copied before the type code is checked, so an unsupported source
        // still overwrites it before ArgumentOutOfRangeException is thrown.
        this.hh(source.bdd());
        switch (source.hh())
        {
            case 3:
                this.SetText(((StringValue2)source).Text());
                break;
            case 14:
                this.SetText(System.Convert.ToString(((CharValueNode)source).aza()));
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return this;
    }

    public override CloneableValue Clone()
    {
        StringValue2 copy = new StringValue2();
        copy.SetText(this.text);
        copy.hh(this.bdd());
        return copy;
    }
}
