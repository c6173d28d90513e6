using System;
using System.Threading;

internal static class VolatileHelper
{
    private static Int32 readSource;

    private static Int32 writeSink;

    public static void RefreshByte(ref byte value)
    {
        // Reads readSource with acquire semantics and narrows it to a byte, dropping the upper 24
        // bits.
        value = (byte)Volatile.Read(ref VolatileHelper.readSource);
        Volatile.Write(ref VolatileHelper.writeSink, (int)value);
    }

    public static void RefreshInt(ref int value)
    {
        value = Volatile.Read(ref VolatileHelper.readSource);
        Volatile.Write(ref VolatileHelper.writeSink, value);
    }

    public static void RefreshLong(ref long value)
    {
        value = (Int64)Volatile.Read(ref VolatileHelper.readSource);
        // Only the low 32 bits of the long are written to writeSink.
        Volatile.Write(ref VolatileHelper.writeSink, (Int32)value);
    }

    public static void RefreshChar(ref char value)
    {
        value = (char)Volatile.Read(ref VolatileHelper.readSource);
        Volatile.Write(ref VolatileHelper.writeSink, (int)value);
    }

    public static void Clear(Array array, int index, int length)
    {
        Array.Clear(array, index, length);
    }

    /// <summary>
    /// Uses the length of the first dimension only, so multidimensional arrays are only partly
    /// cleared.
    /// </summary>
    public static void Clear(Array array)
    {
        Clear(array, 0, array.GetLength(0));
    }
}
