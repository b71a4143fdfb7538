namespace Gartevo
{
    /// <summary>
    /// HTML pages information for specific reports.
    /// </summary>
    public static class Html
    {
        #region Events reports

        /// <summary>
        /// Row to add the error message information.
        /// </summary>
        public const string PERIODICAL_ERROR_ROW =
            @"<tr>
      <td width=""5%"" height=""30"" align=""middle"" valign=""middle"" style=""text-align: center; font-style: normal; font-weight: normal; font-size: 11px; color: #0C26BB;"">[ID_ERROR]</td>
      <td width = ""10%"" height=""30"" align=""middle"" valign=""middle"" style=""text-align: center; font-style: normal; font-weight: normal; font-size: 11px; color: #0C26BB;""><strong>[REF_ERROR]</strong></td>
      <td width = ""15%"" height=""30"" align=""middle"" valign=""middle"" style=""text-align: center; font-style: normal; font-weight: normal; font-size: 11px; color: #0C26BB;"">[DATE_ERROR]</td>
      <td width = ""70%"" height=""30"" align=""left"" valign=""middle"" style=""text-align: left; font-style: normal; font-weight: normal; font-size: 11px; color: #C51307;"">[MESS_ERROR]</td>		
    </tr>";

        #endregion Events reports

        #region Preventive

        /// <summary>
        /// Start of the table with the data of the preventive maintenance prescribed.
        /// </summary>
        public const string PREV_ACT_START_TABLE =
            @"<table width=""100%"" border=""1"">
      <tbody><tr>
      <td width=""100%"" colspan=""2"" height=""50"" align=""center"" valign=""middle"" bgcolor=""#020736"" style=""text-align: left; font-style: normal; font-weight: normal; font-size: 14px; color: #FFFFFF;"">[PREV_ACT]</td></tr>";

        /// <summary>
        /// Close the row of the element with the data of the preventive maintenance prescribed.
        /// </summary>
        public const string PREV_ACT_END_ROW = "</tr>";

        /// <summary>
        /// End of table with the data of the preventive maintenance prescribed.
        /// </summary>
        public const string PREV_ACT_END_TABLE = "</tr></tbody></table>";

        /// <summary>
        /// Row of the element with the data of the preventive maintenance prescribed.
        /// </summary>
        public const string PREV_ACT_ITEM_ROW =
            @"<td width=""7%"" height=""40"" align=""center"" valign=""middle"" bgcolor=""#FDFBF8"" style=""text-align: center; font-style: normal; font-weight: normal; font-size: 12px;"">[ID]</td>
        <td width=""93%"" height=""40"" align=""center"" valign=""middle"" style=""text-align: left; font-style: normal; font-weight: normal; font-size: 12px;"">[ITEM]</td>";

        #endregion Preventive
    }
}
