using System.ServiceModel;

namespace SYTAREX.Services
{
    /// <summary>
    /// The contract InterProcess hosts on and sends over the named pipe; the application hands in the service that implements it.
    /// </summary>
    [ServiceContract]
    public interface INetPipeMessage
    {
        [OperationContract]
        void SendMessage(string message);
    }
}
