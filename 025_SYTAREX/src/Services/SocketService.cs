/*
 * Talks to a TCP server at a fixed local address and port, sending ASCII text and collecting the
 * ASCII reply. A caller connects, then calls Send and Receive, which start asynchronous socket
 * operations and return at once; the completion handlers run the caller's callbacks on whatever
 * thread the socket completes on. _currentData is shared by both directions: Send fills it with
 * the outgoing text, and Receive clears it and gathers the reply that GetCurrentData returns. Wait
 * blocks until a reply is complete or two seconds pass, and failures in connecting, sending and
 * receiving are shown in a message box, not thrown.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SYTAREX.Services
{
    public class SocketService
    {
        private class SocketPacket
        {
            /// <summary>
            /// The initial 8192-byte array is used only for receives, because SendData replaces it
            /// with the encoded outgoing bytes, so sends are not capped at BUFFER_SIZE.
            /// </summary>
            public byte[] Buffer = new byte[BUFFER_SIZE];

        }

        public delegate void DataReceivedCallback();
        public delegate void DataSentCallback();

        private const int BUFFER_SIZE = 8192;
        private const string DEFAULT_IP = "127.0.0.1";
        private const int DEFAULT_PORT = 750;
        private const int TIMEOUT = 2000;
        /// <summary>
        /// A reply counts as complete once no more bytes have come for this many milliseconds.
        /// </summary>
        private const int REPLY_GAP = 100;

        private StringBuilder _currentData;
        private DataReceivedCallback _receivedCallback;
        private DataSentCallback _sentCallback;
        private Socket _socket;
        private string _strLastSend;
        /// <summary>
        /// This handle resets manually: SendData and ReceiveData reset it, and only the receive
        /// path sets it, once a whole reply has been gathered.
        /// </summary>
        protected EventWaitHandle _waitHandle;

        public SocketService()
        {
            _socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            _socket.ReceiveBufferSize = BUFFER_SIZE;
            _socket.SendBufferSize = BUFFER_SIZE;
            _waitHandle = new System.Threading.EventWaitHandle(false, EventResetMode.ManualReset);
            _currentData = new StringBuilder();
        }

        public void Wait() 
        {
            // Returns after TIMEOUT (2000 ms) even if the reply has not finished, and the result
            // of WaitOne is discarded, so a caller cannot tell a timeout from completion.
            _waitHandle.WaitOne(TIMEOUT);
        }

        /// <summary>
        /// Calls each subscriber in turn; a handler whose target implements ISynchronizeInvoke and
        /// needs cross-thread access is marshalled with Invoke, and any handler's exception is
        /// dropped so the rest still run.
        /// </summary>
        protected void SafeRaiseEvent(EventHandler Event, EventArgs Args)
        {
            if (Event != null)
            {
                foreach (EventHandler handler in Event.GetInvocationList())
                {
                    ISynchronizeInvoke synch = handler.Target as ISynchronizeInvoke;
                    try
                    {
                        if (synch != null && synch.InvokeRequired)
                        {
                            synch.Invoke(handler, new object[] { this, Args });
                        }
                        else
                        {
                            handler(this, Args);
                        }
                    }
                    catch { }
                }
            }
        }

        //Connect to the socket...
        public bool Connect()
        {
            try
            {
                // Calling Connect while already connected does nothing and returns true.
                if (IsConnected()) 
                { 
                    return true; 
                }

                IPAddress i = IPAddress.Parse(DEFAULT_IP);
                _socket.Connect(i, DEFAULT_PORT);
            }
            catch (Exception e) 
            {
                MessageBox.Show("Connect Error: " + e.Message,"Error");
                return false;
            }

            return true;
        }

        //Disconnect the socket
        public bool Disconnect()
        {
            try
            {
                if (_socket.Connected)
                    _socket.Shutdown(SocketShutdown.Both);
            }
            catch (Exception e) 
            {
                MessageBox.Show("Disconnect Error: " + e.Message, "Error");
                return false;
            }
            finally
            {
                // Close runs whether or not Shutdown succeeded, and a new unconnected socket takes
                // its place because a closed Socket cannot be reused; this is what allows Connect
                // to be called again.
                _socket.Close();
                _socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            }

            return true;
        }

        //Is the socket connected...
        public bool IsConnected()
        {
            return _socket.Connected;
        }

        //Sends the data to the host; the callback is executed
        //when the send completes.
        public void Send(DataSentCallback callback, string data)
        {
            _strLastSend = data;
            _sentCallback = callback;
            // The outgoing text overwrites _currentData, so GetCurrentData returns the sent text
            // until Receive clears it.
            _currentData.Clear();
            _currentData.Append(data);
            SendData();
        }

        //Handles the sending of the data...
        private void SendData()
        {
            if (!_socket.Connected)
            {
                return;
            }

            try
            {
                _waitHandle.Reset();
                SocketPacket socketPacket = new SocketPacket();
                // ASCII encoding turns any character outside 0-127 into '?'.
                socketPacket.Buffer = ASCIIEncoding.ASCII.GetBytes(_currentData.ToString());
                _socket.BeginSend(
                    socketPacket.Buffer,
                    0,
                    socketPacket.Buffer.Length,
                    SocketFlags.None,
                    new AsyncCallback(OnSendCallback),
                    socketPacket);
            }
            catch (Exception e) 
            {
                MessageBox.Show("Send Error: " + e.Message, "Error");
            }
        }

        //Handles the send callback...
        private void OnSendCallback(IAsyncResult ar)
        {
            if (!_socket.Connected)
            {
                return;
            }

            try
            {
                SocketPacket socketPacket = (SocketPacket)ar.AsyncState;
                // An empty string sends zero bytes, so the sent callback does not run.
                if (_socket.EndSend(ar) > 0)
                {
                    if (_sentCallback != null)
                    {
                        _sentCallback();
                    }
                }
            }
            catch (Exception e) 
            {
                MessageBox.Show("Send Callback Error: " + e.Message, "Error");
            }
        }

        //Initializes a receive...
        public void Receive(DataReceivedCallback callback = null)
        {
            _receivedCallback = callback;
            // Clearing here drops earlier text, including what Send left, before the reply starts
            // to build up.
            _currentData.Clear();
            ReceiveData();
        }

        //Handles the reception of the data...
        private void ReceiveData()
        {
            if (!_socket.Connected)
            {
                return;
            }

            try
            {
                _waitHandle.Reset();
                // Each read gets a fresh 8192-byte buffer, so a longer reply arrives over several
                // reads that are joined in _currentData.
                SocketPacket socketPacket = new SocketPacket();
                _socket.BeginReceive(
                    socketPacket.Buffer,
                    0,
                    socketPacket.Buffer.Length,
                    SocketFlags.None,
                    new AsyncCallback(OnReceiveCallback),
                    socketPacket);
            }
            catch (Exception e) 
            {
                MessageBox.Show("Receive Error: " + e.Message, "Error");
            }
        }

        //Handles the receiving callback...
        private void OnReceiveCallback(IAsyncResult ar)
        {
            if (!_socket.Connected)
            {
                return;
            }

            try
            {
                SocketPacket socketPacket = (SocketPacket)ar.AsyncState;
                int bytesExtracted = _socket.EndReceive(ar);

                // A zero-byte read, which a socket returns once the peer has closed, runs neither
                // the callback nor the signal, so Wait runs to its timeout.
                if (bytesExtracted > 0)
                {
                    string s = ASCIIEncoding.ASCII.GetString(socketPacket.Buffer, 0, bytesExtracted);
                    _currentData.Append(s);

                    // More bytes are waiting or come within REPLY_GAP, so another read is queued
                    // and the text keeps building in _currentData. The callback and the signal
                    // happen only once nothing more has come for that long.
                    if (_socket.Poll(REPLY_GAP * 1000, SelectMode.SelectRead) && _socket.Available > 0)
                    {
                        // Keeps reading by starting a new BeginReceive instead of looping; Poll's
                        // timeout is in microseconds, so REPLY_GAP * 1000 gives the 100 ms gap.
                        ReceiveData();
                    }
                    else
                    {
                        // The callback runs before the handle is set, so a thread blocked in Wait
                        // resumes only after the callback returns.
                        if (_receivedCallback != null)
                        {
                            _receivedCallback();
                        }
                        _waitHandle.Set();
                    }
                }
            }
            catch (Exception e) 
            {
                MessageBox.Show("Receive Callback Error: " + e.Message, "Error");
            }
        }

        public string GetCurrentData()
        {
            return _currentData.ToString();
        }

    }
}
