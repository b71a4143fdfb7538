/*
 * Builds and sends mail over SMTP with System.Net.Mail. The sender, server, credentials and body
 * settings are held in properties whose defaults are protected fields that subclasses can change.
 * Each public Send overload builds a fresh MailMessage from those properties through
 * InitMailMessage, sets its recipients, and passes it to the protected Send. That Send creates a
 * new SmtpClient for each message and hands both objects to the private Send, which either sends
 * synchronously or queues an asynchronous send and frees both objects when it completes. Overloads
 * that take several addresses send one message per address and combine the results, so one failure
 * makes the whole call return false.
 */
using System;
using System.Data;
using System.Diagnostics;
using SYTAREX.Services;
using System.Windows.Forms;
using System.Net.Mail;
using System.Net;


namespace SYTAREX.Services
{
    public class SMTPMail
    {
        #region Fields...

        protected string _strFrom = "notifications@company.example";
        private string _strTo = string.Empty;
        private string _strSubject = string.Empty;
        private string _strBody = string.Empty;

        protected string _strSMTPServer = "smtpout.secureserver.net";
        protected int _intSMTPPort = 25;
        protected string _strSMTPUsername = "notifications@company.example";
        protected string _strSMTPPassword = "<SMTP_PASSWORD>";
        /// <summary>
        /// Copied to SmtpClient.EnableSsl each time a client is built.
        /// </summary>
        protected bool _blnSMTPSSL = true;

        private bool _blnSendAsync = true;
        private bool _blnTryAgianOnFailure = true;
        private int _intTryAgainDelayTime = 10000;
        private bool _blnHTMLBody = false;

        /// <summary>
        /// Compared with the To address in the parameterless Send. It is empty unless a subclass
        /// sets it.
        /// </summary>
        protected string _strCurrentUserEmail = string.Empty;

        public bool DebugOn = true;

        #endregion

        #region Properties...

        public string MailFrom
        {
            get
            {
                return _strFrom;
            }
            set
            {
                _strFrom = value;
            }
        }
        public string MailTo
        {
            get
            {
                return _strTo;
            }
            set
            {
                _strTo = value;
            }
        }
        public string MailSubject
        {
            get
            {
                return _strSubject;
            }
            set
            {
                _strSubject = value;
            }
        }
        public string MailBody
        {
            get
            {
                return _strBody;
            }
            set
            {
                _strBody = value;
            }
        }
        public string SMTPServer
        {
            get
            {
                return _strSMTPServer;
            }
            set
            {
                _strSMTPServer = value;
            }
        }
        public int SMTPPort
        {
            get
            {
                return _intSMTPPort;
            }
            set
            {
                _intSMTPPort = value;
            }
        }
        public string SMTPUsername
        {
            get
            {
                return _strSMTPUsername;
            }
            set
            {
                _strSMTPUsername = value;
            }
        }
        public string SMTPPassword
        {
            get
            {
                return _strSMTPPassword;
            }
            set
            {
                _strSMTPPassword = value;
            }
        }
        public bool SMTPSSL
        {
            get { return _blnSMTPSSL;}
            set { _blnSMTPSSL = value;}
        }
        public bool SendAsync
        {
            get
            {
                return _blnSendAsync;
            }
            set
            {
                _blnSendAsync = value;
            }
        }
        public bool TryAgainOnFailure
        {
            get
            {
                return _blnTryAgianOnFailure;
            }
            set
            {
                _blnTryAgianOnFailure = value;
            }
        }
        public int TryAgainDelayTime
        {
            get
            {
                return _intTryAgainDelayTime;
            }
            set
            {
                _intTryAgainDelayTime = value;
            }
        }
        public bool HTMLBody
        {
            get
            {
                return _blnHTMLBody;
            }
            set
            {
                _blnHTMLBody = value;
            }
        }

        #endregion

        #region Public Methods...

        public bool Send()
        {
            var message = InitMailMessage();
            // The comparison is ordinal and so case-sensitive. A differing case in an otherwise
            // equal address is still sent. When a debugger is attached, this check is skipped.
            if (!Debugger.IsAttached && string.Compare(_strTo, _strCurrentUserEmail, StringComparison.Ordinal) == 0) //don't send mail to self
                return false;
            // The address must be set through MailTo beforehand. A malformed or empty address
            // throws here, to the caller, because it is outside any try block.
            message.To.Add(_strTo);
            return Send(message);
        }

