using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;
using SYTAREX.Services;


namespace SYTAREX.Extensions
{

	public static class DataRowExtensions
	{
		/// <summary>
		/// Trim any strings in the row to remove extraneous CRLF and weird characters at the ends of the string.
		/// </summary>
		public static void DeepTrimTextCells(this DataRow row)
		{
			// A deleted row has no current version, so writing to it fails. Deleted rows are
			// therefore left untouched.
			if (row.RowState == DataRowState.Deleted)
				// Any deleted rows will stil contain the original contents of the deleted row
				// which seems to effectly reset all the editing you have done. So this
				// prevents that.
				return;
			
			// A row made by NewRow but not yet added still has its Table set. This check only
			// guards rows that have no table at all.
			if (row.Table == null)
				// Some rows are being created but are not actually added
				// to the table. The result is that when I try to get the row.Table.Columns
				// the row.Table is null. If the row is fully populated, but not yet added
				// to the list, this would remove the data I've built in the row
				// causing the EntityList.Add to fail. as it does not have all the needed
				// values. 
				return;

			foreach (DataColumn dc in row.Table.Columns)
			{
				if (dc.IsString())
				{
					// Only string columns are rewritten, and DBNull comes back as an empty string
					// from GetString. Trimming a row therefore turns null text cells into empty
					// strings and may mark the row Modified.
					row[dc.ColumnName] = row.GetString(dc.ColumnName).TrimCRLF();
				}
			}
		}

		public static string GetXML(this DataRow row)
		{
			var ds = new DataSet();
			// Adding the row's table to a new DataSet throws if the table already belongs to
			// another DataSet. The whole table is written, not just this row.
			ds.Tables.Add(row.Table);
			using (var stringWriter = new StringWriter())
			using (var xmlWriter = XmlWriter.Create(stringWriter))

			{
				ds.WriteXml(xmlWriter, XmlWriteMode.WriteSchema);
				return stringWriter.ToString();
			}
		}
		/// <summary>
		/// Only a Modified row can report a change. Added rows have no Original version to compare
		/// against, so they return false.
		/// </summary>
		public static bool HasRowChanged(this DataRow Row)
		{
			if (Row.RowState != DataRowState.Modified)
				return false;

			foreach (DataColumn dc in Row.Table.Columns)
			{
				if (ColumnValueChanged(Row, dc.ColumnName))
					return true;
			}
			return false;
		}

		public static bool ColumnValueChanged(this DataRow row, string ColumnName)
		{
			bool changed = false;
			DataColumn dc = row.Table.Columns[ColumnName];
			object Original = row[ColumnName, DataRowVersion.Original];
			object Current = row[ColumnName, DataRowVersion.Current];
			// Null and empty string are treated as equal, so a change from DBNull to an empty
			// string does not count as a change.
			if (IsNullOrEmpty(Original) && IsNullOrEmpty(Current))
				return false;

			if ((Original is DBNull && !(Current is DBNull)) ||
				!(Original is DBNull) && Current is DBNull)
				return true;

			if (dc.DataType == typeof(string))
			{
				changed = SafeDataCaster.ToString(Original) != SafeDataCaster.ToString(Current);
			}
			else if (dc.DataType == typeof(byte[]))
			{
				bool OriginalIsNullOrEmpty =
					(Original is DBNull) || ((byte[])Original).Length == 0;
				bool CurrentIsNullOrEmpty =
					(Current is DBNull) || ((byte[])Current).Length == 0;

				if (OriginalIsNullOrEmpty && CurrentIsNullOrEmpty)
					; // both aren't changed.
				else
				{
					if (OriginalIsNullOrEmpty || CurrentIsNullOrEmpty)
						// Either one or the other is empty, but both are not,
						// indicating a change
						changed = true;
					else
					{
						// both have a length, check more closely for a change in contents
						changed = !ByteArraysEqual((byte[])Original, (byte[])Current);
					}
				}

			}
			else if (dc.DataType == typeof(DateTime))
			{
				changed = !SafeDataCaster.DateTimeSame(Original, Current);
			}
			else
			{
				// For all other types, equality is judged by hash code. Equal values always give
				// equal hashes, but two different values can share a hash and then be reported as
				// unchanged.
				changed = !(Original.GetHashCode() == Current.GetHashCode());
			}
			return changed;
		}
		private static bool IsNullOrEmpty(object value)
		{
			if (value is DBNull || value == DBNull.Value)
				return true;

			if (value is string s)
				return string.IsNullOrEmpty(s);
			return false;
		}
		private static bool ByteArraysEqual(byte[] b1, byte[] b2)
		{
			if (b1 == b2) return true;
			if (b1 == null || b2 == null) return false;
			if (b1.Length != b2.Length) return false;
			for (int i = 0; i < b1.Length; i++)
			{
				if (b1[i] != b2[i]) return false;
			}
			return true;
		}

