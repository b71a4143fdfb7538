/*
 * Holds the SQL steps that read and build the node tree. Each runs on a connection the caller has
 * opened, and inside the caller's transaction where one is passed, so Computer.Create can chain
 * them and roll them back together. Scalar lookups turn a missing row, NULL or non-int result into
 * 0, except the default class id, which falls back to 5.
 */
using System;
using System.Data;
using Microsoft.Data.SqlClient;
using System.Linq;

namespace Mimerex.AssetWebService
{
    public class NodeRepository
    {
        public enum NodeClass
        {
            Templates = 3,
            ComputerSet = 6
        }

        public enum PropertyKindCode
        {
            ComputerName = 3
        }

        public static Computer GetComputerByName(SqlConnection con, string computerName, string computerNameWithoutDomain = null)
        {
            Computer comp = null;
            // Selects computer-class nodes whose property with no ParentNodeId and kind code 3
            // (the value of PropertyKindCode.ComputerName) equals either name, lowering both sides
            // for a case-insensitive match. The datalength test also demands equal byte length,
            // which keeps out values that differ only by trailing spaces that the = comparison
            // would ignore.
            using (SqlCommand cmd = new SqlCommand(
                @"
                select 
                    n.intNodeId, 
                    n.bolHidden,
                    case when nd.NodeId is not null then 1 else 0 end bolScrapped
                from tblNode n
                    join tblClass c on c.intClassId=n.lintClassId and c.bComputer=1
                    join tblProperty p on p.lintNodeId=n.intNodeId and p.ParentNodeId is null
                    join tblKind k on k.intKindId=p.lintKindId and k.intKindCode=3
                    left join vNodeDisposed nd on nd.NodeId=n.intNodeId
                where (lower(p.txtValue)=@name and datalength(@name)=datalength(p.txtValue))
                    or (lower(p.txtValue)=@shortname and datalength(@shortname)=datalength(p.txtValue))
                order by n.bolHidden + isnull(nd.NodeId, 1), p.txtValue desc", con))
            {
                cmd.Parameters.Add("@name", SqlDbType.NVarChar, 255).Value = computerName.ToLower();
                cmd.Parameters.Add("@shortname", SqlDbType.NVarChar, 255).Value =
                    computerNameWithoutDomain == null ? (object)null : computerNameWithoutDomain.ToLower();
                // The sort key is bolHidden plus the disposed node id, or 1 when the node is not
                // disposed. An active node scores 1, a hidden one 2, and a disposed node with id
                // 500 scores 500 or 501, so active matches come first. Ties go by value
                // descending, which puts "pc01.corp" ahead of "pc01".
                using (var dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        comp = new Computer();
                        comp.NodeId = (int)dr["intNodeId"];
                        comp.Hidden = (bool)dr["bolHidden"];
                        comp.Scrapped = ((int)dr["bolScrapped"]) == 1;
                    }
                    // A second row that is itself neither hidden nor scrapped means the name fits
                    // more than one active computer, so MoreComputersFound is thrown. A single
                    // row, or an inactive second row, leaves the first row's result.
                    if (dr.Read())
                    {
                        // pokud najdeme vice ne jeden z nichž je pouze jeden aktivni (= nesmazany a nezrusený)
                        // tak nemůžem jednoznačně určit počítač, u kterého se provedla detekce
                        if (((bool)dr["bolHidden"] == false) && (((int)dr["bolScrapped"]) != 1))
                            throw new AmWsException(AmWsException.Type.MoreComputersFound, computerName);
                    }
                }
            }
            return comp;
        }

        /// <summary>
        /// Returns the first visible, not scrapped node of class 29, or creates one named from
        /// tblDict, with the icon of kind code 60 and a tblNodeParent row pointing to itself. The
        /// insert runs in the caller's transaction, so a rollback removes the folder again.
        /// </summary>
        public static int FindOrCreateFolderForNewComputers(SqlConnection con, SqlTransaction trans)
        {
            using (var cmd = new SqlCommand(
                @"declare @folderId int
select @folderId = intNodeId from vNodeClass where lintClassId = 29 and bolHidden = 0 and bolScrapped = 0

if (@folderId is null)
begin
    declare @name nvarchar(255)
    select @name = txtText from tblDict where lintClassId = 29
    declare @nIconId int
    select @nIconId = lintIconId from tblKind where intKindCode=60
    
    insert into tblNode (lintIconId, intState, txtName, bolHidden, lintClassId, bolAutoUpdate, bolIgnoreDifferences, txtPath)
        values (@nIconId, 128, @name, 0, 29, 0, 0, '')

    select @folderId = SCOPE_IDENTITY()

    insert into tblNodeParent (lintNodeId,lintParentNodeId) VALUES (@folderId, @folderId)
end
select @folderId", con, trans))
            {

                var folderId = cmd.ExecuteScalar() as int?;

                return folderId ?? 0;
            }
        }

        public static int CreateComputerSet(SqlConnection con, SqlTransaction trans, int createParentNodeId, string name, int computerSetId)
        {
            return CreateNodeByTemplate(con, trans, createParentNodeId, name, (int)NodeClass.ComputerSet, computerSetId);
        }

        /// <summary>
        /// Creates a node from the class template through spCreateNodeFromTemplate and takes the
        /// procedure's return value as the new id. A null computerSetId is sent as DBNull, and a
        /// null or non-int result gives 0.
        /// </summary>
        public static int CreateNodeByTemplate(SqlConnection con, SqlTransaction trans, int createParentNodeId, string name, int classId, int? computerSetId = null)
        {
            using (var cmd = new SqlCommand(
                @"
declare @nodeId int
exec @nodeId = spCreateNodeFromTemplate @classId, @name, @parentId, NULL, 0, @computerSetId

select @nodeId", con, trans))
            {
                cmd.Parameters.Add("name", SqlDbType.NVarChar, 255).Value = name;
                cmd.Parameters.Add("parentId", SqlDbType.Int).Value = createParentNodeId;
                cmd.Parameters.Add("classId", SqlDbType.Int).Value = classId;
                cmd.Parameters.Add("computerSetId", SqlDbType.Int).Value = (object)computerSetId ?? DBNull.Value;

                var nodeId = cmd.ExecuteScalar() as int?;

                return nodeId ?? 0;
            }
        }

        /// <summary>
        /// Returns the first property id of the node with the given kind code, or 0 when the node
        /// has none.
        /// </summary>
        public static int GetPropId(SqlConnection con, SqlTransaction trans, int nodeId, int intKindCode)
        {
            using (var cmd = new SqlCommand(
                @"select intPropertyId from tblProperty P
join tblKind K on K.intKindId = P.lintKindId and intKindCode = @intKindCode
where P.lintNodeId = @nodeId", con, trans))
            {
                cmd.Parameters.Add("intKindCode", SqlDbType.Int).Value = intKindCode;
                cmd.Parameters.Add("nodeId", SqlDbType.Int).Value = nodeId;

                var propId = cmd.ExecuteScalar() as int?;

                return propId ?? 0;
            }
        }

        public static void UpdatePropValue(SqlConnection con, SqlTransaction trans, int propId, string value)
        {
            // A property id below 1, which GetPropId returns when nothing matched, makes this do
            // nothing; a null or empty value is stored as NULL.
            if (propId < 1) return;

            using (var cmd = new SqlCommand("exec spUpdatePropertyValue @propId, @value", con, trans))
            {
                cmd.Parameters.Add("propId", SqlDbType.Int).Value = propId;
                cmd.Parameters.Add("value", SqlDbType.NVarChar, 255).Value = string.IsNullOrEmpty(value) ? (object)DBNull.Value : value;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Looks for nodes of the given class that sit under a Templates node through
        /// tblNodeParent. It returns the id of the direct parent when that parent is a ComputerSet;
        /// the left join yields NULL, and so 0, for a template with any other parent.
        /// </summary>
        public static int GetComputerSetTemplateId(SqlConnection con, SqlTransaction trans, int computerClassId)
        {
            using (var cmd = new SqlCommand(String.Format(
                @"select
s.intNodeId
from tblNode n
join tblNodeParent np on np.lintNodeId=n.intNodeId
join tblNode t on t.intNodeId=np.lintParentNodeId and t.lintClassId={0}
left join tblNode s on s.intNodeId=n.lintParentId and s.lintClassId={1}
where n.lintClassId=@classId",
                    (int)NodeClass.Templates, (int)NodeClass.ComputerSet), con, trans))
            {
                cmd.Parameters.Add("classId", SqlDbType.Int).Value = computerClassId;

                var computerSetId = cmd.ExecuteScalar() as int?;
                return computerSetId ?? 0;
            }
        }

        public static int GetDefaultComputerClassId(SqlConnection con, SqlTransaction trans)
        {
            using (var cmd = new SqlCommand("select iPropertyValue from tProperty where sProperty = 'AM.DefaultComputerClass'", con, trans))
            {
                var classId = cmd.ExecuteScalar() as int?;
                // Falls back to class id 5 when the AM.DefaultComputerClass row is missing or its
                // value is NULL.
                return classId ?? 5;
            }
        }

        /// <summary>
        /// Runs the required-property check for the nodes in nodeIds, which Computer.Create fills
        /// with a single id as text.
        /// </summary>
        public static void CalculateRequiredPropertyAlert(SqlConnection con, SqlTransaction trans, string nodeIds, bool recalculateAll = false)
        {
            using (var cmd = new SqlCommand("exec spRequiredPropertyValuesCheck @nodeIds, @recalculateAll", con, trans))
            {
                cmd.Parameters.Add("nodeIds", SqlDbType.VarChar).Value = nodeIds;
                cmd.Parameters.Add("recalculateAll", SqlDbType.Bit).Value = recalculateAll;

                cmd.ExecuteNonQuery();
            }
        }
    }
}
