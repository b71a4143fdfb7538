/*
 * Declares byte-backed enums and field-only structs that carry rack, Sibu, Simas and train records
 * through the program. The structs hold no logic. They are value types, so assigning or passing
 * one copies its fields. Reference fields such as IndBits and GpsCuHeadPos stay shared between
 * copies.
 */
using System;
using System.Collections;
using System.Security.Cryptography;
using System.Device.Location;
using System.Windows.Forms;

namespace Gartevo
{
    public enum SI_Copy : byte { Key, Copy1, Copy2, Copy3, Copy4, Copy5, Copy6, Copy7, Copy8, Copy9 }
    /// <summary>
    /// NA is the first member, so it has value 0 and is what a default or zero-initialised
    /// SibuUpdateDataType holds; RCAeType.NA works the same way.
    /// </summary>
    public enum SibuUpdateDataType : byte { NA, All, Status, PushPull, Loco, Dir, NewGpsPos }
    public enum SimasUpdateDataType : byte { NA, All }
    public enum RCAeType : byte { NA, Single, EscapeMaster, EscapeSlave }

    public struct msRack
    {
        public string IP;
        public string Den;
        public string Project;
        public string Firmware;
        public string Type;
        public RCAeType Subtype;
        public RackType ClientType;
        public string RackRelease;
        public string PK;
        /// <summary>
        /// Copying an msRack copies only this BitArray reference, so changes to one copy's bits
        /// show in the other.
        /// </summary>
        public BitArray IndBits;
        public string Data;
    }
    public struct msSibu
    {
        public string IP;
        public string Den;
        public string Type;
        public byte ClientType;
        public string Data;
        public OpCmd OpCmd;
    }
    public struct msSimas
    {
        public string IP;
        public string Den;
        public string Type;
        public byte ClientType;
        public string Data;
        public int Port;
    }
    public struct msTrain
    {
        public string ID;
        public TrainType Type;
        public TrainStatus Status;
        public int Lenght;
        public int LocoLenght;
        public Boolean Push;
        public Boolean OnlyLoco;
        public ObjDir Direction;
        public DateTime ArrDate;
        public DateTime DepDate;
        public GeoCoordinate GpsCuHeadPos;
        public int Speed;
        public short TC_WhereIsTheHead;
    }
}
