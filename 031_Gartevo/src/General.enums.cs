using System;

namespace Gartevo
{
    /// <summary>
    /// Situation of a element.
    /// </summary>
    public enum IE_Barrier : Byte
    {
        /// <summary>
        /// The object is not an element.
        /// </summary>
        NA = 0,

        Key = 1,

        Daughter1 = 2,

        Daughter2 = 3,

        Daughter3 = 4,

        Daughter4 = 5,
    }

    /// <summary>
    /// Logical state of the TrainMeter.
    /// </summary>
    public enum LE_State : Byte
    {
        /// <summary>
        /// The 20, 30 and 40 values follow the NoData, Any and Error pattern shared by the other
        /// state enums here, so any code that tests for those three values works the same across
        /// every element type.
        /// </summary>
        NoData = 20,

        /// <summary>
        /// The object is not an element.
        /// </summary>
        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40,
    }

    /// <summary>
    /// Type of log: error, warning, information,...
    /// </summary>
    public enum LogType : Byte
    {
        NA = 0,

        Error = 1,

        Warning = 2,

        Info = 3,

        ProgramException = 4,

        Statistic = 5,
    }

    /// <summary>
    /// Type of loop.
    /// </summary>
    public enum Loop : Byte
    {
        NA = 0,

        A = 1,

        B = 2,

        C = 3,

        D = 4, 

        E = 5,

        F = 6
    }

    /// <summary>
    /// Logical state of a Loop.
    /// </summary>
    public enum LoopState : Byte
    {
        /// <summary>
        /// Occupied = 0 and Clear = 1 have the same values as in TC_State, so code that handles
        /// both can compare them by number; only ClearAndIslandGeoTC_Occupied = 2 is found in loops
        /// alone.
        /// </summary>
        Occupied = 0,

        Clear = 1,

        ClearAndIslandGeoTC_Occupied = 2,

        NoData = 20,

        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40,       
    }

    /// <summary>
    /// Type of loop for reports.
    /// </summary>
    public enum Loop_LogState : Byte
    {
        /// <summary>
        /// This report enum keeps the same value for each state as LoopState, so a LoopState value
        /// can be cast straight to it; any value added or renumbered in one must be matched in the
        /// other.
        /// </summary>
        Ocupado = 0,

        Libre = 1,

        Libre_CV_Isla_Ocupado = 2,

        Sin_Datos = 20,

        Cualquiera = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// Information about the maintenance: preventive or corrective.
    /// </summary>
    public enum MaintType : byte
    {
        /// <summary>
        /// Any maintenance.
        /// </summary>
        NoType = 0,

        Preventive = 1,

        Corrective = 2

    }

    /// <summary>
    /// Sending information from Gartevo to the client.
    /// </summary>
    public enum MessData : byte
    {
        /// <summary>
        /// These byte values identify the message kind between Gartevo and its clients, so
        /// renumbering an entry breaks compatibility with any peer that still uses the old numbers.
        /// </summary>
        NA = 0,
        ElemData = 1,
        RoData = 2,
        TrainData = 3,
        SibuData = 4,
        ElemDataToSibu = 5,
        RoDataToSibu = 6,
        RacksServer = 7,
        SibusServer = 8,
        RackData = 9,
        GPSData = 10,
        UserData = 11,
        TrainMeter = 12,
        SimasServer = 13,
        SimasData = 14,
        SicomData = 15,
        ClientsServer = 16,
        ClientData = 17,
        WagonsData = 18
    }

    /// <summary>
    /// Text used to generate some reports.
    /// </summary>
    public static class Message
    {
        /// <summary>
        /// The leading space and final full stop are part of the text, so this fragment is meant to
        /// be appended straight after a route name.
        /// </summary>
        public const String MI_ROREJECTED = " Ha sido Rechazada.";
    }

    /// <summary>
    /// During circulation by gradient, authorisation from the signaling system for train movements.
    /// </summary>
    public enum MovAuthorization : Byte
    {
        NA = 0,

        OK = 1,

        Removed = 2, 

        ApproachingTheTarget = 3
    }

    /// <summary>
    /// Direction of the guided element.
    /// </summary>
    /// <remarks>
    /// Only the areas in which there are protection devices have been taken into account.
    /// </remarks>
    public enum ObjDir : Byte
    {
        NA = 0,

