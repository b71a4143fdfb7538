/*
 * Holds a list of ID strings and converts it to and from the text forms the program uses: comma
 * lists, newline lists, quoted SQL IN lists and columns of data tables. Constructors and the From
 * factories build a list from rows, views, tables or text, and only some of them skip duplicates
 * or empty values. Callers combine lists with AddRangeUnique, NotIn and Contains and render them
 * with CSV or GetINList.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SYTAREX.Extensions;

namespace SYTAREX.Services
{
    public class UUIDList : List<string>
    {
        //Constructors
        public UUIDList() { }
        public UUIDList(IEnumerable<string> collection) : base(collection) { }
        /// <summary>
        /// Rows for which ContainsColumn("UUID") is false are skipped instead of failing.
        /// </summary>
        public UUIDList(IEnumerable<DataRow> collection) 
        {
            foreach (DataRow d in collection)
            {
                if (d.ContainsColumn("UUID")) { Add(d.GetUUID()); }
            }
        }

        public UUIDList(DataTable dataTable)
        {
            if (dataTable.ContainsColumn("UUID"))
            {
                foreach (DataRow d in dataTable.Rows)
                {
                    if (d.ContainsColumn("UUID")) { Add(d.GetUUID()); }
                }
            }
        }

        public UUIDList(DataView dataView) 
        {
            if (dataView.Table.ContainsColumn("UUID"))
            {
                foreach (DataRowView d in dataView)
                {
                    if (d.ContainsColumn("UUID")) { Add(d.GetUUID()); }
                }
            }
        }

        public UUIDList(IEnumerable<DataRowView> collection) 
        {
            foreach (DataRowView d in collection)
            {
                if (d.ContainsColumn("UUID")) { Add(d.GetUUID()); }
            }
        }

        public UUIDList(params string[] UUIDs) 
        {
            AddRange(UUIDs);        
        }

        /// <summary>
        /// A List&lt;DataRowView&gt; argument binds here, not to the IEnumerable&lt;DataRowView&gt;
        /// overload, and this one does not check for the UUID column first.
        /// </summary>
        public UUIDList(List<DataRowView> rows) 
        {
            foreach (DataRowView r in rows)
            {
                Add(r.GetUUID());
            }
        }

        /// <summary>
        /// A call with exactly two string arguments binds here, not to the params overload, so the
        /// second string is taken as the separator; empty pieces are dropped, but none are trimmed.
        /// </summary>
        public UUIDList (string values, string seperator)
        {
            AddRange(values.Split(seperator, StringSplitOptions.RemoveEmptyEntries));
        }


        //Methods
        public void AddRangeUnique(IEnumerable<string> collection)
        {
            // Each string is checked against the list as it grows, so repeats inside the
            // collection are also added only once.
            foreach (string s in collection)
            {
                if (!Contains(s))
                {
                    Add(s);
                }
            }
        }

        /// <summary>
        /// True when any entry appears in both lists, so an empty list on either side gives false.
        /// </summary>
        public bool Contains(UUIDList UUIDs)
        {
            foreach (string UUID in this)
            {
                if (UUIDs.Contains(UUID))
                {
                    return true;
                }
            }

            return false;
        }

        public string CSV()
        {
            // The result starts with a comma before the joined entries, and an empty list gives ""
            // without calling Join.
            if (Count > 0)
            {
                return "," + this.Join(",");
            }
            return String.Empty;
        }

        public string InCSV() 
        {
            return CSV();
        }

        public static UUIDList FromCSV(string CSV)
        {
            UUIDList UUIDs = new UUIDList();
            // Removing every single quote first turns quoted text such as 'a','b' into a and b.
            // Empty pieces, such as the one before CSV's leading comma, are dropped, but spaces
            // are kept, so "a, b" gives " b", and duplicates stay.
            UUIDs.AddRange(CSV.Replace("'", "").Split(",", StringSplitOptions.RemoveEmptyEntries));
            return UUIDs;
        }

        public static UUIDList FromTable(DataTable dt, string column = "")
        {
            UUIDList UUIDs = new UUIDList();
            foreach (DataRow dr in dt.Rows)
            {
                string UUID;
                // With no column name, the first column of each row is read with GetString instead
                // of GetUUID.
                if (String.IsNullOrEmpty(column)) { UUID = dr.GetString(0); }
                else { UUID = dr.GetUUID(column); }

                if (!String.IsNullOrEmpty(UUID))
                {
                    UUIDs.AddUnique(UUID);
                }
            }

            return UUIDs;    
        }

        public static UUIDList FromTextList(string CSV)
        {
            UUIDList UUIDs = new UUIDList();
            // Environment.NewLine depends on the platform, so on Windows lines split only at
            // "\r\n", and a bare "\n" stays inside an entry.
            UUIDs.AddRangeUnique(CSV.Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries));
            return UUIDs;
        }

        public string GetINList() 
        {
            if (Count > 0)
            {
                return "(" + String.Join(",", QuotedList) + ")";
            }
            return "()";
        }

        public void LoadFromTable(DataTable dt, string column)
        {
            foreach (DataRow dr in dt.Rows)
            {
                string UUID = dr.GetUUID( column );
                if (!String.IsNullOrEmpty(UUID))
                {
                    this.AddUnique(UUID);
                }
            }
        }

        public UUIDList NotIn(UUIDList compare)
        {
            UUIDList UUIDs = new UUIDList();

            foreach (string UUID in this)
            {
                if (!compare.Contains(UUID))
                {
                    UUIDs.AddUnique(UUID);
                }
            }

            return UUIDs;
        }
        
        //Overridden Methods
        public override string ToString() 
        {
            return CSV();
        }

        //Properties
        public string FirstUUID
        {
            get 
            {
                if (Count > 0) { return this[0]; }
                return string.Empty;
            }
        }

        public List<string> QuotedList
        {
            get
            {
                List<string> qList = new List<string>();

                foreach (string UUID in this)
                {
                    // Inner quotes are doubled and a null entry becomes '', so O'x becomes 'O''x',
                    // and GetINList joins these into a list such as ('a','O''x').
                    qList.Add("'" + (UUID ?? string.Empty).Replace("'", "''") + "'");
                }

                return qList;
            }
        }
    }
}
