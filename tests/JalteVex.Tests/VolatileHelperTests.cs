/*
 * Each Refresh method takes its value by ref and must hand it back unchanged.
 */
using Xunit;

namespace JalteVex.Tests
{
    public class VolatileHelperTests
    {
        [Fact]
        public void RefreshKeepsTheCallersValue()
        {
            int number = 123456;
            VolatileHelper.RefreshInt(ref number);
            Assert.Equal(123456, number);
            // 1L << 40 is 1099511627776, outside int range, and 200 is above sbyte's range.
            long big = 1L << 40;
            VolatileHelper.RefreshLong(ref big);
            Assert.Equal(1L << 40, big);
            byte small = 200;
            VolatileHelper.RefreshByte(ref small);
            Assert.Equal(200, small);
            char letter = 'x';
            VolatileHelper.RefreshChar(ref letter);
            Assert.Equal('x', letter);
        }
    }
}