        Clockwise = 1,
        
        AntiClockwise = 2
    }

    /// <summary>
    /// Element state.
    /// </summary>
    public enum ObjPos : Byte 
    { 
        NA = 0, 
        Left = 1, 
        Right = 2, 
        Vertical = 3, 
        Horizontal = 4, 
        Up = 5, 
        Bottom = 6
    }

    /// <summary>
    /// Byte value 0 (NA) is the default for a new field of this type, so an uninitialised object
    /// reads as NA rather than as any real state.
    /// </summary>
    public enum ObjState : Byte 
    { 
        NA = 0, 
        ON = 1, 
        OFF = 2, 
        Loaded = 3, 
        Initialized = 4, 
        Granted = 5, 
        Closed = 6,
        Created = 7
    }

    /// <summary>
    /// The numeric values can be stored or sent as a single byte, so new types should be added at
    /// the end rather than inserted, which would renumber the entries after them.
    /// </summary>
    public enum ObjType : Byte 
    { 
        NoType = 0, 
        Elem = 1, 
        Route = 2, 
        Train = 3, 
        Server = 4, 
        Client = 5, 
        FieldRack = 6, 
        Ethernet = 7,
        GPS = 8, 
        User = 9, 
        Company = 10,
        Role = 11,
        RacksSim = 12,
        LogFile = 13,
        Computer = 14,
        Tablet = 15, 
        Wagons = 16,
        Other = 17
    }

    /// <summary>
    /// The numbers start at 0 for NA and run without gaps up to 10, so a byte above 10 is not a
    /// defined command.
    /// </summary>
    public enum OpCmd : Byte 
    { 
        NA = 0, 
        ME = 1, 
        DAI = 2, 
        DEI = 3, 
        MA = 4, 
        AIE = 5, 
        CIE = 6, 
        LIP = 7, 
        DLIP = 8, 
        AEA = 9, 
        DEA = 10
    }

    /// <summary>
    /// Origin of the communication.
    /// </summary>
    public enum Origin : Byte 
    { 
        NA = 0, 
        SiCOM = 1, 
        SiBU = 2, 
        SiMAS = 3, 
        SiMoM = 4, 
        SiREV = 5, 
        SiVIEWER = 6,
        Client = 7,
        SiRACK = 8,
        SibusMger = 9
    }

    /// <summary>
    /// Type of image.
    /// </summary>
    public enum PicScr : Byte 
    { 
        NoType = 0, 
        Component = 1, 
        Device = 2, 
        Activity = 3, 
        Doc = 4, 
        User = 5,
        Person = 6
    }

    /// <summary>
    /// The default value 0 is NA, so a Place that was never assigned does not count as Central.
    /// </summary>
    public enum Place : Byte
    {
        NA = 0,
        Central = 1,
        Local = 2,
        Mixed = 3,
        Degraded = 4
    }

    /// <summary>
    /// Logical state of an escaping route.
    /// </summary>
    public enum RE_State : Byte
    {
        /// <summary>
        /// NO_STATE = 0 is the only real state defined below the 20, 30 and 40 block shared with
        /// the other state enums.
        /// </summary>
        NO_STATE = 0,
        NoData = 20,
        Any = 30,
        Error = 40,        
    }

    /// <summary>
    /// Inputs of a Rack.
    /// </summary>
    public enum RackInput : byte
    {
        /// <summary>
        /// Digital input D0.
        /// </summary>
        D0 = 0,

        /// <summary>
        /// Digital input D1.
        /// </summary>
        D1 = 1,

        /// <summary>
        /// Digital input D2.
        /// </summary>
        D2 = 2,

        /// <summary>
        /// Digital input D3.
        /// </summary>
        D3 = 3,

        /// <summary>
        /// Digital input D4.
        /// </summary>
        D4 = 4,

        /// <summary>
        /// Digital input D5.
        /// </summary>
        D5 = 5,

        /// <summary>
        /// Digital input D6.
        /// </summary>
        D6 = 6,

        /// <summary>
        /// Digital input D7.
        /// </summary>
        D7 = 7,

        /// <summary>
        /// Analogic input A0.
        /// </summary>
        A0 = 8,

        /// <summary>
        /// Analogic input A1.
        /// </summary>
        A1 = 9,

