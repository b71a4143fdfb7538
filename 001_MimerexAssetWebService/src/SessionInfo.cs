/*
 * Keeps one upload session per computer node as a row in AssetDetectionUpload, holding the session
 * Guid, the node, the detection kind and the path of a temporary file. A session starts with the
 * node constructor and Create, which first deletes the node's earlier rows and their files. Later
 * calls rebuild it from its Guid with Load, then use CreateNewTempFile and Update, and end it with
 * Destroy. Each method opens its own connection and runs without a transaction, so row and file
 * changes are not undone together.
 */
using System;
using System.Data;
using System.IO;
using Microsoft.Data.SqlClient;
using Mimerex.Global.Connection;
using Mimerex.Global;

namespace Mimerex.AssetWebService
{
    class SessionInfo
    {
        #region Promenne

        private static readonly NLog.Logger log = NLog.LogManager.GetCurrentClassLogger();

        #endregion

        #region Vlastnosti

        /// <summary>
        /// Guid.Empty until Create assigns it or the Guid constructor sets it.
        /// </summary>
        public Guid Id
        {
            get;
            private set;
        }

        public int NodeId
        {
            get;
            private set;
        }

        /// <summary>
        /// Null until Load reads a stored name or CreateNewTempFile makes one; only Update saves it
        /// to the row.
        /// </summary>
        public string FileName
        {
            get;
            private set;
        }

        public int DetectionKind
        {
            get;
            set;
        }

        #endregion

        #region Konstrukce

        /// <summary>
        /// For a new session; NodeId must be non-zero before Create.
        /// </summary>
        public SessionInfo(int nodeId, int detectionKind)
        {
            this.NodeId = nodeId;
            this.DetectionKind = detectionKind;
        }

        /// <summary>
        /// For an existing session; NodeId stays 0 until Load finds the row.
        /// </summary>
        public SessionInfo(Guid id)
        {
            this.Id = id;
        }

        #endregion

        #region Metody

        public void Create()
        {
            // A session needs a node, and CheckAndDestroy skips node 0, so zero is refused here.
            if (NodeId == 0)
                throw new ArgumentException("NodeId");

            CheckAndDestroy();

            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                Guid id = Guid.NewGuid();

                using (SqlCommand cmd = new SqlCommand("insert into AssetDetectionUpload(Id, ComputerNodeId, DetectionKind) values (@id, @node, @kind)", con))
                {
                    cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = id;
                    cmd.Parameters.Add("@node", SqlDbType.Int).Value = NodeId;
                    cmd.Parameters.Add("@kind", SqlDbType.Int).Value = DetectionKind;

                    cmd.ExecuteNonQuery();

                    // Set only after the insert succeeds, so a failed insert leaves Id unchanged.
                    Id = id;
                }
            }
        }

