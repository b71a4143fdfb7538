using SimCards;
using Xunit;

namespace Security.Tests.SimCards
{
    public class SimCardsTests
    {
        [Fact]
        public void BoardNumbersAreFixedBytes()
        {
            Assert.Equal(3, (byte)DaughterInputsID.ADC11);
            Assert.Equal(SimCardDigOutType.DigOuts, default(SimCardDigOutType));
        }
    }
}
