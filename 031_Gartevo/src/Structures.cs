using System;

namespace Gartevo
{
    /// <summary>
    /// Structure with the information to send an email.
    /// </summary>
    public struct gsMailData
    {
        /// <summary>
        /// Email Subject.
        /// </summary>
        public String Subject;

        /// <summary>
        /// From cred email.
        /// </summary>
        public String From;

        /// <summary>
        /// To cred email.
        /// </summary>
        public String To;

        /// <summary>
        /// CC cred email.
        /// </summary>
        public String CC;

        /// <summary>
        /// BCC cred email.
        /// </summary>
        public String BCC;

        /// <summary>
        /// Interval of sent emails.
        /// </summary>
        public Int16 Interval;

        /// <summary>
        /// Path the the html template to receive as email.
        /// </summary>
        public String Tpl;

        /// <summary>
        /// Id the the html template to receive as email.
        /// </summary>
        public Int16 TplId;

        /// <summary>
        /// Date of the last sent email.
        /// </summary>
        public DateTime LastSentDate;
    }

    /// <summary>
    /// Structure with the information of the SMTP server.
    /// </summary>
    public struct gsMailServer
    {
        /// <summary>
        /// Port of the SMTP server.
        /// </summary>
        public Int32 Port;

        /// <summary>
        /// Name of the SMTP server.
        /// </summary>
        public String SmtpServer;

        /// <summary>
        /// Credential mail to identify on the SMTP server.
        /// </summary>
        public String CredMail;

        /// <summary>
        /// Credential password to identify on the SMTP server.
        /// </summary>
        public String CredPass;

        /// <summary>
        /// Indicates whether the server uses SSL to send email or not.
        /// </summary>
        public Boolean EnabledSSL;
    }

    /// <summary>
    /// Structure to recollect the informations of the preventive maintenance prescribed.
    /// </summary>
    public struct gsPreventiveItem
    {
        /// <summary>
        /// Identifier of the activity.
        /// </summary>
        public Int32 ActId;

        /// <summary>
        /// Description of the activity.
        /// </summary>
        public String Activity;

        /// <summary>
        /// Type the the element with the association of element and activity.
        /// </summary>
        public String Item;
    }

    /// <summary>
    /// RoleId holds the typed role, while Role is a separate free string, and nothing here keeps
    /// the two in agreement.
    /// </summary>
    public struct msUser
    {
        public int IdUser;
        public string User;
        public string Label;
        public string Name;
        public string Surname;
        public string Role;
        public UserSiTrackRole RoleId;
        public Boolean IsStaff;
    }
}