        /// <summary>
        /// Analogic input A2.
        /// </summary>
        A2 = 10
    }

    /// <summary>
    /// State of the Rack.
    /// </summary>
    public enum RackState : byte
    {
        /// <summary>
        /// CorruptedTel = 7 is the highest defined value; any byte above it does not map to a named
        /// rack state.
        /// </summary>
        NA = 0,
        NotInit = 1,
        Connected = 2,
        Disconnected = 3,
        Changed = 4,
        AlreadyConnected = 5,
        Broken = 6,
        CorruptedTel = 7
    }

    /// <summary>
    /// Subtype of the Rack.
    /// </summary>
    public enum RackSubtype : byte
    {
        /// <summary>
        /// The names and numbers here are identical to SW_Role, so a value of one can be cast to
        /// the other without changing its meaning.
        /// </summary>
        NA = 0,
        Single = 1,
        EscapeMaster = 2,
        EscapeSlave = 3
    }

    /// <summary>
    /// Type of the Rack.
    /// </summary>
    public enum RackType : byte
    {
        NA = 0,

        RCAe = 1,

        RIEe = 2,

        RV = 3,

        RCVLe = 4,

        RPVLCe = 5,

        RZPe = 6,

        TMDe = 7,
              
    }

    /// <summary>
    /// Type of data request by a client to Gartevo.
    /// </summary>
    public enum RequestDataType : Byte
    {
        NA = 0,

        /// <summary>
        /// Request for all data.
        /// </summary>
        AllData = 1,

        /// <summary>
        /// Request for the status of all elements.
        /// </summary>
        AllElemsStates = 2,

        /// <summary>
        /// Request for information about all routes in process.
        /// </summary>
        AllActivedRo = 3,

        /// <summary>
        /// Request for the information about all electronics racks.
        /// </summary>
        AllConectedRacks = 4,

        /// <summary>
        /// Request for data from SiBUs.
        /// </summary>
        AllSiBUsData = 5
    }

    /// <summary>
    /// Type of High Level Control Routes according the origen to destination.
    /// </summary>
    public enum RoClass : byte
    {
        NA = 0,

        /// <summary>
        /// Simple: The first and last RT are in the same array and the RIs are different. The RT_Group is the same. Begins in an ON and ends in an ON/DER.
        /// </summary>
        Simple = 1,

        /// <summary>
        /// Composed: The first and last RTs are in the same array but the RIs are different. The RT_Group is different. Begins in an ON/DER and ends in an ON.
        /// </summary>
        Composed = 2,

        /// <summary>
        /// Routing: The first RT is in an array, and the last RT is in another array. Begins and ends in an MR or SW.
        /// </summary>
        Routing = 3,

        /// <summary>
        /// RAP: The first and last RT are in the same array and are the same RIs. The RT_Group is the same. Begins and ends in an SR or RAP.
        /// </summary>
        RAP = 4,
    }

    /// <summary>
    /// Direction of the Ro to release.
    /// </summary>
    /// <remarks>
    /// Considered the direction of the start sector, clockwise from start sector or counterclockwise.
    /// </remarks>
    public enum RoDir : Byte
    {
        NA = 0,

        Clockwise = 1,

        AntiClockwise = 2
    }

        /// <summary>
    /// Role in the route authorization.
    /// </summary>
    public enum RoElemRole : Byte
    {
        NoData = 0,

        NoMarkedByRo = 1,

        OnRoute = 2,

        Approaching = 3,
        
        Overrunning = 4,

        FlancProt = 5,

        StartSig = 6,

        EndElem = 7,

        LastTC = 8,

        OpenSI = 9,

        CloseSI = 10
    }

    /// <summary>
    /// Execution order for the route localization.
    /// </summary>
    /// <remarks>
    /// Without using RACKs, bassically Ros are devide in several parts but depending on the number of elementhat comprises it aren't able to localize it in just one order execution. The SiCom have to repart the locals again to reach the target.
    /// </remarks>
    public enum RoNo : Byte
    {
        /// <summary>
        /// Values count from 0, so First = 0 is also the default of an unassigned RoNo.
        /// </summary>
        First = 0,
        Second = 1,
        Third = 2
    }