        /// <summary>
        /// A new message is built for each address, so every address gets its own
        /// mail listing only itself. Returns false when any of the individual sends fails.
        /// </summary>
        public bool Send(string[] MailTo)
        {
            bool blnReturn = true;
            foreach (string s in MailTo)
            {
                var message = InitMailMessage();
                message.To.Add(s);
                // The &= operator does not short-circuit, so every address is still attempted
                // after a failure. Results true, false, true give false.
                blnReturn &= Send(message);
            }

            return blnReturn;
        }
        public bool Send(string MailTo)
        {
            var message = InitMailMessage();

            // The To list of a fresh message is already empty, so this Clear changes nothing.
            message.To.Clear();
            // With a debugger attached, the MailTo argument is ignored. The mail goes instead to
            // an address built from the current Windows user name.
            if (Debugger.IsAttached)
                message.To.Add(Environment.UserName + "@company.example");
            else
                message.To.Add(MailTo);

            return Send(message);
        }

        public bool Send(string MailTo,string Subject,string Message)
        {
            // An empty address returns false without sending. A null one throws.
            if (MailTo.Length == 0)
                return false;

            var message = InitMailMessage();
            // Subject and body passed in here replace the ones InitMailMessage copied from the
            // properties. Only this message is affected; the properties keep their values.
            message.Subject = Subject;
            message.Body = Message;
            message.To.Clear();
            message.To.Add(MailTo);

            return Send(message);
        }


        /// <summary>
        /// The first column of each row is taken as the address, and each row gets a separate mail.
        /// Returns false when any of the sends fails.
        /// </summary>
        public bool Send(DataTable Table)
        {
            bool blnReturn = true;
            foreach (DataRow row in Table.Rows)
            {
                var message = InitMailMessage();
                // A DBNull cell becomes an empty string, which MailAddressCollection rejects with
                // an exception. That exception reaches the caller and stops the remaining rows.
                message.To.Add(row[0].ToString());
                blnReturn &= Send(message);
            }

            return blnReturn;
        }

        #endregion

        #region Private Methods...

        private SmtpClient InitSmtpClient()
        {
            // A new client is made for every message. The private Send disposes it, so a client is
            // never reused.
            SmtpClient client = new SmtpClient(_strSMTPServer, _intSMTPPort);

            client.Credentials = new NetworkCredential(_strSMTPUsername, _strSMTPPassword);
            client.EnableSsl = _blnSMTPSSL;

            return client;
        }

        #endregion

        #region Accessories...

        protected MailMessage InitMailMessage()
        {
            MailMessage message = new MailMessage();
            // The sender address is also used as its own display name.
            var MailAddressFrom = new MailAddress(_strFrom, _strFrom);

            message.From = MailAddressFrom;
            message.Subject = _strSubject;
            message.Body = _strBody;
            // HTMLBody only sets IsBodyHtml. The body text itself comes unchanged from MailBody.
            message.IsBodyHtml = _blnHTMLBody;

            return message;
        }

        protected bool Send(MailMessage Message)
        {
            SmtpClient client = InitSmtpClient();
            return Send(client, Message);
        }

        /// <summary>
        /// blnReturn becomes false when Send throws, and exceptions from Send are caught here. With
        /// SendAsync, completion and errors are reported later through the SendCompleted event
        /// rather than in this try block.
        /// </summary>
        private bool Send(SmtpClient Client,MailMessage Message)
        {
            // Starts as true, so an asynchronous send that is queued without throwing reports
            // success. A failure that happens later is never seen by the caller.
            bool blnReturn = true;
            bool blnPending = false;

            if (Debugger.IsAttached && DebugOn)
            {
                foreach (MailAddress ma in Message.To)
                {
                }
            }

            try
            {
                string userToken = String.Empty;
                if (_blnSendAsync)
                {
                    // The message and client must stay alive until the background send ends. This
                    // handler disposes them then. The disposal block further down is skipped
                    // through blnPending for the same reason.
                    Client.SendCompleted += (sender, e) => { Message.Dispose(); Client.Dispose(); };
                    Client.SendAsync(Message, userToken);
                    // This flag is set only after SendAsync returns without throwing. If queuing
                    // fails, the block below still disposes both objects.
                    blnPending = true;
                }
                else
                    Client.Send(Message);
            }
            catch (Exception)
            {
                blnReturn = false;
            }

            // In the synchronous path and after a failed queue, both objects are disposed here,
            // whether or not sending succeeded.
            if (!blnPending)
            {
                Message.Dispose();
                Client.Dispose();
            }

            return blnReturn;
        }

        /// <summary>
        /// Tries three conversions in order: a direct unboxing cast, bool.Parse of the text, then
        /// int.Parse where any non-zero number is true. Inputs true, "True", "2" and "0" give true,
        /// true, true and false. Input that passes none of these, such as "yes" or null, falls
        /// through to false.
        /// </summary>
        protected bool CBool(object value)
        {
            try
            {
                return (bool)value;
            }
            catch
            {
            }

            try
            {
                return bool.Parse( value.ToString());
            }
            catch
            {
            }

            try
            {
                return int.Parse(value.ToString())!=0;
            }
            catch
            {
            }
            return false;
        }
       

        #endregion
    }
}
