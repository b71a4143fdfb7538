/*
 * Finds the tree node of a computer by its name and, when none matches, creates one.
 * FindOrCreateByName tries FindByName first and falls back to Create only on ComputerNotFound, so
 * a hidden or scrapped match comes back as its own error instead of causing a new node. FindByName
 * opens its own connection. Create runs every NodeRepository step on one connection inside one
 * transaction, so a failure at any step leaves no partial folder, set or node behind.
 */
using System;
using System.Web;
using Mimerex.Global.Connection;
using Microsoft.Data.SqlClient;
using Mimerex.Global;

namespace Mimerex.AssetWebService
{
    public class Computer
    {
        public int NodeId { get; set; }
        public bool Hidden { get; set; }
        public bool Scrapped { get; set; }

        /// <summary>
        /// Returns the node id of the computer, creating it if needed; any error from Create
        /// reaches the caller unchanged.
        /// </summary>
        public static int FindOrCreateByName(string computerName)
        {
            int nodeId = 0;
            try
            {
                nodeId = Computer.FindByName(computerName);
            }
            catch (AmWsException ex)
            {
                // Any other AmWsException type is passed on to the caller.
                if (ex.ExceptionType == AmWsException.Type.ComputerNotFound)
                {
                    nodeId = Computer.Create(computerName);
                }
                else
                {
                    throw;
                }
            }

            return nodeId;
        }

        /// <summary>
        /// Matches both the full name and the name cut at its first dot, e.g. "pc01.corp.local" and
        /// "pc01". The first row NodeRepository returns decides, and a hidden or scrapped match is
        /// reported as an exception instead of being returned.
        /// </summary>
        public static int FindByName(string computerName)
        {
            string computerNameWithoutDomain = GetNameWithoutDomain(computerName);

            using (var con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();

                var comp = NodeRepository.GetComputerByName(con, computerName, computerNameWithoutDomain);

                if (comp == null)
                    throw new AmWsException(AmWsException.Type.ComputerNotFound, computerName);

                if (comp.Hidden)
                    throw new AmWsException(AmWsException.Type.ComputerHidden, computerName);

                if (comp.Scrapped)
                    throw new AmWsException(AmWsException.Type.ComputerScrapped, computerName);

                return comp.NodeId;
            }
        }

        public static int Create(string computerName)
        {
            int nodeId = 0;

            using (SqlConnection con = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                con.Open();
                using (SqlTransaction trans = con.BeginTransaction())
                {
                    try
                    {
                        string computerNameToStore = computerName;
                        // Only an explicit false stores the short name; a missing setting (null)
                        // or true keeps the name as given.
                        bool? siteFullNameForComputers = Db.GetBoolPropertyValue("AssetManagement.NewComputer.SiteNameWithDomain", con, trans);
                        if (siteFullNameForComputers.HasValue && siteFullNameForComputers.Value == false)
                        {
                            computerNameToStore = GetNameWithoutDomain(computerName);
                        }

                        // najdeme nebo vytvorime kontejnerovy uzel ve stromu do ktereho to pridame
                        int nodeIdParent = NodeRepository.FindOrCreateFolderForNewComputers(con, trans);

                        // A parent id of 0 skips creation entirely, so nodeId stays 0 and the
                        // check before the commit throws ComputerNotCreated.
                        if (nodeIdParent > 0)
                        {
                            // najdi template a classu pro nové počítače
                            int classId = NodeRepository.GetDefaultComputerClassId(con, trans);
                            int computerSetId = NodeRepository.GetComputerSetTemplateId(con, trans, classId);

                            // v případě existujícího template tak vytvoříme ComputerSet a to použijeme v templatu pro vytvoření nového počítače
                            if (computerSetId > 0)
                            {
                                // When the computer class has a ComputerSet template, a set node
                                // named after the computer is created under the folder and becomes
                                // the parent of the new computer.
                                nodeIdParent = NodeRepository.CreateComputerSet(con, trans, nodeIdParent, computerNameToStore, computerSetId);
                            }

                            // Na nalezeném místě ve stromu vytvořime pomocí spCreateNodeFromTemplate počítač z template s typem classId
                            nodeId = NodeRepository.CreateNodeByTemplate(con, trans, nodeIdParent, computerNameToStore, classId);

                            // Writes the stored name into the computer-name property; if the node
                            // has no such property, GetPropId returns 0 and UpdatePropValue does
                            // nothing.
                            int propId = NodeRepository.GetPropId(con, trans, nodeId, (int)NodeRepository.PropertyKindCode.ComputerName);
                            NodeRepository.UpdatePropValue(con, trans, propId, computerNameToStore);

                            if (nodeId >= 1)
                            {
                                NodeRepository.CalculateRequiredPropertyAlert(con, trans, nodeId.ToString());
                            }
                        }

                        if (nodeId < 1)
                            throw new AmWsException(AmWsException.Type.ComputerNotCreated, computerName);

                        trans.Commit();
                    }
                    catch (Exception)
                    {
                        // Rolls back every step, including a folder just created by
                        // FindOrCreateFolderForNewComputers, before the exception goes on.
                        trans.Rollback();
                        throw;
                    }

                }
            }

            // pokud se vse ok povedlo, vratime ObjectId nove vytvoreneho uzlu
            return nodeId;
        }

        /// <summary>
        /// Returns the part before the first dot, or the whole name when it has none: "pc01.corp"
        /// gives "pc01", and "pc01" stays "pc01".
        /// </summary>
        private static string GetNameWithoutDomain(string computerName)
        {
            int pos = computerName.IndexOf('.');
            if (pos < 0) pos = computerName.Length;
            return computerName.Substring(0, pos);
        }
    }
}
