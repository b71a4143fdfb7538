/*
 * Holds one licence record and converts it to and from a single space-separated text line.
 * ToString writes the edition code, clerk, branch, station and issue time. Parse drops the first
 * character of its input, reads the same five fields back, and derives the status from the issue
 * date. Reference and status never appear in the text form, so they do not survive a round trip.
 */
using System;
using System.Globalization;
using System.Text;

internal sealed class ReceiptRecord
{
        private LicenseEdition kind;

        private LicenseType status;

        private string branch;

        private string clerk;

        private string reference;

        private string station;

        /// <summary>
        /// Unset records keep DateTime.MaxValue, which Parse maps back to status New.
        /// </summary>
        private DateTime issuedAt = DateTime.MaxValue;

        public LicenseEdition GetKind()
        {
                return kind;
        }

        public void SetKind(LicenseEdition a)
        {
                kind = a;
        }

        public LicenseType GetStatus()
        {
                return status;
        }

        public void SetStatus(LicenseType a)
        {
                status = a;
        }

        public string GetClerk()
        {
                return clerk;
        }

        public void SetClerk(string a)
        {
                clerk = a;
        }

        public string GetBranch()
        {
                return branch;
        }

        public void SetBranch(string a)
        {
                branch = a;
        }

        public string GetReference()
        {
                return reference;
        }

        public void SetReference(string a)
        {
                reference = a;
        }

        public string GetStation()
        {
                return station;
        }

        public void SetStation(string a)
        {
                station = a;
        }

        public DateTime GetIssuedAt()
        {
                return issuedAt;
        }

        public void SetIssuedAt(DateTime a)
        {
                issuedAt = a;
        }

        public override string ToString()
        {
                StringBuilder a = new StringBuilder("");
                // Only Bot and Customer get their own code; any other edition is written as ERR,
                // which Parse reads back as Error.
                a.Append((kind == LicenseEdition.Bot) ? "BOT" : ((kind == LicenseEdition.Customer) ? "CUS" : "ERR"));
                a.Append(' ');
                a.Append(clerk);
                a.Append(' ');
                a.Append(branch);
                a.Append(' ');
                a.Append(station);
                a.Append(' ');
                // The round-trip "o" format contains no spaces, so the time stays one field and
                // matches the ParseExact call in Parse.
                a.Append(issuedAt.ToString("o"));
                return a.ToString();
        }

        public static ReceiptRecord Parse(string a)
        {
                if (!a.StartsWith(""))
                {
                        throw new ResourceException("Invalid metadata format");
                }
                a = a.Substring(1);
                ReceiptRecord record = new ReceiptRecord();
                // Fields are split on single spaces, so a clerk, branch or station containing a
                // space shifts every later field, and fewer than five fields throws
                // IndexOutOfRangeException.
                string[] array = a.Split(new char[1] { ' ' });
                record.SetKind((array[0] == "BOT") ? LicenseEdition.Bot : ((array[0] == "CUS") ? LicenseEdition.Customer : LicenseEdition.Error));
                record.SetClerk(array[1]);
                record.SetBranch(array[2]);
                record.SetStation(array[3]);
                // ParseExact throws FormatException unless the fifth field is an exact round-trip
                // timestamp.
                record.SetIssuedAt(DateTime.ParseExact(array[4], "o", CultureInfo.InvariantCulture));
                // Only the calendar date is compared, not the time. Any time on the same year,
                // month and day as DateTime.MaxValue gives New, and every other date gives
                // CsInfoChanged.
                record.SetStatus((record.GetIssuedAt().Year != DateTime.MaxValue.Year || record.GetIssuedAt().Month != DateTime.MaxValue.Month || record.GetIssuedAt().Day != DateTime.MaxValue.Day) ? LicenseType.CsInfoChanged : LicenseType.New);
                return record;
        }
}
