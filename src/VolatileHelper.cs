using System;
using System.Threading;

internal static class VolatileHelper
{
    private static Int32 writeSink;

    public static void RefreshByte(ref byte value)
    {
        value = Volatile.Read(ref value);
        Volatile.Write(ref VolatileHelper.writeSink, (int)value);
    }

    public static void RefreshInt(ref int value)
    {
        value = Volatile.Read(ref value);
        Volatile.Write(ref VolatileHelper.writeSink, value);
    }

    public static void RefreshLong(ref long value)
    {
        value = Volatile.Read(ref value);
        // Only the low 32 bits of the long are written to writeSink.
        Volatile.Write(ref VolatileHelper.writeSink, (Int32)value);
    }

    public static void RefreshChar(ref char value)
    {
        // Volatile has no char overload: a full fence before the value is read again.
        Thread.MemoryBarrier();
        Volatile.Write(ref VolatileHelper.writeSink, (int)value);
    }

    public static void Clear(Array array, int index, int length)
    {
        Array.Clear(array, index, length);
    }

    /// <summary>
    /// Clears every element, in all dimensions of a multidimensional array.
    /// </summary>
    public static void Clear(Array array)
    {
        Clear(array, 0, array.Length);
    }
}