    /// <summary>
    /// Start or end of a routes.
    /// </summary>
    public enum RoRI : Byte
    {
        /// <summary>
        /// Start = 0 is also the default, so an unset RoRI reads as Start.
        /// </summary>
        Start = 0,
        End = 1
    }

    /// <summary>
    /// Starting/ending sector of a guided element.
    /// </summary>
    public enum RoSector : Byte
    {
        NN = 0,
        A = 1,
        B = 2,
        C = 3,
        D = 4,
        E = 5,
        F = 6,
        G = 7,
        H = 8,
        I = 9,
        J = 10,
        K = 11,
        Ring = 12,
        Several = 13
    }

    /// <summary>
    /// State of a route.
    /// </summary>
    public enum RoState : byte
    {
        /// <summary>
        /// The numbers are ordered, with Step1 to Step5 (2 to 6) falling between Launching and
        /// Established, so code comparing by range depends on that order being kept.
        /// </summary>
        Inactive = 0,

        Launching = 1,

        Step1 = 2,

        Step2 = 3,

        Step3 = 4,

        Step4 = 5,

        Step5 = 6,

        Established = 7,

        Rejected = 8,

        UntimelyOccupation = 9,

        Broken = 10,

        Releasing = 11,

        ReleasingByTrain = 12,

        ReleasingByDAI = 13,

        ReleasingByDEI = 14,

        RelMarked = 15,

        Circulated = 16,

        Released = 17,

        PreMarking = 18,

        PartialRejected = 19,

        Non_exist = 20,

        HiddenRo = 21,

        OverrunningActivated = 22,
    }

    /// <summary>
    /// Type of route.
    /// </summary>
    public enum RoType : Byte    
    { 
        NoType = 0, 

        /// <summary>
        /// Grup of commands.
        /// </summary>
        SR = 1, 

        /// <summary>
        /// Single command.
        /// </summary>
        MR = 2, 

        /// <summary>
        /// Escaping comand.
        /// </summary>
        OR = 3 
    }

    /// <summary>
    /// Only the shared NoData, Any and Error values (20, 30, 40) are defined; 0 is not a named
    /// member.
    /// </summary>
    public enum SE_State : Byte
    {
        NoData = 20,
        /// <summary>
        /// The object is not an element.
        /// </summary>
        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40,
    }

    /// <summary>
    /// Type of signal: meaning information and starting signal.
    /// </summary>
    public enum SG_LogState : Byte
    {
        /// <summary>
        /// Each value matches the SG_State member with the same number (Red = Rojo = 0 up to Error
        /// = 40), so casts between the two keep their meaning.
        /// </summary>
        Rojo = 0,

        Blanco = 1,

        Rojo_Blanco = 2,

        RojoIntermitente_Blanco = 3,

        /// <summary>
        /// Off start signal.
        /// </summary>
        Apagado = 4,

        PF = 5,

        No_Actualizado = 6,

        Sin_Datos = 20,

        Cualquiera = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// Left and right signs in a switch.
    /// </summary>
    public enum SG_State : Byte
    {
        Red = 0,

        White = 1,

        RW = 2,

        BRW = 3,

        /// <summary>
        /// Off start signal.
        /// </summary>
        Off = 4,

        FP = 5,

        NoUpdated = 6,

        NoData = 20,

        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40,
    }

    /// <summary>
    /// Type of signal.
    /// </summary>
    public enum SG_Type : Byte
    {
        /// <summary>
        /// Numbering starts at 12 rather than 0, following on from TC_Type (9 to 11), so 0 is not a
        /// valid SG_Type.
        /// </summary>
        NoSubtype = 12,

        RW = 13,

        RR = 14
    }

    /// <summary>
    /// State of a SI(Station track).
    /// </summary>
    public enum SI_LogState : Byte
    {
        /// <summary>
        /// The values line up with SI_State (Rearmed = No_Protegido = 0, Protected = Protegido = 1,
        /// and so on), which lets a state be cast straight to its report form.
        /// </summary>
        No_Protegido = 0,

        Protegido = 1, 
        
        No_Protegido_IncidenciaTec = 2,
        
        Protegido_IncidenciaTec = 3, 
        
        No_Actualizado = 4,

        Sin_Datos = 20,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// State of a SI(Station track).
    /// </summary>
    public enum SI_State : Byte
    {
        Rearmed = 0,

        Protected = 1,

        RearmedTechInc = 2,

