/*
 * A UUID tree node that keeps the DataRow it was built from and takes its UUID from that row
 * through GetUUID. When it is built from a DataRowView, only the view's underlying Row is stored.
 */
using System.Data;
using SYTAREX.Extensions;

namespace SYTAREX.UI.Tree;

public class UUIDRecordTreeNode : UUIDTreeNode
{
    #region Fields

    private DataRow _dr;

    #endregion

    #region Constructors

    public UUIDRecordTreeNode(DataRow dr, string text = "", Image Image = null!)
        : base(dr.GetUUID(), text, Image) =>
        DataRow = dr;

    public UUIDRecordTreeNode(DataRowView dr, string text = "", Image Image = null!)
        : base(dr.GetUUID(), text, Image) =>
        DataRow = dr.Row;

    #endregion

    #region Public Properties

    public DataRow DataRow
    {
        get => _dr;
        set => _dr = value;
    }

    #endregion
}
