using System.Linq;
using BralaVia;
using Xunit;

namespace Security.Tests.BralaVia
{
    public class PanelTests
    {
        static msComponent Record(string den, CompType type, byte subtype = 0)
            => new msComponent { Den = den, TypeId = type, SubypeId = subtype };

        static byte[] Dens(Component comp) => comp.PinsList.Select(pin => pin.Den).ToArray();

        [Fact]
        public void PanelFindsItsComponentsAndSeesTheButtonPressed()
        {
            CompMger.CompsList.Clear();
            var button = new PushButton(Record("START", CompType.PushButton)) { Number = 1 };
            CompMger.CompsList.Add(button);
            CompMger.CompsList.Add(new Rele(Record("K1", CompType.Rele)) { Number = 2 });
            CompMger.CompsList.Add(new Annunciator(Record("ALARM", CompType.Rele)) { Number = 3 });

            Assert.Same(button, CompMger.Find(1));
            Assert.Equal("ALARM", Assert.Single(CompMger.FindAll(CompType.Led)).Den);
            Assert.Null(button.FindPinON());
            button.SetPinState(5, false);
            Assert.Equal(2, button.FindPinON().PinNo);
        }

        [Fact]
        public void PinTablesFollowTheSubtype()
        {
            Assert.Equal(new byte[] { 9, 10, 9 }, Dens(new Annunciator(Record("L", CompType.Led, 2))));
            Assert.Equal(new byte[] { 9, 10 }, Dens(new Annunciator(Record("L", CompType.Led))));
            var display = new Display7Seg(Record("D", CompType.Display7S, 4));
            Assert.Equal(new byte[] { 22, 18, 19, 17, 16, 22, 20, 15, 14, 13 }, Dens(display));
            Assert.Equal(10, display.FindPin(10).PinNo);
            Assert.Equal(13, new Display7Seg(Record("D", CompType.Display7S, 16)).PinsList.Count);
            Assert.Empty(new Display7Seg(Record("D", CompType.Display7S, 9)).PinsList);
        }
    }
}