        ProtectedTechInc = 3,

        NoUpdated = 4,

        NoData = 20,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// Type of station tracks: main track(SI) or side track(axle counter:SLA-SLE and treadle: SBE).
    /// </summary>
    public enum SI_Type : Byte
    {
        NoSubtype = 0, 

        SI = 1,

        SLA = 2, 

        SLE = 3, 

        SBE = 4 
    }

    /// <summary>
    /// Kind of switch turning position.
    /// </summary>
    public enum SW_GeoType : Byte
    {
        NA = 0,

        APL = 1,

        APR = 2,

        CPL = 3,

        CPR = 4,

        Authomatic = 5,

        Reverse = 6
    }

    /// <summary>
    /// Logical state of a switch for reports.
    /// </summary>
    public enum SW_LogState : Byte
    {
        /// <summary>
        /// The numbers match SW_State member for member; note that Error is 3 here and is not the
        /// 40 used by most of the other state enums.
        /// </summary>
        En_Movimiento = 0,

        A_Derechas = 1,

        A_Izquierdas = 2,

        Error = 3,

        No_Comprueba = 4,

        No_Actualizado = 5,

        Embridada = 6,

        No_Embridada = 7,

        Sin_Datos = 20
    }

    /// <summary>
    /// Role in the communication area.
    /// </summary>
    public enum SW_Role : Byte
    {
        NA = 0,

        Single = 1,

        EscapeMaster = 2,

        EscapeSlave = 3
    }

    /// <summary>
    /// Logical state of a switch.
    /// </summary>
    public enum SW_State : Byte
    {
        /// <summary>
        /// Error = 3 falls among the physical states instead of at 40, so shared code that treats
        /// 40 as the error value will not see a switch error.
        /// </summary>
        Moving = 0,

        Right = 1,

        Left = 2,

        Error = 3,

        NoProve = 4,

        NoUpdated = 5,

        Flanged = 6,

        NoFlanged = 7,

        NoData = 20
    }

    /// <summary>
    /// Subtype a switch.
    /// </summary>
    public enum SW_Type : Byte
    {
        NoSubtype = 0,

        /// <summary>
        /// Triple switch left to left.
        /// </summary>
        LL = 1,

        /// <summary>
        /// Triple switch left to right.
        /// </summary>
        LR = 2,

        /// <summary>
        /// Triple switch right to left.
        /// </summary>
        RL = 3,

        /// <summary>
        /// Triple switch right to right.
        /// </summary>
        RR = 4,

        /// <summary>
        /// Double switch left to top.
        /// </summary>
        BL = 5,

        /// <summary>
        /// Double switch right to top.
        /// </summary>
        BR = 6,

        /// <summary>
        /// Double switch top to left.
        /// </summary>
        UL = 7,

        /// <summary>
        /// Double switch top to right.
        /// </summary>
        UR = 8
    }

    /// <summary>
    /// State of a Gartevo server or racks server.
    /// </summary>
    public enum ServerState : Byte
    {
        NA = 0,

        ON = 1,

        OFF = 2
    }

    /// <summary>
    /// Type of sibus server.
    /// </summary>
    public enum ServerType : byte
    {
        NA = 0,

        Racks = 1,

        SiBUs = 2
    }

    /// <summary>
    /// Names for the communications between the server and a SiBU subsystem to using in TCP sockets.
    /// </summary>
    public enum SibuMessType : Byte
    {
        NA = 0,

        RoState = 1,

        ElemState = 2,

        StartSignalState = 3,

        OtherSignalState = 4,

        SwitchState = 5,
        
        TrainLenght = 6,
        
        MaxSpeed = 7,

        MovAuthorization = 8,

        GenMess = 9
    }
    
    /// <summary>
    /// Source.
    /// </summary>
    /// <remarks>ID Application.</remarks>
    public enum Source : Byte 
    { 
        /// <summary>
        /// Several names also appear in Origin but with different numbers (for example SiMAS is 3
        /// there and 9 here), so Origin and Source cannot be cast into each other.
        /// </summary>
        NA = 0, 
        SiCOM = 1, 
        SiBU = 2, 
        Rack = 3, 
        RCAe = 4, 
        RIEe = 5, 
        RPVe = 6, 
        RZPe = 7, 
        RCVLe = 8, 
        SiMAS = 9, 
        SiMoM = 10, 
        SiREV = 11, 
        SiPEX = 12, 
        SiVIEWER = 13, 
        Client = 14,
        SiRACK = 15
    }