        /// <summary>
        /// Deletes every temp file recorded for the node, then all its rows. File.Delete ignores a
        /// file that no longer exists, but a file it cannot delete throws and leaves all rows in
        /// place.
        /// </summary>
        private void CheckAndDestroy()
        {
            if (NodeId == 0)
                return;

            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                using (SqlCommand cmd = new SqlCommand("select TempFileName from AssetDetectionUpload where ComputerNodeId=@node", con))
                {
                    cmd.Parameters.Add("@node", SqlDbType.Int).Value = NodeId;
                    SqlDataReader dr = cmd.ExecuteReader();
                    while (dr.Read())
                    {
                        string tempFileName = (string)Db.DBNullToNull(dr["TempFileName"]);
                        if (!String.IsNullOrEmpty(tempFileName))
                            File.Delete(tempFileName);
                    }
                    // Closes the reader before the delete command, since a connection without
                    // multiple active result sets cannot run another command while a reader is
                    // open on it.
                    dr.Close();                    
                };

                using(SqlCommand cmd = new SqlCommand("delete from AssetDetectionUpload where ComputerNodeId=@node", con))
                {
                    cmd.Parameters.Add("@node", SqlDbType.Int).Value = NodeId;
                    cmd.ExecuteNonQuery();
                };
            }
        }

        public static void PurgeOldSessions()
        {
            log.Trace("entered");
            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                using (SqlCommand cmd = new SqlCommand(@"
                    delete from AssetDetectionUpload where
                    ComputerNodeId in 
                    (
	                    select 
		                    C.intNodeId 
	                    from vNodeClass AS C 
	                    WHERE 
		                    C.bComputer=1 AND 
		                    C.bolHidden=0 AND 
		                    C.bolScrapped=0 AND
		                    NOT LastAgentWSContact IS NULL AND
		                    DATEDIFF(N, LastAgentWSContact, GETUTCDATE()) > @timeout
                    )", con))
                {
                    cmd.Parameters.Add("@timeout", SqlDbType.Int).Value = 10;
                    cmd.ExecuteNonQuery();
                    log.Trace("Query executed");
                };
            }
            log.Trace("exiting");
        }

        public void Load()
        {
            log.Trace("entered");
            // Reset first so that an Id with no row leaves NodeId at 0 for the caller to test;
            // FileName and DetectionKind then keep their earlier values.
            NodeId = 0;
            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                using (SqlCommand cmd = new SqlCommand("select * from AssetDetectionUpload where Id=@id", con))
                {
                    cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = Id;
                    SqlDataReader dr = cmd.ExecuteReader();
                    if (dr.Read())
                    {
                        FileName = Db.DBNullToNull(dr["TempFileName"]) as string;
                        NodeId = (int)dr["ComputerNodeId"];
                        DetectionKind = (int)dr["DetectionKind"];
                        log.Trace("Loaded values: FileName: {0}, NodeId: {1}, DetectionKind: {2}", FileName, NodeId, DetectionKind);
                    }
                    dr.Close();
                };
            }

            log.Trace("exiting");
        }

        /// <summary>
        /// Deletes the previous temp file, if one is named, and lets Path.GetTempFileName create a
        /// new empty file with a unique name; the new path lives only in memory until Update runs.
        /// </summary>
        public void CreateNewTempFile()
        {
            log.Trace("entered");
            try
            {
                if (!String.IsNullOrEmpty(FileName))
                {
                    log.Trace("Deleting file: {0}", FileName);
                    File.Delete(FileName);
                }
                FileName = Path.GetTempFileName();
            }
            catch (Exception ex)
            {
                log.Error(ex);
                throw;
            }
            log.Trace("New Filename {0}", FileName);
            log.Trace("exiting");
        }

        /// <summary>
        /// Writes all four fields to the row with this Id; an Id with no row changes nothing.
        /// </summary>
        public void Update()
        {
            log.Trace("entered");
            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                log.Trace("Con opened");

                using (SqlCommand cmd = new SqlCommand("update AssetDetectionUpload set TempFileName=@fname, ComputerNodeId=@node,DetectionKind=@kind  where Id=@id", con))
                {
                    cmd.Parameters.Add("@fname", SqlDbType.NVarChar, 100).Value = FileName;
                    cmd.Parameters.Add("@node", SqlDbType.Int).Value = NodeId;
                    cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = Id;
                    cmd.Parameters.Add("@kind", SqlDbType.Int).Value = DetectionKind;

                    cmd.ExecuteNonQuery();
                    log.Trace("CMD executed");
                };
            }
            log.Trace("exiting");
        }

        /// <summary>
        /// Removes the row first, then the file. File.Exists returns false for a null or missing
        /// path, so a session without a file just loses its row. A failed file delete is logged and
        /// rethrown after the row is already gone.
        /// </summary>
        public void Destroy()
        {
            log.Trace("enteres");
            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                using (SqlCommand cmd = new SqlCommand("delete from AssetDetectionUpload where Id=@id", con))
                {
                    cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = Id;
                    cmd.ExecuteNonQuery();
                };
            }

            if (File.Exists(FileName))
            {
                log.Trace("Deleting file: {0}", FileName);
                try
                {
                    File.Delete(FileName);
                }
                catch (Exception ex)
                {
                    log.Error(ex);
                    throw;
                }
            }
            log.Trace("exiting");
        }
        #endregion
    }
}