		public static string GetUUID(this DataRow dr)
		{
			return dr.GetString("UUID");
		}
		public static string GetUUID(this DataRow dr, string ColumnName)
		{
			return dr.GetString(ColumnName);
		}
		public static DataRow FirstRow(this DataTable dt)
		{
			if (dt != null)
				if (dt.Rows.Count > 0)
					return dt.Rows[0];
			return null;

		}
		/// <summary>
		/// Is the DataTable passed to us, and if so does it contain the operator's ColumnName param?
		/// </summary>
		public static bool ContainsColumn(this DataTable dt, string ColumnName)
		{
			return dt != null && dt.Columns.Contains(ColumnName);
		}


		public static bool HasUUID(this DataRow dr)
		{
			return dr.Table.Columns.Contains("UUID");
		}
		public static string GetTableName(this DataRow dr)
		{
			return dr.Table.TableName;
		}

		public static bool GetBool(this DataRow dr, string ColumnName, bool Default = false)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToBool(dr[ColumnName], Default) :
				   Default;
		}

		/// <summary>
		/// Values are parsed from their stored text by enum name, or by number when the text is
		/// numeric. Both an empty cell and text that does not parse return Default.
		/// </summary>
		public static T GetEnum<T>(this DataRow dr, string ColumnName, T Default) where T : struct, IConvertible // can't constrain on Enum
		{
			if (!typeof(T).IsEnum)
				throw new ArgumentException("T must be enum");
			string EnumValue = dr.GetString(ColumnName);
			if (EnumValue == string.Empty)
				return Default;

			return Enum.TryParse(EnumValue, out T result) ? result : Default;
		}