    /// <summary>
    /// Type of server update update service to a client.
    /// </summary>
    public enum SubscriptionType : Byte
    {
        NoType = 0,

        Log = 1,

        Server = 2,

        Elements = 3,

        Racks = 4,

        Routes = 5,

        Trains = 6,

        SiBUs = 7,

        AllData = 8
    }

    /// <summary>
    /// Location of the component.
    /// </summary>
    public enum SymbLoc : Byte
    {
        NoLoc = 0,

        Base = 1,

        All = 2,

        BaseSymbPlus = 3,

        BaseSymbMinus = 4,

        BaseSymbUndef = 5,

        LockSymb = 6,

        Point = 7,

        Plus = 8,

        Minus = 9,

        Key = 10,

        BlueLamp = 11,

        TrafficLight = 12,

        LoopA = 13,

        LoopB = 14,

        LoopC = 15,

        LoopD = 16,

        LoopE = 17,

        Name = 20
    }

    /// <summary>
    /// Orientation of the TC.
    /// </summary>
    public enum TC_Border : Byte
    {
        NoBorder = 0,

        Clockwise = 1,

        AntiClockwise = 2
    }

    /// <summary>
    /// States of a TrackCircuit for the reports.
    /// </summary>
    public enum TC_LogState : Byte
    {
        /// <summary>
        /// Ocupado_Por_Lazo = 2 has no counterpart in TC_State, so casting from TC_State never
        /// produces it.
        /// </summary>
        Ocupado = 0,

        Libre = 1,

        Ocupado_Por_Lazo = 2,

        Sin_Datos = 20,

        Cualquiera = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// Logical states of a track circuit.
    /// </summary>
    public enum TC_State : Byte
    {
        Occupied = 0, 

        Clear = 1, 

        NoData = 20, 
        
        Any = 30,
        
        Error = 40
    }

    /// <summary>
    /// Types of track circuit: normal or associated with a switch.
    /// </summary>
    public enum TC_Type : Byte 
    { 
        /// <summary>
        /// Starting at 9 keeps these values apart from the SI_Type and SW_Type ranges, and SG_Type
        /// continues on from 12.
        /// </summary>
        NoSubtype = 9, 
        
        Track = 10, 

        Switch = 11 
    }

    /// <summary>
    /// State of a TM for reports.
    /// </summary>
    public enum TM_LogState : byte
    {
        Desactivado = 0,

        Activado = 1,

        Sin_Datos = 20,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// State of a TM (TrainMeter).
    /// </summary>
    public enum TM_State : byte
    {
        Desactivated = 0,

        Activated = 1,

        NoData = 20,

        Error = 40,        
    }

    /// <summary>
    /// State of a TP.
    /// </summary>
    public enum TP_LogState : Byte
    {
        /// <summary>
        /// The order of pedal and LIP states here differs from the names in TP_State, but the
        /// numbers match one for one (for example 1 is LIP on and clear in both).
        /// </summary>
        Pedal_Libre_LIP_Off = 0,

        Pedal_Libre_LIP_On = 1,

        Pedal_Ocupado_LIP_Off = 2,

        Pedal_Ocupado_LIP_On = 3,

        Sin_Datos = 20,

        Error = 40
    }

    /// <summary>
    /// State of a TP.
    /// </summary>
    public enum TP_State : Byte
    {
        LIP_OFF_Clear = 0,

        LIP_ON_Clear = 1,

        LIP_OFF_Occupied = 2,

        LIP_ON_Occupied = 3,

        NoData = 20,

        Error = 40,        
    }

    /// <summary>
    /// Time unit for the KPIs.
    /// </summary>
    public enum TimeUnit : Byte
    {
        NoType = 0,

        Hour = 1,

        Day = 2,

        Month = 3,

        Year = 4
    }

    /// <summary>
    /// Overall logical state of traffic lights in a route.
    /// </summary>
    public enum TrafficLightSysState : Byte
    {
        OK = 0,

        OutOfOrder = 1,

        NoData = 20,

        /// <summary>
        /// The object is not an element.
        /// </summary>
        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40,
    }

