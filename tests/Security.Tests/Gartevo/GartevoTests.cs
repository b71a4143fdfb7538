using System.Device.Location;
using Gartevo;
using Xunit;

namespace Security.Tests.Gartevo
{
    public class GartevoTests
    {
        [Fact]
        public void TrainRecordCarriesItsGpsHeadPosition()
        {
            var train = new msTrain { ID = "IC 521", Type = TrainType.Passengers, Direction = ObjDir.Clockwise };
            train.GpsCuHeadPos = new GeoCoordinate { Latitude = 40.4168, Longitude = -3.7038 };

            Assert.Equal(TrainType.Passengers, train.Type);
            Assert.Equal(-3.7038, train.GpsCuHeadPos.Longitude);
        }
    }
}