		public static float GetFloat(this DataRow dr, string ColumnName, float Default = 0.0f)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToFloat(dr[ColumnName], Default) :
				   Default;
		}

		public static DataTable GetDataTable(this DataRow dr, string ColumnName)
		{
			// When the column is missing, null is returned here, not a default value.
			return dr.Table.Columns.Contains(ColumnName) ?
				   DataTableFromCompressedByteArray(dr[ColumnName] as byte[]) :
				   null;
		}

		public static UUIDList GetUUIDList(this DataRow dr, string columnName)
		{
			string result = dr.GetString(columnName);
			return UUIDList.FromCSV(result);
		}
		public static DataTable GetDataTable(this DataRow dr, int ColumnIndex)
		{
			return DataTableFromCompressedByteArray(dr[ColumnIndex] as byte[]);
		}
		public static DataTable GetXMLDataTable(this DataRow dr, string columnName)
		{

			DataTable result = null;
			// Create the top level dataset from the incoming xml.
			DataSet ds = new DataSet();

			string xml = dr.GetString(columnName);
			if (xml.IsNullOrEmpty())
				return null;
			// The first Read moves the reader onto the first node before ReadXml. The result is
			// kept only when exactly one table was produced, and null is returned otherwise.
			using (var xmlReader = XmlReader.Create(new StringReader(xml)))
			{
				xmlReader.Read();
				ds.ReadXml(xmlReader, XmlReadMode.Auto);
				if (ds.Tables.Count == 1)
					result = ds.Tables[0];

			}

			return result;
		}

		public static DataTable GetXMLDataTable(this DataRow dr, int ColumnIndex)
		{
			DataSet ds = new DataSet();
			string xml = dr.GetString(ColumnIndex);
			if (xml.IsNullOrEmpty())
				return null;
			using (var xmlReader = XmlReader.Create(new StringReader(xml)))
			{
				xmlReader.Read();
				ds.ReadXml(xmlReader, XmlReadMode.Auto);
				if (ds.Tables.Count == 1)
					return ds.Tables[0];

			}

			return null;
		}

		public static void SetDataTable(this DataRow dr, string ColumnName, DataTable Table)
		{
			if (dr.Table.Columns.Contains(ColumnName))
			{
				dr[ColumnName] = DataTableToCompressedByteArray(Table);
			}
		}
		public static double GetDouble(this DataRow dr, string ColumnName, double Default = 0.0)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToDouble(dr[ColumnName], Default) :
				   Default;
		}
		public static decimal GetDecimal(this DataRow dr, string ColumnName, decimal Default = 0.0m)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToDecimal(dr[ColumnName], Default) :
				   Default;
		}
		/// <summary>
		/// The default is 0 rather than null, so a missing column gives 0 unless the caller passes
		/// null.
		/// </summary>
		public static decimal? GetNullableDecimal(this DataRow dr, string ColumnName, decimal? Default = 0m)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToNullableDecimal(dr[ColumnName], Default) :
				   Default;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public static Date GetDate(this DataRow dr, string ColumnName)
		{
			return SafeDataCaster.ToDate(dr[ColumnName]);
		}

		public static DateTime GetDateTime(this DataRow dr, string ColumnName)
		{
			return SafeDataCaster.ToDateTime(dr[ColumnName]);
		}
		public static DateTimeOffset GetDateTimeOffset(this DataRow dr, string ColumnName)
		{
			// The conversion to DateTimeOffset uses the local offset when the Kind is Local or
			// Unspecified.
			return (DateTimeOffset)SafeDataCaster.ToDateTime(dr[ColumnName]);
		}

		public static int GetInt(this DataRow dr, string ColumnName, int Default = 0)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToInt(dr[ColumnName], Default) :
				   Default;
		}

		public static long GetLong(this DataRow dr, string ColumnName, long Default = 0)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				SafeDataCaster.ToLong(dr[ColumnName], Default) :
				Default;
		}
		public static string GetString(this DataRow dr, string ColumnName, string Default = "")
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToString(dr[ColumnName], Default) :
				   Default;
		}

		public static bool ColumnIsNullOrEmpty(this DataRow dr, string columnName)
		{
			if (dr[columnName] == null || dr[columnName] == DBNull.Value)
				return true;

			return string.IsNullOrEmpty(dr.GetString(columnName));
		}

		public static Color GetColor(this DataRow dr, string ColumnName)
		{
			return SafeDataCaster.ToColor(dr[ColumnName]);
		}
		public static Color GetColor(this DataRow dr, string ColumnName, Color Default)
		{
			return dr.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToColor(dr[ColumnName], Default) :
				   Default;
		}

		public static bool GetBool(this DataRow dr, int ColumnIndex, bool Default = false)
		{
			return SafeDataCaster.ToBool(dr[ColumnIndex], Default);
		}
		public static float GetFloat(this DataRow dr, int ColumnIndex, float Default = 0.0f)
		{
			return SafeDataCaster.ToFloat(dr[ColumnIndex], Default);
		}
		public static double GetDouble(this DataRow dr, int ColumnIndex, double Default = 0.0)
		{
			return SafeDataCaster.ToDouble(dr[ColumnIndex], Default);
		}
		public static Date GetDate(this DataRow dr, int ColumnIndex)
		{
			return SafeDataCaster.ToDate(dr[ColumnIndex]);
		}

		public static DateTime GetDateTime(this DataRow dr, int ColumnIndex)
		{
			return SafeDataCaster.ToDateTime(dr[ColumnIndex]);
		}
		public static int GetInt(this DataRow dr, int ColumnIndex, int Default = 0)
		{
			return SafeDataCaster.ToInt(dr[ColumnIndex], Default);
		}
		public static long GetLong(this DataRow dr, int ColumnIndex, long Default = 0)
		{
			return SafeDataCaster.ToLong(dr[ColumnIndex], Default);
		}
		public static string GetString(this DataRow dr, int ColumnIndex, string Default = "")
		{
			return SafeDataCaster.ToString(dr[ColumnIndex], Default);
		}
		public static Color GetColor(this DataRow dr, int ColumnIndex)
		{
			return SafeDataCaster.ToColor(dr[ColumnIndex]);
		}
		public static Color GetColor(this DataRow dr, int ColumnIndex, Color Default)
		{
			return SafeDataCaster.ToColor(dr[ColumnIndex], Default);
		}

		public static bool IsNull(object Value)
		{
			return Value is DBNull || Value == null;
		}
		/// <summary>
		/// Table and column names are inserted as they stand, and a single quote is replaced with a
		/// backtick rather than escaped. Dates are written to the minute, so seconds are lost.
		/// </summary>
		public static string ScriptInsert(this DataRow Row)
		{
		

			var sb = new StringBuilder();
			sb.Append("INSERT INTO " + Row.Table.TableName + " ([");
			bool First = true;
			foreach (DataColumn dc in Row.Table.Columns)
			{
				if (First)
					First = false;
				else sb.Append("], [");

				sb.Append(dc.ColumnName);
			}
			sb.Append("]) values (");
			First = true;
			foreach (DataColumn dc in Row.Table.Columns)
			{
				if (First)
					First = false;
				else sb.Append(", ");
				if (Row[dc.ColumnName] == DBNull.Value)
					sb.Append("NULL");
				else if (dc.IsNumeric())
				{
					// Numbers are written with the current culture's formatting, so a comma
					// decimal separator would break the value list.
					sb.Append(Row.GetString(dc.ColumnName));
				}
				else if (dc.IsDate())
				{
					sb.Append(string.Format("'{0:yyyy-MM-dd HH:mm}'", Row.GetDateTime(dc.ColumnName)));
				}
				else sb.Append("'" + Row.GetString(dc.ColumnName).Replace("'", "`") + "'");
			}
			sb.Append(");");
			return sb.ToString();
		}

		public static bool ColumnIsNullOrEmpty(this DataRowView dr, string columnName)
		{
			if (dr[columnName] == null || dr[columnName] == DBNull.Value)
				return true;

			return string.IsNullOrEmpty(dr.GetString(columnName));
		}
		public static bool ContainsColumn(this DataRowView dr, string ColumnName)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName);
		}
		public static bool GetBool(this DataRowView dr, string ColumnName, bool Default = false)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToBool(dr[ColumnName], Default) :
				   Default;
		}
		public static float GetFloat(this DataRowView dr, string ColumnName, float Default = 0.0f)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToFloat(dr[ColumnName], Default) :
				   Default;
		}
		public static double GetDouble(this DataRowView dr, string ColumnName, double Default = 0.0)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToDouble(dr[ColumnName], Default) :
				   Default;
		}
		public static Date GetDate(this DataRowView dr, string ColumnName)
		{
			return SafeDataCaster.ToDate(dr[ColumnName]);
		}

		public static DateTime GetDateTime(this DataRowView dr, string ColumnName)
		{
			return SafeDataCaster.ToDateTime(dr[ColumnName]);
		}
		public static int GetInt(this DataRowView dr, string ColumnName, int Default = 0)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToInt(dr[ColumnName], Default) :
				   Default;
		}
		public static long GetLong(this DataRowView dr, string ColumnName, long Default = 0)
		{
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToLong(dr[ColumnName], Default) :
				   Default;
		}
		public static string GetUUID(this DataRowView dr)
		{
			return dr.GetString("UUID");
		}
		public static string GetString(this DataRowView dr, string ColumnName, string Default = "")
		{
			if (dr == null)
				return Default;
			return dr.DataView.Table.Columns.Contains(ColumnName) ?
				   SafeDataCaster.ToString(dr[ColumnName], Default) :
				   Default;
		}
		public static Color GetColor(this DataRowView dr, string ColumnName)
		{
			return SafeDataCaster.ToColor(dr[ColumnName]);
		}
		public static Color GetColor(this DataRowView dr, string ColumnName, Color Default)
		{
			return SafeDataCaster.ToColor(dr[ColumnName], Default);
		}
		public static bool GetBool(this DataRowView dr, int ColumnIndex, bool Default = false)
		{
			return SafeDataCaster.ToBool(dr[ColumnIndex], Default);
		}
		public static float GetFloat(this DataRowView dr, int ColumnIndex, float Default = 0.0f)
		{
			return SafeDataCaster.ToFloat(dr[ColumnIndex], Default);
		}
		public static double GetDouble(this DataRowView dr, int ColumnIndex, double Default = 0.0)
		{
			return SafeDataCaster.ToDouble(dr[ColumnIndex], Default);
		}
		public static Date GetDate(this DataRowView dr, int ColumnIndex)
		{
			return SafeDataCaster.ToDate(dr[ColumnIndex]);
		}

		public static DateTime GetDateTime(this DataRowView dr, int ColumnIndex)
		{
			return SafeDataCaster.ToDateTime(dr[ColumnIndex]);
		}
		public static int GetInt(this DataRowView dr, int ColumnIndex, int Default = 0)
		{
			return SafeDataCaster.ToInt(dr[ColumnIndex], Default);
		}
		public static long GetLong(this DataRowView dr, int ColumnIndex, long Default = 0)
		{
			return SafeDataCaster.ToLong(dr[ColumnIndex], Default);
		}
		public static string GetString(this DataRowView dr, int ColumnIndex, string Default = "")
		{
			return SafeDataCaster.ToString(dr[ColumnIndex], Default);
		}
		public static string GetUUID(this DataRowView dr, string ColumnName)
		{
			return dr.GetString(ColumnName);
		}
		public static Color GetColor(this DataRowView dr, int ColumnIndex)
		{
			return SafeDataCaster.ToColor(dr[ColumnIndex]);
		}
		public static Color GetColor(this DataRowView dr, int ColumnIndex, Color Default)
		{
			return SafeDataCaster.ToColor(dr[ColumnIndex], Default);
		}

		public static bool IsNumeric(this DataColumn col)
		{
			return col.DataType == typeof(float) || col.DataType == typeof(double) ||
				   col.DataType == typeof(decimal) || col.DataType == typeof(byte) ||
				   col.DataType == typeof(short) || col.DataType == typeof(int) ||
				   col.DataType == typeof(long);
		}
		public static bool IsDate(this DataColumn col)
		{
			return col.DataType == typeof(DateTime);
		}
		public static bool IsString(this DataColumn col)
		{
			return col.DataType == typeof(string);
		}

		/// <summary>
		/// Does the row's table contain the operator's ColumnName param?
		/// </summary>
		public static bool ContainsColumn(this DataRow dr, string ColumnName)
		{
			return dr.Table.Columns.Contains(ColumnName);
		}
		public static List<string> GetColumnList(this DataTable dt)
		{
			List<string> result = new List<string>();
			foreach (DataColumn dc in dt.Columns)
			{
				result.Add(dc.ColumnName);
			}
			return result;
		}

		public static Dictionary<string, DataRow> ToDictionary(this DataTable table, string keyColumn)
		{
			var result = new Dictionary<string, DataRow>();
			// Throws on a duplicate key value. DBNull keys become the empty string and collide
			// with each other.
			foreach (DataRow row in table.Rows)
				result.Add(row[keyColumn].ToString(), row);
			return result;
		}

		public static List<(string, DataRow)> ToTupleList(this DataTable table, string keyColumn)
		{
			var result = new List<(string, DataRow)>();
			foreach (DataRow row in table.Rows)
				result.Add((row[keyColumn].ToString(), row));
			return result;
		}
		public static DataRow SelectFirst(this DataTable table, string where = "", string orderBy = "")
		{
			DataRow[] rows = table.Select(where, orderBy);
			if (rows.Length > 0)
				return rows[0];
			return null;
		}
		public static DataRow SelectUUID(this DataTable table, string UUID)
		{
			// The quote is doubled to escape it for DataTable.Select filter syntax. A null UUID
			// gives an empty filter value and so matches UUID=''.
			DataRow[] rows = table.Select($"UUID='{UUID?.Replace("'", "''")}'");
			if (rows.Length > 0)
				return rows[0];
			return null;
		}
		public static byte[] DataTableToCompressedByteArray(DataTable table)
		{
			// WriteXml needs an owning DataSet, so a table without one is attached to a new
			// DataSet. That table then stays a member of it afterwards.
			if (table.DataSet == null)
			{
				DataSet ds = new DataSet();
				ds.Tables.Add(table);
			}
			MemoryStream ms = new MemoryStream();

			GZipStream gzip = new GZipStream(ms, CompressionMode.Compress);
			table.DataSet.WriteXml(gzip, XmlWriteMode.WriteSchema);
			// The gzip stream must be closed before ToArray, or the compressed tail is not flushed
			// and the bytes cannot be read back.
			gzip.Close();
			byte[] result = ms.ToArray();
			ms.Close();
			return result;
		}



		/// <summary>
		/// The returned row is not added to destinationTable. Columns present only in the source
		/// are skipped.
		/// </summary>
		public static DataRow Clone(this DataRow source, DataTable destinationTable)
		{
			DataRow destinationRow = destinationTable.NewRow();

			foreach (DataColumn dc in destinationRow.Table.Columns)
			{
				if (source.Table.Columns.Contains(dc.ColumnName))
					destinationRow[dc.ColumnName] = source[dc.ColumnName];
			}

			return destinationRow;
		}
		/// <summary>
		/// Copies the column values from the source DataRow, into the destination Data Row,
		/// matching the column names from source to destination.
		/// </summary>
		/// <param name="dest">The destination Data Row (The row that gets written to)</param>
		/// <param name="source">The source Data Row (from which the data is taken)</param>
		public static void CopyDataFrom(this DataRow dest, DataRow source)
		{
			foreach (DataColumn SourceDC in source.Table.Columns)
			{
				if (dest.Table.Columns.Contains(SourceDC.ColumnName))
				{
					try
					{
						// Values that the destination rejects, such as a type mismatch, a
						// read-only column or a constraint, are silently skipped, so the copy can
						// be partial.
						dest[SourceDC.ColumnName] = source[SourceDC.ColumnName];
					}
					catch (Exception)
					{ }
				}
			}
		}


		public static DataTable DataTableFromCompressedByteArray(byte[] data)
		{
			if (data == null)
				return null;

			MemoryStream ms = new MemoryStream(data);
			GZipStream gzip = new GZipStream(ms, CompressionMode.Decompress);
			DataSet ds = new DataSet();
			ds.ReadXml(gzip, XmlReadMode.ReadSchema);
			gzip.Close();
			ms.Close();

			// Only the first table is returned. An empty payload throws because the reader finds
			// no content.
			return ds.Tables[0];
		}


		/// <summary>
		/// Copies only column names and types. Keys, defaults, constraints and rows are not copied.
		/// </summary>
		public static DataTable Clone(this DataTable source)
		{

			DataTable dest = new DataTable(source.TableName);
			foreach (DataColumn dc in source.Columns)
			{
				dest.Columns.Add(dc.ColumnName, dc.DataType);
			}
			return dest;
		}

		public static XmlElement AppendXMLNode(this DataRow row, XmlElement parentNode, bool compact = true)
		{
			XmlElement thisNode = parentNode.OwnerDocument.CreateElement("DataRow");
			parentNode.AppendChild(thisNode);
			if (compact)
			{
				foreach (DataColumn dc in row.Table.Columns)
				{
					// The column names become attribute names, so they must be valid XML names.
					// Any null value is written as an empty string.
					thisNode.AddAttribute(dc.ColumnName, row.GetString(dc.ColumnName));
				}
			}
			else
			{
				foreach (DataColumn dc in row.Table.Columns)
				{
					XmlElement field = parentNode.OwnerDocument.CreateElement("Field");
					field.AddAttribute("Name", dc.ColumnName);
					field.AddAttribute("Value", row.GetString(dc.ColumnName));

					thisNode.AppendChild(field);
				}
			}
			return thisNode;
		}
	}
}
