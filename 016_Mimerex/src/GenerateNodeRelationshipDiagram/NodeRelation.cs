/*
 * Loads the set of node relationships to draw for one node, together with each end's name, path
 * and class text. A single SQL batch collects relation rows into a temporary table, and the
 * constructor turns each row of its final join into a NodeRelation added to the list itself. The
 * mode decides how wide the set is. The impact mode keeps only relations of type 2 plus type 1
 * links touching the node. The context mode also walks the tblNode parent tree and all non-type-1
 * relations, then adds links among the nodes already found.
 */
using Microsoft.Data.SqlClient;
using System.Collections.Generic;
using System.Data;

namespace Mimerex.GenerateNodeRelationshipDiagram
{
    /// <summary>
    /// One edge of the diagram: the two node ids, the display data of each end and the line styling
    /// taken from its relation type.
    /// </summary>
    class NodeRelation
    {
        public int BeginNodeId;
        public int EndNodeId;
        public string BeginName;
        public string BeginClass;
        public string BeginPath;
        public string EndName;
        public string EndClass;
        public string EndPath;
        public string LineStyle;
        public string LineColor;
        public bool Directional;
    }

    class NodeRelations : List<NodeRelation>
    {
        public enum Mode { ImpactDiagram, ContextDiagram}

        /// <summary>
        /// Opens its own connection from conString, so it does not depend on any connection the
        /// caller holds; the temporary table lives only for this connection.
        /// </summary>
        public NodeRelations(string conString, int nodeId, Mode mode)
        {
            using (var con = new SqlConnection(conString))
            {
                con.Open();
                using (var cmd = new SqlCommand())
                {
                    cmd.Connection = con;
                    // Each recursive CTE goes one way: TreeRelEnd climbs from the node to its
                    // parents, TreeRelBegin descends to its children, RelationsEnd follows
                    // relations backward into the node and RelationsBeg follows them forward out
                    // of it. Tree edges borrow their styling from the relation type whose behavior
                    // id is 4. The final select uses inner joins, so a relation whose node lacks a
                    // tblNode or tblDict row is not returned.
                    cmd.CommandText = @"
if object_id('tempdb..#rel') is not null drop table #rel
create table #rel (BeginNodeId int, EndNodeId int, LineStyle varchar(32), LineColor varchar(7), Directional bit, Depth int, Done bit default 0)


;with TreeRelEnd(BeginId,EndId,LineStyle,LineColor,Directional,Level) as
(
	select lintParentId,intNodeId,LineStyle,LineColor,Directional,1
	from tblNode
		join NodeRelationType nrt ON nrt.NodeRelationTypeBehaviorId = 4 
	where intNodeId=@nodeId
		and @mode=1

	union all

	select n.lintParentId,n.intNodeId,nrt.LineStyle,nrt.LineColor,nrt.Directional,r.Level+1
	from tblNode n
		join TreeRelEnd r on r.BeginId=n.intNodeId
		join NodeRelationType nrt ON nrt.NodeRelationTypeBehaviorId = 4 
	where n.lintParentId is not null
		and @mode=1
		and (@maxLevel=0 or r.Level<@maxLevel)
),
TreeRelBegin(BeginId,EndId,LineStyle,LineColor,Directional,Level) as
(
	select lintParentId,intNodeId,LineStyle,LineColor,Directional,1
	from tblNode
		join NodeRelationType nrt ON nrt.NodeRelationTypeBehaviorId = 4
	where lintParentId=@nodeId
		and @mode=1

	union all

	select n.lintParentId,n.intNodeId,nrt.LineStyle,nrt.LineColor,nrt.Directional,r.Level+1
	from tblNode n
		join TreeRelBegin r on r.EndId=n.lintParentId
		join NodeRelationType nrt ON nrt.NodeRelationTypeBehaviorId = 4
	where @mode=1
		and (@maxLevel=0 or r.Level<@maxLevel)
),
RelationsEnd (begId, EndId, LineStyle, LineColor, Directional, Level) AS
(
	SELECT NR.BeginNodeId, NR.EndNodeId, nrt.LineStyle,nrt.LineColor, nrt.Directional, 1
	FROM NodeRelation NR
		join NodeRelationType nrt ON nrt.id = NR.NodeRelationTypeId
	WHERE NR.EndNodeId=@nodeId 
		AND NR.RemovedDate IS NULL
		AND (NR.NodeRelationTypeId=2 or (NR.NodeRelationTypeId!=1 and @mode=1))

	UNION ALL

	SELECT NR.BeginNodeId, NR.EndNodeId, nrt.LineStyle,nrt.LineColor,nrt.Directional, R.Level+1
	FROM NodeRelation NR
		JOIN RelationsEnd R ON NR.EndNodeId = R.begId
		join NodeRelationType nrt ON nrt.id = NR.NodeRelationTypeId
	WHERE NR.RemovedDate IS NULL
		and ((@mode=0 and NR.NodeRelationTypeId=2) or
			(@mode=1 and NR.NodeRelationTypeId!=1))
		and (@maxLevel=0 or R.Level<@maxLevel)
),
RelationsBeg (begId, EndId, LineStyle, LineColor, Directional, Level) AS
(
	SELECT NR.BeginNodeId, NR.EndNodeId, nrt.LineStyle,nrt.LineColor,nrt.Directional,1
	FROM NodeRelation NR
		join NodeRelationType nrt ON nrt.id = NR.NodeRelationTypeId
	WHERE NR.BeginNodeId=@nodeId
		AND NR.RemovedDate IS NULL
		AND (NR.NodeRelationTypeId=2 or (NR.NodeRelationTypeId!=1 and @mode=1))

	UNION ALL

	SELECT NR.BeginNodeId, NR.EndNodeId, nrt.LineStyle,nrt.LineColor,nrt.Directional, R.Level+1
	FROM NodeRelation NR
		JOIN RelationsBeg R ON NR.BeginNodeId = R.EndId
		join NodeRelationType nrt ON nrt.id = NR.NodeRelationTypeId
	WHERE NR.NodeRelationTypeId != 1 AND NR.RemovedDate IS NULL
		and ((@mode=0 and NR.NodeRelationTypeId=2) or
			(@mode=1 and NR.NodeRelationTypeId!=1))
		and (@maxLevel=0 or R.Level<@maxLevel)
)

insert #rel
select *,0 from TreeRelBegin
union
select *,0 from TreeRelEnd
union 
select *,0 from RelationsBeg
union
select *,0 from RelationsEnd
union
SELECT NR.BeginNodeId, NR.EndNodeId, nrt.LineStyle,nrt.LineColor,0,1,0
FROM NodeRelation NR
	join NodeRelationType nrt ON nrt.id = NR.NodeRelationTypeId
WHERE NR.NodeRelationTypeId = 1
	and (NR.EndNodeId = @nodeId OR NR.BeginNodeId = @nodeId)
	AND NR.RemovedDate IS NULL

--dopocitani ostatnich vazeb do diagramu
insert #rel (BeginNodeId,EndNodeId,LineStyle,LineColor,Directional)
select
	nr.BeginNodeId,
	nr.EndNodeId,
	nrt.LineStyle,
	nrt.LineColor,
	nrt.Directional
from NodeRelation nr
	join NodeRelationType nrt ON nrt.id=nr.NodeRelationTypeId
where nr.BeginNodeId in (
		select BeginNodeId from #rel
		union
		select EndNodeId from #rel
	)
	and nr.EndNodeId in (
		select BeginNodeId from #rel
		union
		select EndNodeId from #rel
	)
	and not exists(select 1 from #rel r where r.BeginNodeId=nr.BeginNodeId and r.EndNodeId=nr.EndNodeId)
    and @mode=1
	and nr.RemovedDate IS NULL

SELECT 
	r.BeginNodeId, 
	r.EndNodeId,
	r.LineStyle,
	r.LineColor,
	r.Directional,
	nb.txtName BeginName, 
	nb.txtPath BeginPath, 
	db.txtText BeginClass, 
	ne.txtName EndName,
	ne.txtPath EndPath, 
	de.txtText EndClass,
	r.Depth
FROM #rel r
	join tblNode nb on nb.intNodeId=r.BeginNodeId
	join tblDict db on db.lintClassId=nb.lintClassId
	join tblNode ne on ne.intNodeId=r.EndNodeId
	join tblDict de on de.lintClassId=ne.lintClassId";
                    cmd.Parameters.Add("nodeId", SqlDbType.Int).Value = nodeId;
                    // With maxLevel 1 each recursive part stops at its anchor, because Level<1 is
                    // false for level-1 rows, so only direct neighbours are collected; 0 would
                    // remove the depth limit.
                    cmd.Parameters.Add("maxLevel", SqlDbType.Int).Value = 1;
                    cmd.Parameters.Add("mode", SqlDbType.Int).Value = (int)mode;
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Null ids map to 0 and null text columns to null. Directional is cast
                            // directly, so every returned row must carry a non-null bit there,
                            // including rows from the second insert, which take it from the
                            // relation type.
                            var newrel = new NodeRelation()
                            {
                                BeginNodeId = reader["BeginNodeId"] as int? ?? 0,
                                EndNodeId = reader["EndNodeId"] as int? ?? 0,
                                BeginName = reader["BeginName"] as string,
                                BeginClass = reader["BeginClass"] as string,
                                BeginPath = reader["BeginPath"] as string,
                                EndName = reader["EndName"] as string,
                                EndClass = reader["EndClass"] as string,
                                EndPath = reader["EndPath"] as string,
                                LineStyle = reader["LineStyle"] as string,
                                LineColor = reader["LineColor"] as string,
                                Directional = (bool)reader["Directional"]
                            };
                            Add(newrel);
                        }
                    }
                }
            }
        }
    }
}
