// Stands in for System.Device.Location.GeoCoordinate of the .NET Framework's System.Device.dll,
// which Mono does not ship. Gartevo's msTrain carries the train head's GPS position in it.
namespace System.Device.Location
{
    public class GeoCoordinate
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