    /// <summary>
    /// Possible update for the train.
    /// </summary>
    public enum TrainEvent : byte
    {
        NA = 0,

        Arraival = 1,

        Sleep = 2,

        Wakeup = 3,

        Departure = 4
    }

    /// <summary>
    /// State of a train.
    /// </summary>
    public enum TrainState : byte
    {
        NA = 0,

        AlreadyConnected = 1,

        ErrorInLastPos = 2
    }

    /// <summary>
    /// State of a train.
    /// </summary>
    public enum TrainStatus : Byte 
    { 
        NA = 0, 
        Unfitted = 1, 
        Fitted = 2, 
        Parked = 3, 
        Removed = 4
    }

    /// <summary>
    /// Type of haulage from the train to the driving element.
    /// </summary>
    public enum TrainTraction : Byte 
    { 
        NA = 0,

        /// <summary>
        /// PUSH (ROSCAR)
        /// </summary>
        Push = 1,

        /// <summary>
        /// PULL
        /// </summary>
        Pull = 2
    }

    /// <summary>
    /// Type of train service.
    /// </summary>
    public enum TrainType : Byte 
    { 
        NA = 0,

        Freight = 1, 

        Passengers = 2, 

        Wagons = 3,

        Other = 4
    }

    /// <summary>
    /// From where the trigger occurs.
    /// </summary>
    public enum Trigger : Byte
    {
        NA = 0,

        OpCmd = 1,

        OpInput = 2,

        ClientRequest = 3, 

        RackCmd = 4, 

        RackInd = 5, 

        SicomCmd = 6,

        SibuCmd = 7,

        SibuInd = 8,

        GPS_Data = 9,
        
        ReadFromDB = 10, 
        
        StatusChanged = 11,
        
        ApplicationON = 12, 
        
        ApplicationOFF = 13,

        StateChanged = 14,

        StatesInit = 15,

        ReadFromDataDll = 16,

        ReadFromConfigFile = 17,

        LocalControl = 18,

        DateChanged = 19,

        SimasCmd = 20,

        SimasInd = 21,

        ClientCmd = 22,

        ClientInd = 23
    }

    /// <summary>
    /// Role of the user in Gartevo.
    /// </summary>
    public enum UserPermission : Byte 
    { 
        NA = 0,

        Admin = 1, 

        WriteRead = 2, 

        ReadOnly = 3,

        NonGranted = 4
    }

    /// <summary>
    /// Unlike UserPermission, which numbers from Admin = 1 and gives NonGranted the highest value,
    /// this enum places SuperAdmin at 1 and Guess at 5, so the two enums cannot be cast into each
    /// other by number.
    /// </summary>
    public enum UserRole : Byte
    {
        NA = 0,

        SuperAdmin = 1,

        Financial = 2,

        Admin = 3,

        User = 4,

        Guess = 5
    }

    /// <summary>
    /// Role of the user in Gartevo.
    /// </summary>
    public enum UserSiTrackRole : Byte 
    { 
        NA = 0,

        Operador = 1, 

        Manager = 2, 

        Norvevo = 3,

        Gartevo = 4
    }

    /// <summary>
    /// State of the user in Gartevo.
    /// </summary>
    public enum UserState : Byte
    {
        NA = 0,

        New = 1,

        Removed = 2,

        Updated = 3
    }

    /// <summary>
    /// Logical state of a VE.
    /// </summary>
    public enum VE_State : Byte
    {
        NoData = 20,
        /// <summary>
        /// The object is not an element.
        /// </summary>
        Any = 30,

        /// <summary>
        /// An error has occurred.
        /// </summary>
        Error = 40
    }

    /// <summary>
    /// ON = 2 and OFF = 1 are the reverse of ObjState, where ON = 1 and OFF = 2, so do not cast
    /// between the two.
    /// </summary>
    public enum VgrImg : Byte 
    { 
        No = 0, 
        OFF = 1, 
        ON = 2 
    }

    /// <summary>
    /// NN = 20 lies outside the 0 to 3 run of layouts, which keeps range checks on the real layouts
    /// apart from it.
    /// </summary>
    public enum VideoWall : Byte 
    { 
        One = 0, 
        Two = 1, 
        Full = 2, 
        Max = 3, 
        NN = 20
    }
}
