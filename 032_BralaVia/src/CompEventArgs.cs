namespace BralaVia
{
    /// <summary>
    /// Carries either a component reference or encoder step data, depending on which constructor
    /// built it; the other fields stay at their defaults.
    /// </summary>
    public class CompEventArgs : System.EventArgs
    {// estructura de notificacion de eventos de Componentes

        public short CompType;

        public Component Comp;
        public int EncStep;
        public bool EncClockWise;

        // evento del tipo Componente
        public CompEventArgs(byte iType, Component oComp)
        {
            this.CompType = iType;
            Comp = oComp;
        }

        // evento del tipo Encoder
        public CompEventArgs(byte iType, int iEncStep, bool bEncClockWise)
        {
            this.CompType = iType;
            EncStep = iEncStep;
            EncClockWise = bEncClockWise;
        }
    }
}
