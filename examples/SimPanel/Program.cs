using System;
using System.Device.Location;
using System.Linq;
using BralaVia;
using Gartevo;
using SimCards;

namespace SimPanel
{
    /// <summary>
    /// Example: lists the simulator's boards (SimCards), builds a small panel from component records
    /// (BralaVia), presses its push button, and shows a train record with its GPS position (Gartevo).
    /// </summary>
    static class Program
    {
        static void Main()
        {
            Console.WriteLine("Boards: " + string.Join(", ", Enum.GetNames(typeof(DaughterInputsID))));
            Console.WriteLine("Output cards: " + string.Join(", ", Enum.GetNames(typeof(SimCardDigOutType))));

            CompMger.CompsList.Add(new PushButton(new msComponent { Den = "START", TypeId = CompType.PushButton }) { Number = 1 });
            CompMger.CompsList.Add(new Annunciator(new msComponent { Den = "ALARM", TypeId = CompType.Led, SubypeId = 2 }) { Number = 2 });
            CompMger.CompsList.Add(new Display7Seg(new msComponent { Den = "SPEED", TypeId = CompType.Display7S, SubypeId = 4 }) { Number = 3 });
            foreach (var comp in CompMger.CompsList)
                Console.WriteLine($"{comp.Number} {comp.Den}: {comp.Type}, {comp.Class}, pins (number:type) "
                    + string.Join(" ", comp.PinsList.Select(pin => pin.PinNo + ":" + pin.Den)));

            var button = CompMger.Find(1);
            Console.WriteLine("START pin on before the press: " + (button.FindPinON()?.PinNo.ToString() ?? "none"));
            button.SetPinState(5, false);
            Console.WriteLine("START pin on after the press: " + button.FindPinON().PinNo);

            var train = new msTrain { ID = "IC 521", Type = TrainType.Passengers, Status = TrainStatus.Fitted };
            train.GpsCuHeadPos = new GeoCoordinate { Latitude = 40.4168, Longitude = -3.7038 };
            Console.WriteLine($"Train {train.ID} ({train.Type}, {train.Status}) head at {train.GpsCuHeadPos.Latitude}, {train.GpsCuHeadPos.Longitude}");
        }
    }
}
