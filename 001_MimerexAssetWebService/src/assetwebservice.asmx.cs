/*
 * Serves a SOAP web service to two kinds of client. Detection agents ask when their next detection
 * is due and what it should collect. They then upload the result in parts: BeginDetectionUpload
 * opens a stored session and returns its id, DetectionUploadPart appends data, and
 * DetectionUploadComplete or DetectionUploadCancel ends the session. The data goes to an Azure
 * append blob when a storage connection string is configured, and otherwise to a temp file that is
 * moved into the configured detection folder. Console clients log on with a password, a refresh
 * token or an Azure AD token to get a refresh token, trade it for an access token, and pass that
 * token to the data, audit and custom-app hook methods. Upload state is rebuilt from the session
 * id into _uploadSession on each call, while cancellable queries share the static AsyncOperations
 * table across requests under a lock.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Web.Services;
using System.Xml;
using System.Data;
using System.Configuration;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Metadata;
using Microsoft.Data.SqlClient;
using Mimerex.API.Common;
using Mimerex.API.Common.Model;
using Mimerex.API.Common.Model.CustomApps;
using Mimerex.API.ExternService.WebService.Model;
using Mimerex.Global;
using Mimerex.Global.Connection;
using Mimerex.PortalLibs;
using Mimerex.AssetWebService.Tokens;
using Mimerex.AssetWebService.Helpers;
using Azure.Core;
using Azure.Identity;
using Azure.Storage.Blobs;
using Azure.Storage.Blobs.Models;
using Azure.Storage.Blobs.Specialized;
using NLog;

namespace Mimerex.AssetWebService
{
    [WebService(Namespace = "http://www.mimerex.com/webservices")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class assetwebservice : WebService
    {
        /// <summary>
        /// Static and shared by all requests; it checks the access token on the data, audit and
        /// hook methods, and only GetAccessToken creates these tokens, from a valid refresh token.
        /// </summary>
        private static readonly ITokenProvider accessTokenProvider = new AccessTokenProvider();
        /// <summary>
        /// The three logon methods issue refresh tokens through this provider. LogOnByToken checks
        /// a token and then invalidates it before issuing a new one, and LogOff invalidates it.
        /// </summary>
        private static readonly ITokenProvider refreshTokenProvider = new RefreshTokenProvider();
        /// <summary>
        /// Checks the Azure AD token passed to LogOnByAzureAccessToken before its oid and name
        /// claims are read.
        /// </summary>
        private static readonly ITokenProvider aadTokenProvider = new AADTokenProvider();

        /// <summary>
        /// Maps an operation id (a GUID string) to the token source that can cancel that query. It
        /// is static so that GetDataAsyncCancel, running in another request, can reach a query that
        /// GetDataAsync is still running. Dictionary is not thread-safe, so every access below
        /// locks on the dictionary itself.
        /// </summary>
        private static readonly Dictionary<string, CancellationTokenSource> AsyncOperations =
            new Dictionary<string, CancellationTokenSource>();

        /// <summary>
        /// Most methods trace their entry here, and the catch blocks log the exception before it is
        /// rethrown or wrapped.
        /// </summary>
        public static readonly NLog.Logger log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// The values are compared with tblDetect.lintDetectKindId: 1 gives the "hw" blob tag and a
        /// &lt;hardware&gt; element, and 2 gives the &lt;software&gt; element.
        /// </summary>
        private enum DetectKind
        {
            Hw = 0x1,
            Sw = 0x2
        }

        /// <summary>
        /// The SQL filters on detection methods 5 and 7, which are Auto and Autonomous here, and
        /// UpdateDetectionCreatedDate writes Autonomous as the source method.
        /// </summary>
        private enum DetectMethod
        {
            None = 0x0,
            Direct = 0x1,
            Tcpip = 0x2,
            Share = 0x3,
            Manual = 0x4,
            Auto = 0x5,
            SSH = 0x6,
            Autonomous = 0x7
        }

        /// <summary>
        /// Holds the upload session for the current call only. StartSession creates it in
        /// BeginDetectionUpload, and the later upload calls rebuild it from the session id through
        /// ContinueSession, so each call starts from the stored session data.
        /// </summary>
        private SessionInfo _uploadSession;

        /// <summary>
        /// Agents poll this to learn when their next Auto or Autonomous detection was requested. It
        /// returns a far-future UTC date when nothing is pending.
        /// </summary>
        [WebMethod]
        public DateTime NextScheduledDetection(string auth, string computerName)
        {
            log.Trace("{ComputerName}", computerName);
            try
            {
                if (!AuthCheck(auth))
                {
                    log.Error("AuthenticationFailed");
                    throw new AmWsException(AmWsException.Type.AuthenticationFailed, auth);
                }

                // Only when the property AssetManagement.Agent.CreateNewComputers is true may an
                // unknown computer name create a computer here. BeginDetection and the upload
                // methods always look the name up without creating it.
                int computerId = IsEnableCreateComputer()
                    ? Computer.FindOrCreateByName(computerName)
                    : Computer.FindByName(computerName);

                // Records the time of this agent contact on the node before anything else is read.
                UpdateLastCall(computerId);
                var nexttime = NextScheduledDetection(computerId);
                if (nexttime == null)
                {
                    // Stands for "nothing scheduled". ToUniversalTime treats the unspecified
                    // MaxValue as local time, so the exact value depends on the server's offset,
                    // but it stays at or just below the maximum date and is marked UTC.
                    var dt = DateTime.MaxValue.ToUniversalTime();
                    log.Trace("{Date}", dt);
                    return dt;
                }
                else
                {
                    // SqlClient returns the value with an unspecified kind. Rebuilding it from the
                    // same ticks marks it as UTC without shifting the clock time, so the
                    // serializer sends it with a UTC designator and not the server's offset.
                    nexttime = new DateTime(((DateTime)nexttime).Ticks, DateTimeKind.Utc);
                    log.Trace("{Date}", nexttime.Value);
                    return nexttime.Value;
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                // A bare throw keeps the stack trace, and the exception reaches the agent as a
                // SOAP fault.
                throw;
            }
        }

        /// <summary>
        /// Returns an XML description of what the computer's oldest pending detection should
        /// collect, or null when none is pending (see ComputerDetectionOpts).
        /// </summary>
        [WebMethod]
        public string BeginDetection(string auth, string computerName)
        {
            log.Trace("{ComputerName}", computerName);
            try
            {
                if (!AuthCheck(auth))
                {
                    log.Error("AuthenticationFailed");
                    throw new AmWsException(AmWsException.Type.AuthenticationFailed, auth);
                }

                int computerId = Computer.FindByName(computerName);
                UpdateLastCall(computerId);
                return ComputerDetectionOpts(computerId);
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Opens an upload for the computer's pending detection of the given kind and returns the
        /// session id. The agent must pass that id to DetectionUploadPart, DetectionUploadComplete
        /// or DetectionUploadCancel.
        /// </summary>
        [WebMethod]
        public string BeginDetectionUpload(string auth, string computerName, int detectionKind)
        {
            log.Trace("{ComputerName}, {DetectionKind}", computerName, detectionKind);
            try
            {
                if (!AuthCheck(auth))
                {
                    log.Error("AuthenticationFailed");
                    throw new AmWsException(AmWsException.Type.AuthenticationFailed, auth);
                }

                int computerId = Computer.FindByName(computerName);
                UpdateLastCall(computerId);

                // Expired sessions are removed before a new one is added, so the session store is
                // trimmed on every new upload as well as on each ContinueSession.
                SessionInfo.PurgeOldSessions();

                // This must run before GetDetectionId below, because the detection query reads the
                // node and kind from _uploadSession.
                string uploadUuid = StartSession(computerId, detectionKind);

                // Blob mode is chosen whenever a connection string is found in the app settings or
                // in the Server table. An empty result keeps the upload in a local temp file.
                if (!String.IsNullOrEmpty(GetAzureBlobConnectionString()))
                {
                    string hostname = computerName;
                    // Any kind other than 1 is tagged "sw": 2 gives "sw", and so does 3.
                    string type = detectionKind == (int)DetectKind.Hw ? "hw" : "sw";
                    // The blob is named after the pending detection id, so detection 4711 uses
                    // blob "4711". The same name is found again on each later call because
                    // GetDetectionId runs the same query. If no detection is pending,
                    // NoPendingDetection is thrown after the session was already created.
                    string blobname = GetDetectionId().ToString();

                    BlobContainerClient containerClient = GetAzureBlobContainer();

                    // The status tag starts as "uploading". DetectionUploadPart and
                    // DetectionUploadComplete refuse a blob whose status is anything else, and
                    // completion changes it to "uploaded".
                    var options = new AppendBlobCreateOptions
                    {
                        Tags = new Dictionary<string, string>
                        {
                            { "hostname", hostname ?? "" },
                            { "type",  type ?? "" },
                            { "status",  "uploading" }
                        }
                    };

                    AppendBlobClient blobClient = containerClient.GetAppendBlobClient(blobname);

                    // A blob left by an earlier attempt at the same detection is deleted, so the
                    // new upload starts from an empty append blob.
                    if (blobClient.Exists())
                    {
                        blobClient.Delete();
                    }

                    blobClient.Create(options);
                }

                return uploadUuid;
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Appends one chunk to the open upload. It takes no auth string: the call is tied to an
        /// upload only through the session id returned by BeginDetectionUpload. Chunks are appended
        /// in the order they arrive.
        /// </summary>
        [WebMethod]
        public void DetectionUploadPart(string sessionId, byte[] data, int length)
        {
            log.Trace("{SessionId}, {Length}", sessionId, length);

            // Loads _uploadSession, or throws InvalidSession for an unknown or expired id. It must
            // come first because UpdateLastCall reads NodeId from the session.
            ContinueSession(sessionId);
            UpdateLastCall(_uploadSession.NodeId);

            try
            {
                // Blob or file mode is decided again on each chunk from the current configuration,
                // not from what BeginDetectionUpload saw.
                if (!String.IsNullOrEmpty(GetAzureBlobConnectionString()))
                {
                    // The blob name is looked up again in the database from the session's node and
                    // kind, each time a chunk arrives.
                    string blobname = GetDetectionId().ToString();

                    BlobContainerClient containerClient = GetAzureBlobContainer();

                    try
                    {
                        // Only the first length bytes of data are wrapped. A length larger than
                        // data.Length makes the MemoryStream constructor throw.
                        using (var stream = new MemoryStream(data, 0, length))
                        {
                            AppendBlobClient blobClient = containerClient.GetAppendBlobClient(blobname);

                            // A blob with no status tag is accepted. One whose status is no longer
                            // "uploading", such as an upload that has already completed, gets no
                            // further data.
                            if ((blobClient.GetTags() != null) && (blobClient.GetTags().Value.Tags.ContainsKey("status")))
                            {
                                if (blobClient.GetTags().Value.Tags["status"] != "uploading")
                                {
                                    throw new AmWsException(AmWsException.Type.Unknown, "Blob doesn't have 'uploading' status");
                                }
                            }

                            // Adds the chunk as a new block at the end of the append blob.
                            blobClient.AppendBlock(stream);
                        }
                    }
                    catch (Azure.RequestFailedException ex)
                    {
                        if (ex.ErrorCode == BlobErrorCode.BlobNotFound.ToString())
                        {
                            // Returning here also skips UpdateSession, so the session is not
                            // updated for this chunk.
                            return; // AppendBlock responding with 404 could happen when detection was removed from AM and the client is still uploading data
                        }
                        else
                        {
                            log.Error(ex);
                            throw;
                        }
                    }
                }
                else
                {
                    // FileMode.Append creates the temp file on the first chunk and adds each later
                    // chunk at its end. ContinueSession makes sure the session has a file name
                    // first.
                    using (FileStream stream = File.Open(_uploadSession.FileName, FileMode.Append, FileAccess.Write))
                    {
                        stream.Write(data, 0, length);
                        stream.Close();
                    }
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }

            // Runs only after the chunk was written without an exception, so the session is
            // updated only for chunks that were stored.
            UpdateSession();

            log.Trace("exiting");
        }

        /// <summary>
        /// Ends an upload. In blob mode the status tag is set to "uploaded"; in file mode the temp
        /// file is moved to the detection folder. In both modes the detection row is then marked as
        /// created. The finally block destroys the session even when this fails, so a failed
        /// completion has to be restarted with BeginDetectionUpload.
        /// </summary>
        [WebMethod]
        public void DetectionUploadComplete(string sessionId)
        {
            log.Trace("{SessionId}", sessionId);

            ContinueSession(sessionId);
            UpdateLastCall(_uploadSession.NodeId);

            try
            {
                // Fetched before choosing a branch. When no matching detection is pending,
                // NoPendingDetection is thrown and the session is still destroyed.
                int detectionId = GetDetectionId();

                if (!String.IsNullOrEmpty(GetAzureBlobConnectionString()))
                {
                    string blobname = detectionId.ToString();

                    BlobContainerClient containerClient = GetAzureBlobContainer();

                    try
                    {
                        AppendBlobClient blobClient = containerClient.GetAppendBlobClient(blobname);

                        // The same status check as in DetectionUploadPart, so a blob that is
                        // already "uploaded" cannot be completed a second time.
                        if ((blobClient.GetTags() != null) && (blobClient.GetTags().Value.Tags.ContainsKey("status")))
                        {
                            if (blobClient.GetTags().Value.Tags["status"] != "uploading")
                            {
                                throw new AmWsException(AmWsException.Type.Unknown, "Blob doesn't have 'uploading' status");
                            }
                        }

                        // SetTags replaces the whole tag set. The hostname and type tags survive
                        // only because they are part of the dictionary read back here and written
                        // again.
                        Azure.Response<GetBlobTagResult> getResult = blobClient.GetTags();
                        getResult.Value.Tags["status"] = "uploaded";
                        blobClient.SetTags(getResult.Value.Tags);

                        // Setting dteCreated takes the detection out of every pending query here,
                        // because those queries select rows where dteCreated is null. A later
                        // upload of the same kind therefore finds the next pending detection or
                        // none.
                        UpdateDetectionCreatedDate(detectionId);
                    }
                    catch (Azure.RequestFailedException ex)
                    {
                        if (ex.ErrorCode == BlobErrorCode.BlobNotFound.ToString())
                        {
                            // This return skips UpdateDetectionCreatedDate, so the detection stays
                            // pending; the finally block still destroys the session.
                            return; // blob was deleted in AM and the client wants to finish upload, but there is no place for uploaded content
                        }
                        else
                        {
                            log.Error(ex);
                            throw;
                        }
                    }
                }
                else
                {
                    // Reads the configured folder, adds the tenant subfolder when multitenancy is
                    // on, and creates the folder if needed. It throws when no folder is
                    // configured.
                    string destPath = FinalDetectionLocation;
                    log.Trace("FinalDestinationLocation {Location}", destPath);
                    // Detection 4711 becomes 4711.cxm in that folder.
                    string destFilename = $"{detectionId}.cxm";
                    log.Trace("{Name}", destFilename);
                    string fname = Path.Combine(destPath, destFilename);
                    log.Trace("{Fname}", fname);

                    log.Trace("Moving file: [{FileName}] -> [{fname}]", _uploadSession.FileName, fname);
                    // File.Move throws when the target exists, so an older file for the same
                    // detection is deleted first.
                    if (System.IO.File.Exists(fname))
                    {
                        log.Trace("File [{fname}] exists, deleting...", fname);
                        File.Delete(fname);
                    }

                    File.Move(_uploadSession.FileName, fname);
                    // File access rules are Windows's; elsewhere the file keeps its mode.
                    if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                    {
                        // A moved file keeps the access rules it had in the temp location. Turning
                        // protection off with no rules copied lets the file inherit the rules of
                        // the detection folder instead.
                        var fSecurity = File.GetAccessControl(fname);

                        fSecurity.SetAccessRuleProtection(false, false); //inherits access
                        File.SetAccessControl(fname, fSecurity);
                    }

                    // Marks the detection as created only after the file is in place, so a failed
                    // move leaves the detection pending.
                    UpdateDetectionCreatedDate(detectionId);

                    log.Trace("File moved");
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
            finally
            {
                DestroySession();
            }
            log.Trace("exiting");
        }

        /// <summary>
        /// Returns the blob container for detections and creates it when it is missing. With
        /// multitenancy on, each organization has its own container: organization "org1" gives
        /// "detections-org1".
        /// </summary>
        private BlobContainerClient GetAzureBlobContainer()
        {
            log.Trace("");

            // Tenant-aware container name
            string containerName = Mimerex.Global.Connection.Multitenant.IsEnabled
                                   ? "detections-" + Mimerex.Global.Connection.Multitenant.CurrentTenant.Organization
                                   : "detections";

            // Create the container and return a container client object
            string connectionString = GetAzureBlobConnectionString();

            // The form of the connection string decides how the client signs in.
            BlobServiceClient blobServiceClient;

            // managed identity type of connection string
            if (Uri.TryCreate(connectionString, UriKind.Absolute, out Uri uri))
            {
                // A string that parses as an absolute URI is taken as the account's blob endpoint
                // and signed in through the default Azure credential chain, without interactive
                // browser sign-in.
                var managedIdentityCredential = new DefaultAzureCredential(new DefaultAzureCredentialOptions { ExcludeInteractiveBrowserCredential = true });
                blobServiceClient = new BlobServiceClient(uri, managedIdentityCredential);
            }
            else // standard connection string
            {
                // Any other string is passed as a standard storage connection string.
                blobServiceClient = new BlobServiceClient(connectionString);
            }

            var containerClient = blobServiceClient.GetBlobContainerClient(containerName);
            // Each call checks that the container exists. The check and any creation add storage
            // round trips to each upload call that reaches this method.
            if (!containerClient.Exists())
            {
                // Create the container
                containerClient = blobServiceClient.CreateBlobContainer(containerName);
            }

            return containerClient;
        }

        /// <summary>
        /// Returns the storage connection string: the StorageConnectionString app setting wins when
        /// it is not blank or whitespace. Otherwise the value comes from the service's Server row.
        /// It returns an empty string when both are missing, which callers read as file mode. A
        /// database connection is opened and its version checked even when the app setting is used.
        /// </summary>
        private String GetAzureBlobConnectionString()
        {
            log.Trace("");

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                Db.CheckDbVersion(conn);

                string storageConnectionString = ConfigurationManager.AppSettings["StorageConnectionString"];

                if (String.IsNullOrWhiteSpace(storageConnectionString))
                {
                    // When no row matches or the column is NULL, DBNullToNull and the cast give
                    // null, which the return below turns into "".
                    using (SqlCommand cmd = new SqlCommand("select AutoLoadStorageConString from Server where IsMimerexService = 1", conn))
                    {
                        //Azure Blob storage connection string
                        storageConnectionString = (String)Db.DBNullToNull(cmd.ExecuteScalar());
                    }
                }

                return storageConnectionString ?? String.Empty;
            }
        }

        /// <summary>
        /// Abandons an upload by destroying its session. It does not touch the blob, the temp file
        /// or the detection row directly. A failure while loading the session still destroys
        /// whatever session was set, and is rethrown wrapped as Unknown.
        /// </summary>
        [WebMethod]
        public void DetectionUploadCancel(string sessionId)
        {
            log.Trace("");

            try
            {
                // If the session id is not a valid GUID, _uploadSession stays null and
                // DestroySession in the catch does nothing.
                ContinueSession(sessionId);
                UpdateLastCall(_uploadSession.NodeId);
            }
            catch (Exception e)
            {
                log.Error(e);
                DestroySession();
                throw new AmWsException(AmWsException.Type.Unknown, e);
            }

            DestroySession();
        }

        // AuthCheck() = accept if no agent auth code set, otherwise accept if auth string matches
        private bool AuthCheck(string auth)
        {
            log.Trace("");

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                Db.CheckDbVersion(conn);

                using (SqlCommand cmd = new SqlCommand(
                    "select sPropertyValue from tProperty where sProperty=@propName", conn))
                {
                    cmd.Parameters.Add("@propName", SqlDbType.NVarChar, 255).Value =
                        "AssetManagement.WebServiceAgentAuthCode";
                    cmd.Parameters.Add("@auth", SqlDbType.NVarChar, 255).Value = auth;
                    var code = Db.DBNullToNull(cmd.ExecuteScalar());
                    if (code == null) return true;
                    if ((string)code == auth)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Creates and stores a new session for the node and detection kind, and returns its Guid
        /// in the default hyphenated form, which ContinueSession parses back with new Guid.
        /// </summary>
        private string StartSession(int nodeId, int detectionKind)
        {
            log.Trace("");
            //new session

            _uploadSession = new SessionInfo(nodeId, detectionKind);
            // The session is stored here, so the id returned to the agent can be found by later
            // requests.
            _uploadSession.Create();

            return _uploadSession.Id.ToString();
        }

        /// <summary>
        /// Rebuilds _uploadSession from the id an agent sends. new Guid throws on a malformed or
        /// null id.
        /// </summary>
        private void ContinueSession(string sessionIdStr)
        {
            log.Trace("{SessionId}", sessionIdStr);
            // Expired sessions are purged before the load, so an expired id is handled like an
            // unknown one.
            SessionInfo.PurgeOldSessions();

            Guid newSessionId = new Guid(sessionIdStr);
            log.Trace("{NewSessionId}", newSessionId);

            _uploadSession = new SessionInfo(newSessionId);

            _uploadSession.Load();

            // A NodeId of 0 after Load is treated as "no such session" and reported as
            // InvalidSession with the id the agent sent.
            if (_uploadSession.NodeId == 0)
            {
                log.Warn($"_uploadSession.NodeId == 0, throwing InvalidSessionException");
                throw new AmWsException(AmWsException.Type.InvalidSession, sessionIdStr);
            }


            // A session without a temp file name gets one here, so the file branch of
            // DetectionUploadPart always has a path to append to.
            if (string.IsNullOrEmpty(_uploadSession.FileName))
            {
                log.Trace("_uploadSession.FileName is empty, creating new");

                _uploadSession.CreateNewTempFile();
            }

            log.Trace($"exiting");
        }

        /// <summary>
        /// Stores the changed session state. It does nothing when no session is loaded.
        /// </summary>
        private void UpdateSession()
        {
            log.Trace("entered");
            if (_uploadSession == null)
            {
                log.Trace("upload session is NULL, exiting");
                return;
            }

            _uploadSession.Update();
            log.Trace("exiting");
        }

        /// <summary>
        /// Clearing the field after Destroy makes a second call a no-op.
        /// </summary>
        private void DestroySession()
        {
            log.Trace("entered");
            if (_uploadSession == null)
            {
                log.Trace("_uploadSession is null");
                return;
            }

            _uploadSession.Destroy();
            _uploadSession = null;
            log.Trace("exiting");
        }

        /// <summary>
        /// Marks a pending detection as created, using the database server's UTC time, and records
        /// Autonomous (7) as its source method. An id that matches no row updates nothing and still
        /// commits.
        /// </summary>
        private void UpdateDetectionCreatedDate(int detectionId)
        {
            log.Trace("{DetectionId}", detectionId);
            SqlTransaction tr = null;

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                Db.CheckDbVersion(conn);

                try
                {
                    tr = conn.BeginTransaction();

                    using (SqlCommand cmd = new SqlCommand(
                        "update tblDetect set dteCreated=getutcdate(), DetectSourceMethod=@method where intDetectId=@id",
                        conn, tr))
                    {
                        cmd.Parameters.Add("@method", SqlDbType.Int).Value = (int)DetectMethod.Autonomous;
                        cmd.Parameters.Add("@id", SqlDbType.Int).Value = detectionId;

                        cmd.ExecuteNonQuery();
                    }

                    tr.Commit();
                    return;
                }
                catch (Exception e)
                {
                    // tr is still null if BeginTransaction itself failed, so rollback is attempted
                    // only when a transaction was started. Every failure is rethrown wrapped as
                    // Unknown.
                    if (tr != null) tr.Rollback();

                    log.Error(e);
                    throw new AmWsException(AmWsException.Type.Unknown, e);
                }
            }
        }

        /// <summary>
        /// Finds the pending detection that the current upload belongs to, from the session's node
        /// and kind. It matches only rows not yet created (dteCreated null), with no collector set
        /// (txtCollector null) and with detection method 5 or 7. It throws NoPendingDetection when
        /// none matches, so _uploadSession must be set first.
        /// </summary>
        private int GetDetectionId()
        {
            log.Trace("");
            int detectionId = 0;
            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                Db.CheckDbVersion(conn);

                try
                {
                    using (SqlCommand cmd = new SqlCommand(@"
select TOP 1 
    D.intDetectId 
from tblDetect D
inner join tblDetectOpts DO on DO.lintDetectId=D.intDetectId
where D.dteCreated is null
    and D.lintDetectKindId=@kind
    and D.lintComputerNodeId=@node
    AND D.txtCollector IS NULL
    AND (DO.lintDetectMethodId=5 OR DO.lintDetectMethodId=7)",
                        conn))
                    {
                        cmd.Parameters.Add("@kind", SqlDbType.Int).Value = _uploadSession.DetectionKind;
                        cmd.Parameters.Add("@node", SqlDbType.Int).Value = _uploadSession.NodeId;
                        var val = Db.DBNullToNull(cmd.ExecuteScalar());
                        if (val == null)
                        {
                            string errorDetails = $"DetectKind: {_uploadSession.DetectionKind}, NodeId: {_uploadSession.NodeId}";
                            log.Error("NoPendingDetection {Details}", errorDetails);
                            throw new AmWsException(AmWsException.Type.NoPendingDetection, errorDetails);
                        }
                        else if (val is Int32)
                        {
                            // A boxed int unboxes through the int? cast. An id of 0 is rejected as
                            // if it were missing, and any non-int value raises ArgumentException.
                            int result = (val as int?).GetValueOrDefault();
                            if (result == 0)
                            {
                                throw new ArgumentNullException();
                            }
                            else
                            {
                                detectionId = result;
                            }
                        }
                        else
                        {
                            throw new ArgumentException();
                        }
                    }

                    return detectionId;
                }
                catch (Exception e)
                {
                    log.Error(e);
                    // Every exception above, NoPendingDetection included, is logged here as well
                    // and rethrown unchanged.
                    throw;
                }
            }
        }

        /// <summary>
        /// Reads the folder from the active Server row each time it is accessed. It expands
        /// environment variables, appends the tenant's organization name when multitenancy is on,
        /// and creates the folder. For example "%DATA%\Detections" with organization "org1" becomes
        /// the expanded path plus "\org1".
        /// </summary>
        private string FinalDetectionLocation
        {
            get
            {
                log.Trace("");
                string path = default(string);
                try
                {
                    using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                    {
                        conn.Open();
                        Db.CheckDbVersion(conn);
                        using (SqlCommand cmd =
                               new SqlCommand
                                   (
                                       "select AutoLoadFolder from Server where IsMimerexService=1 and AutoLoadActive=1",
                                       conn))
                        {
                            path = (String)Db.DBNullToNull(cmd.ExecuteScalar());
                            // A NULL column and an empty string both stop here with a settings
                            // error, before any folder is created.
                            if (String.IsNullOrEmpty(path))
                            {
                                throw new Exception(
                                    "Error in settings: folder for detections is not set (WA - Admin - AM - Settings - Detection - Loading files)");
                                }

                            if (path.Contains('%')) path = Environment.ExpandEnvironmentVariables(path);
                        }
                    }

                    if (Mimerex.Global.Connection.Multitenant.IsEnabled)
                    {
                        path += $"\\{Mimerex.Global.Connection.Multitenant.CurrentOrganizationName}";
                    }

                    // Create the directory if it does not exist.
                    if (!Directory.Exists(path))
                    {
                        // CreateDirectory also creates missing parent folders, so a new tenant
                        // subfolder and its base folder are created in one call.
                        Directory.CreateDirectory(path);
                    }
                }
                catch (Exception e)
                {
                    log.Error(e);
                    throw;
                }

                return path;
            }
        }

        /// <summary>
        /// Builds a path under the machine's common application data folder with a fixed relative
        /// folder. Unlike FinalDetectionLocation, it does not read the database or create the
        /// folder.
        /// </summary>
        private string DefaultFinalDetectionLocation
        {
            get
            {
                log.Trace("");
                string path =
                    Path.Combine (Environment.GetFolderPath (Environment.SpecialFolder.CommonApplicationData),
                        @"ALC\MIMEREX Asset Management Collector\Detections");
                return path;
            }
        }

        /// <summary>
        /// Builds the options document for the computer's oldest pending detection, chosen by
        /// request date. Unlike the other pending queries, this one does not filter on detection
        /// method. It returns null when no row is pending.
        /// </summary>
        private string ComputerDetectionOpts(int nodeId)
        {
            log.Trace("{NodeId}", nodeId);
            string strdoc = null;
            try
            {
                using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    Db.CheckDbVersion(conn);

                    using (SqlCommand cmd =
                           new SqlCommand (@"select TOP 1 D.lintDetectKindId, bolSwFull, txtSwInclude, txtSwExclude from tblDetect D
inner join tblDetectOpts DO on DO.lintDetectId = D.intDetectId
where D.lintComputerNodeId=@node and D.dteCreated IS NULL
order by D.dteRqCreated asc", conn))
                    {
                        cmd.Parameters.Add("@node", SqlDbType.Int).Value = nodeId;
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                XmlDocument doc = new XmlDocument();

                                XmlDeclaration xmldecl = doc.CreateXmlDeclaration("1.0", "utf-8", "no");
                                doc.AppendChild(xmldecl);

                                XmlElement pe = doc.CreateElement("detection");
                                doc.AppendChild(pe);

                                // The cast throws if lintDetectKindId is NULL. A kind other than 1
                                // or 2 gives a bare <detection/> element with no child.
                                var dKind = (DetectKind)(int)dr["lintDetectKindId"];

                                if (dKind == DetectKind.Sw)
                                {
                                    XmlElement swe = doc.CreateElement("software");
                                    XmlAttribute swt = doc.CreateAttribute("type");
                                    // A NULL bolSwFull becomes null here and is treated like false
                                    // below.
                                    var swFull = Db.DBNullToNull (dr["bolSwFull"]) as bool?;
                                    // Only an explicit true gives type="full", so NULL and false
                                    // both give "normal".
                                    if (swFull == null || !(bool)swFull)

                                        swt.Value = "normal";
                                    else
                                        swt.Value = "full";
                                    swe.Attributes.Append(swt);


                                    var swInclude = Db.DBNullToNull (dr["txtSwInclude"]) as string;
                                    var swExclude = Db.DBNullToNull (dr["txtSwExclude"]) as string;

                                    XmlElement sw_inc_e = doc.CreateElement("include");
                                    // A NULL include list leaves the element empty, and so does a
                                    // NULL exclude list.
                                    sw_inc_e.InnerText = swInclude;
                                    swe.AppendChild(sw_inc_e);

                                    XmlElement sw_exc_e = doc.CreateElement("exclude");
                                    sw_exc_e.InnerText = swExclude;
                                    swe.AppendChild(sw_exc_e);

                                    pe.AppendChild(swe);
                                }
                                else if (dKind == DetectKind.Hw)
                                {
                                    XmlElement hwe = doc.CreateElement("hardware");
                                    pe.AppendChild(hwe);
                                }

                                // The document's InnerXml includes the XML declaration. For a full
                                // software detection with include "a" and no exclude list, the
                                // result is the declaration followed by detection > software
                                // type="full" with include "a" and an empty exclude element.
                                strdoc = doc.InnerXml;
                            }

                            dr.Close();
                        }
                    }

                    return strdoc;
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Stores the server's UTC time as the node's last agent contact. An id that matches no
        /// node updates nothing and raises no error.
        /// </summary>
        private void UpdateLastCall(int id)
        {
            log.Trace("{Id}", id);
            try
            {
                using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    Db.CheckDbVersion(conn);

                    using (SqlCommand cmd =
                           new SqlCommand
                               (
                                   "update tblNode set LastAgentWSContact=GETUTCDATE() where intNodeId=@node",
                                   conn))
                    {
                        cmd.Parameters.Add("@node", SqlDbType.Int).Value = id;

                        cmd.ExecuteNonQuery();
                        log.Trace("CMD executed...");
                    }
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }

            log.Trace("exiting");
        }

        /// <summary>
        /// Returns the earliest request date among the node's pending Auto or Autonomous
        /// detections. It returns null when none exists, because ExecuteScalar then returns null
        /// and DBNullToNull turns DBNull into null as well.
        /// </summary>
        private DateTime? NextScheduledDetection(int id)
        {
            log.Trace("{Id}", id);
            try
            {
                using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    Db.CheckDbVersion(conn);

                    using (SqlCommand cmd =
                           new SqlCommand(@"select top 1 d.dteRqCreated
from tblDetect d
    join tblDetectOpts do on do.lintDetectId=d.intDetectId
where d.lintComputerNodeId=@id
	and d.dteCreated is null
    and do.lintDetectMethodId in (5,7)  --Automaticky, Autonomni agent
order by d.dteRqCreated asc", conn))

                    {
                        cmd.Parameters.Add("@id", SqlDbType.Int).Value = id;
                        var ret = (DateTime?)Db.DBNullToNull(cmd.ExecuteScalar());
                        log.Trace("{Date}", ret.ToString());
                        return ret;
                    }
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Writes an audit record on behalf of the console user named in the access token. The
        /// client's host address is added as one more property, and the properties go to the audit
        /// log as key/value pairs.
        /// </summary>
        [WebMethod]
        public void LogAuditRecord(
            string accessToken,
            int messageType,
            KeyValue[] properties)
        {
            log.Trace("");
            CheckAllowConsoleConnection();

            try
            {
                // Any validation failure is reported as InvalidAADToken, whatever kind of token
                // was passed.
                accessTokenProvider.Validate(accessToken);
            }
            catch (Exception e)
            {
                log.Warn("Invalid AAD token", e);
                throw new AmWsException(AmWsException.Type.InvalidAADToken, e);
            }

            try
            {
                // A missing or non-numeric PersonId claim makes int.Parse throw, which the catch
                // below reports as ApiOperation.
                int personId = int.Parse(Jwt.Jwt.GetClaim(accessToken, "PersonId"));

                ApiUtils.SetApiContext(personId:personId);

                var props = properties
                    .Concat(new[] { new KeyValue { Key = "WS client address", Value = Context.Request.UserHostAddress } })
                    .Select(item => new KeyValuePair<string, string>(item.Key, item.Value));

                // messageType is cast without a range check, so a number outside the enum is
                // passed on as is.
                Mimerex.API.Common.AuditLog.LogAuditRecord(type: (AuditLog.MessageType)messageType, props: props, addConnectionInfo: false);
            }
            catch (Exception e)
            {
                log.Error(e);
                throw new AmWsException(AmWsException.Type.ApiOperation, "Exception during LogAuditRecord", e);
            }
        }

        /// <summary>
        /// Reads the property that lets unknown computers be created. A missing value counts as
        /// false. The transaction is only used to read the property and is disposed without a
        /// commit.
        /// </summary>
        private bool IsEnableCreateComputer()
        {
            log.Trace("");
            try
            {
                using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    Db.CheckDbVersion(conn);

                    bool isEnable = false;
                    using (SqlTransaction tr = conn.BeginTransaction())
                    {
                        isEnable = Db.GetBoolPropertyValue("AssetManagement.Agent.CreateNewComputers", conn, tr) ?? false;
                    }

                    return isEnable;
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Throws ConsoleConnectionIsDisabled when the database property turns console access off.
        /// The console methods call this before they check tokens.
        /// </summary>
        private void CheckAllowConsoleConnection()
        {
            log.Trace("");
            try
            {
                using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    ApiUtils.SetApiContext(conn);
                    if (!DbProperty.AssetWebserviceAllowConsoleConnection)
                    {
                        log.Warn("Console connection via WS is disabled");
                        throw new AmWsException(AmWsException.Type.ConsoleConnectionIsDisabled);
                    }
                }

                // Runs after the using block has closed the connection that was just given to
                // SetApiContext.
                ApiUtils.SetApiContext();
            }
            catch (Exception e)
            {
                log.Error(e);
                // Its own exceptions pass through unchanged, and anything else, such as a SQL
                // failure, is wrapped as SqlExecution.
                if (e is AmWsException) { throw; }
                throw new AmWsException(AmWsException.Type.SqlExecution, e);
            }
        }

        /// <summary>
        /// Logs on with a user name and password and returns a refresh token, not an access token;
        /// the client then calls GetAccessToken. Each failed step is logged as an unsuccessful
        /// "Forms" login before AuthenticationFailed or InsufficentPermissionToLogIn is thrown.
        /// </summary>
        [WebMethod]
        public string LogOn(string userName, string pswd)
        {
            log.Trace("{UserName}", userName);
            CheckAllowConsoleConnection();

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                try
                {
                    conn.Open();
                    ApiUtils.SetApiContext(conn);
                    Db.CheckDbVersion(conn);

                    bool authorized;
                    // A person id of 0 means the user name is unknown. Otherwise the out flag
                    // picks the check below: true checks the password against Active Directory,
                    // and false checks the stored password.
                    var personId = WebPerson.AuthorizeUser (conn, null, userName, out authorized);
                    if (personId == 0)
                    {
                        authorized = false;
                    }
                    else if (authorized)
                    {
                        authorized = WebPerson.AuthenticateWithAD(personId, pswd, conn, null);
                    }
                    else
                    {
                        authorized = WebPerson.CheckPassword(personId, pswd, conn, null);
                    }

                    if (!authorized)
                    {
                        AuditLogHelper.LogUnsuccessfulLogin(userName, "Forms");
                        throw new AmWsException(AmWsException.Type.AuthenticationFailed, userName);
                    }

                    // The cached rights are cleared so the role check below reads the user's
                    // current rights.
                    PersonRights.ClearUserRightsCache (personId);

                    if (!PersonRights.HaveAnyAssetManagementRole (personId, isPublic: true))
                    {
                        AuditLogHelper.LogUnsuccessfulLogin(userName, "Forms");
                        throw new AmWsException(AmWsException.Type.InsufficentPermissionToLogIn, userName);
                    }

                    AuditLogHelper.LogSuccessfulLogin(userName, "Forms");

                    return refreshTokenProvider.Create(personId);
                }
                catch (Exception e)
                {
                    log.Error(e);
                    if (e is AmWsException) { throw; }
                    throw new AmWsException(AmWsException.Type.SqlExecution, e);
                }
            }
        }

        /// <summary>
        /// Swaps a valid refresh token for a new one. The old token is invalidated before the claim
        /// and role checks, so a failure after that point leaves the client without a valid refresh
        /// token.
        /// </summary>
        [WebMethod]
        public string LogOnByToken(string refreshToken)
        {
            log.Trace("");
            CheckAllowConsoleConnection();

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                try
                {
                    conn.Open();
                    ApiUtils.SetApiContext(conn);

                    refreshTokenProvider.Validate(refreshToken);

                    // Invalidate previous refresh token
                    refreshTokenProvider.Invalidate(refreshToken);

                    // A missing PersonId claim is reported as InvalidExpiredRefreshToken.
                    int personId = int.Parse(Jwt.Jwt.GetClaim(refreshToken, "PersonId")
                                                    ?? throw new AmWsException(AmWsException.Type.InvalidExpiredRefreshToken));

                    Db.CheckDbVersion(conn);
                    PersonRights.ClearUserRightsCache(personId);

                    if (!PersonRights.HaveAnyAssetManagementRole(personId, isPublic: false))
                    {
                        throw new AmWsException(AmWsException.Type.InsufficentPermissionToLogIn, $"PersonID: {personId}");
                    }

                    return refreshTokenProvider.Create(personId);
                }
                catch (Exception e)
                {
                    log.Error(e);
                    if (e is AmWsException) { throw; }
                    throw new AmWsException(AmWsException.Type.SqlExecution, e);
                }
            }
        }

        /// <summary>
        /// Logs on with an Azure AD token: the token's oid claim must match a person's
        /// AzureAdObjectId. On success it returns a refresh token from the same provider as LogOn,
        /// and each failure path logs an unsuccessful login.
        /// </summary>
        [WebMethod]
        public string LogOnByAzureAccessToken(string aadToken)
        {
            log.Trace("");
            CheckAllowConsoleConnection();

            ApiUtils.SetApiContext();

            string azureObjectId = null;
            string userName = null;

            try
            {
                aadTokenProvider.Validate(aadToken);

                azureObjectId = Jwt.Jwt.GetClaim(aadToken, "oid");

                userName = Jwt.Jwt.GetClaim(aadToken, "name");
            }
            catch (Exception e)
            {
                // userName is still null here if validation failed before the name claim was read,
                // so the failed login is logged without a name.
                AuditLogHelper.LogUnsuccessfulLogin(userName, "Azure Active Directory");
                throw new AmWsException(AmWsException.Type.InvalidAADToken, e);
            }

            // This runs outside the try blocks, so a database failure during the lookup reaches
            // the client without being wrapped.
            var personId = GetPersonByAzureId(azureObjectId);

            // Only a positive id, meaning a person that is active, enabled and not hidden, goes on
            // to the role check. The connection declared next is disposed when this block ends.
            if (personId > 0)
            {
                using SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString);
                try
                {
                    conn.Open();
                    ApiUtils.SetApiContext(conn);

                    Db.CheckDbVersion(conn);

                    PersonRights.ClearUserRightsCache(personId);

                    if (!PersonRights.HaveAnyAssetManagementRole(personId, isPublic: false))
                    {
                        AuditLogHelper.LogUnsuccessfulLogin(userName, "Azure Active Directory");
                        throw new AmWsException(AmWsException.Type.InsufficentPermissionToLogIn, $"PersonID: {personId}");
                    }

                    AuditLogHelper.LogSuccessfulLogin(userName, "Azure Active Directory");

                    return refreshTokenProvider.Create(personId);
                }
                catch (Exception e)
                {
                    log.Error(e);
                    if (e is AmWsException) { throw; }
                    throw new AmWsException(AmWsException.Type.SqlExecution, e);
                }
            }
            else
            {
                AuditLogHelper.LogUnsuccessfulLogin(userName, "Azure Active Directory");
                throw new AmWsException(AmWsException.Type.AuthenticationFailed, "User '" + userName + "' not found.");
            }
        }

        /// <summary>
        /// Returns the Azure AD client id and tenant id from the configured app. When no app is
        /// configured, the options come back with both unset. It needs no token and skips the
        /// console-connection check.
        /// </summary>
        [WebMethod]
        public AzureApplicationOptions GetAzureApplicationOptions()
        {
            log.Trace("");

            var options = new AzureApplicationOptions();

            if (AADConfig.App != null)
            {
                options.ApplicationId = AADConfig.App?.AppConfig.ClientId;
                options.TenantId      = AADConfig.App?.AppConfig.TenantId;
            }

            return options;
        }

        /// <summary>
        /// Returns the id of the person linked to the Azure object id who is not removed, disabled
        /// or hidden, or 0 when none is found. ExecuteScalar gives null for no row, and the cast
        /// then yields 0.
        /// </summary>
        private static int GetPersonByAzureId(string azureObjectId)
        {
            log.Trace("{AzureObjectId}", azureObjectId);
            int personId;

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                try
                {
                    conn.Open();
                    Db.CheckDbVersion(conn);

                    using (SqlCommand cmd =
                           new SqlCommand(
                               "select iPersonId from tPerson where AzureAdObjectId=@azureObjectId and dPersonRemoved IS NULL and bPersonAccountDisabled = 0 and bHidden = 0",
                               conn, default))
                    {
                        cmd.Parameters.Add("@azureObjectId", SqlDbType.NVarChar).Value = azureObjectId;
                        personId = (int?)cmd.ExecuteScalar() ?? 0;
                    }
                }
                catch (Exception e)
                {
                    log.Error(e);
                    throw;
                }
            }

            return personId;
        }

        /// <summary>
        /// Invalidates only the refresh token. Access tokens already issued from it are not touched
        /// by this call.
        /// </summary>
        [WebMethod]
        public void LogOff(string refreshToken)
        {
            log.Trace("");
            CheckAllowConsoleConnection();
            refreshTokenProvider.Invalidate(refreshToken);
        }

        /// <summary>
        /// Issues an access token for the person in a valid refresh token. The refresh token is not
        /// invalidated, so it can be used again while it stays valid.
        /// </summary>
        [WebMethod]
        public string GetAccessToken(string refreshToken)
        {
            log.Trace("");

            CheckAllowConsoleConnection();

            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                try
                {
                    conn.Open();
                    ApiUtils.SetApiContext(conn);

                    Db.CheckDbVersion(conn);
                    refreshTokenProvider.Validate(refreshToken);

                    int personId = int.Parse(Jwt.Jwt.GetClaim(refreshToken, "PersonId")
                                                    ?? throw new AmWsException(AmWsException.Type.InvalidExpiredRefreshToken));

                    return accessTokenProvider.Create(personId);
                }
                catch (Exception e)
                {
                    log.Error(e);
                    // Unlike the logon methods, this rethrows the original exception without
                    // wrapping it.
                    throw;
                }
            }
        }

       //getting data from ASSET TABLES
       [WebMethod]
       public string GetDataAsyncStart(string accessToken)
       {
           // Starts the two-step async query protocol. The id returned here must be passed to
           // GetDataAsync, and GetDataAsyncCancel can use it to stop that query from another
           // request.
           log.Trace("");
           CheckAllowConsoleConnection();
           accessTokenProvider.Validate(accessToken);
           // A cancellation source is registered before any query runs, so a cancel can arrive at
           // any point after this call returns.
           var result = Guid.NewGuid().ToString();
           lock (AsyncOperations)
           {
               AsyncOperations[result] = new CancellationTokenSource();
           }
           log.Trace("returning {AsyncOperationId}", result);
           return result;
       }

        /// <summary>
        /// Runs a query under a registered operation id and blocks until it finishes. The entry is
        /// removed whether the query succeeds or fails, so each id can be used only once. A cancel
        /// that arrives before this call has found its entry makes the call fail as an unknown id.
        /// </summary>
        [WebMethod]
        public byte[] GetDataAsync(string accessToken, byte[] query, string asyncOperationId)
        {
            log.Trace("{AsyncOperationId}", asyncOperationId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            CancellationTokenSource operation;
            bool found;
            // Only the lookup runs under the lock. The query runs without it, so other requests
            // can start or cancel operations meanwhile.
            lock (AsyncOperations)
            {
                found = AsyncOperations.TryGetValue(asyncOperationId, out operation);
            }

            if (!found)
            {
                string errorMessage = $"Unknown AsyncOperationId: {asyncOperationId}";
                log.Error(errorMessage);
                throw new AmWsException(AmWsException.Type.Unknown, errorMessage);
            }

            try
            {
                var connectionString = ConnectionStringHelper.ConnectionString;
                // Task.Run moves the async query to a thread-pool thread, and GetResult blocks
                // this request thread until it ends and rethrows its exception.
                var result = Task.Run(async () => await new MimerexRs().GetDataAsync(connectionString, query, operation.Token)).GetAwaiter().GetResult();
                lock (AsyncOperations)
                {
                    AsyncOperations.Remove(asyncOperationId);
                }
                return result;
            }
            catch (Exception e)
            {
                lock (AsyncOperations)
                {
                    AsyncOperations.Remove(asyncOperationId);
                }

                // The source was removed from the table, but this local reference still shows
                // whether a cancel was requested. Only a requested cancel combined with a
                // cancellation-type exception is reported as GetDataAsyncCanceled; anything else
                // becomes SqlExecution.
                if (operation.IsCancellationRequested && IsOperationCancelledTypeException(e))
                {
                    log.Info("Async operation {Id} canceled by user.", asyncOperationId);
                    throw new AmWsException(AmWsException.Type.GetDataAsyncCanceled);
                }
                else
                {
                    log.Error(e);
                    throw new AmWsException(AmWsException.Type.SqlExecution, e);
                }
            }
        }

        /// <summary>
        /// Walks the InnerException chain. For example, an AggregateException wrapping a
        /// TaskCanceledException matches on the second step. A SqlException matches only with the
        /// exact HResult checked here.
        /// </summary>
        private bool IsOperationCancelledTypeException(Exception e)
        {
            while (e != null)
            {
                if (e is TaskCanceledException ||
                    e is OperationCanceledException ||
                   (e is SqlException && e.HResult == unchecked((int)0x80131904))) { return true; }

                e = e.InnerException;
            }

            return false;
        }

        /// <summary>
        /// Signals the operation's token and removes its entry, so a running GetDataAsync stops and
        /// no later call can use the id. An unknown id is ignored without error.
        /// </summary>
        [WebMethod]
        public void GetDataAsyncCancel(string accessToken, string asyncOperationId)
        {
            log.Trace("{AsyncOperationId}", asyncOperationId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            lock (AsyncOperations)
            {
                if (AsyncOperations.TryGetValue(asyncOperationId, out CancellationTokenSource operation))
                {
                    operation.Cancel();
                    AsyncOperations.Remove(asyncOperationId);
                }
            }
        }

        /// <summary>
        /// Runs a serialized query on a new connection and returns the serialized result. Token and
        /// console checks run before the try, so their exceptions are not wrapped as SqlExecution.
        /// </summary>
        [WebMethod]
        public byte[] GetData(string accessToken, byte[] query, bool includeKeyInfo)
        {
            log.Trace("{QueryLength}, {IncludeKeyInfo}", query.Length, includeKeyInfo);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            try
            {
                using (SqlConnection conn = new SqlConnection (ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    return new MimerexRs().GetData (query, conn, includeKeyInfo);
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw new AmWsException(AmWsException.Type.SqlExecution, e);
            }
        }

        //updating data in ASSET TABLES
        [WebMethod]
        public byte[] UpdateData(string accessToken, byte[] data)
        {
            log.Trace("{DataLength}", data.Length);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            try
            {
                using (SqlConnection conn = new SqlConnection (ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    return new MimerexRs().UpdateData (data, conn);
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw new AmWsException(AmWsException.Type.SqlExecution, e);
            }
        }

        /// <summary>
        /// Returns the ProductVersion stored in the Property table of the app's MSI in the
        /// Installers folder. It returns an empty string when the file is missing. For the agent,
        /// when auto-update is off, it returns "0.0.0" without reading the installer.
        /// </summary>
        [WebMethod]
        public string GetAppVersion(string appName)
        {
            log.Trace("{AppName}", appName);

            if (appName == "AssetManagementAgent" && (!IsAmAgentAutoUpdateEnabled()))
            {
                return "0.0.0";
            }

            // An unknown app name maps to "", which gives the path Installers\.msi, and that file
            // is normally absent.
            string path = string.Format(AppDomain.CurrentDomain.BaseDirectory + @"Installers\" + GetMsiInstallerName(appName) + ".msi");

            string version = "";
            if (File.Exists (path))
            {
                using (var msiDatabase  = new Microsoft.Deployment.WindowsInstaller.Database (path))
                {
                    version = (string) msiDatabase.ExecuteScalar ("SELECT `Value` FROM `Property` WHERE `Property` = 'ProductVersion'");
                }
            }

            return version;
        }

        /// <summary>
        /// Reads the whole installer into memory and returns it. It returns null when the file does
        /// not exist.
        /// </summary>
        [WebMethod]
        public byte[] GetAppInstaller(string appName)
        {
            log.Trace("{AppName}", appName);
            Byte[] byteArray = null;

            string path = string.Format(AppDomain.CurrentDomain.BaseDirectory + @"Installers\" + GetMsiInstallerName(appName) + ".msi");

            if (File.Exists(path))
            {
                FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read);
                BinaryReader br = new BinaryReader(fs);
                byteArray = br.ReadBytes((Int32)fs.Length);
                br.Close();
                fs.Close();
            }

            return byteArray;
        }

        /// <summary>
        /// Reads the AMAgent.AutoUpdate property; a missing value counts as false.
        /// </summary>
        private Boolean IsAmAgentAutoUpdateEnabled()
        {
            log.Trace("");
            using (SqlConnection conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open ();
                Db.CheckDbVersion(conn);

                Boolean? isAmAgentAutoUpdateEnabled = Db.GetBoolPropertyValue("AMAgent.AutoUpdate", conn, null);

                return isAmAgentAutoUpdateEnabled ?? false;
            }
        }

        /// <summary>
        /// Maps the two known app names to their installer file names and any other name to "".
        /// </summary>
        private String GetMsiInstallerName(string appName)
        {
            log.Trace("{AppName}", appName);

            switch (appName)
            {
                case "AssetManagementConsole":
                    return "MimerexAssetConsole";

                case "AssetManagementAgent":
                    return "MimerexAssetAgent";

                default:
                    return "";
            }
        }

        /// <summary>
        /// Runs a serialized command with the caller's timeout and returns the integer that
        /// ExecuteQuery produces. Failures are wrapped as SqlExecution.
        /// </summary>
        [WebMethod]
        public int ConExecute(string accessToken, byte[] query, int commandTimeout)
        {
            log.Trace("{QueryLenght}", query.Length);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            try
            {
                using (SqlConnection conn = new SqlConnection (ConnectionStringHelper.ConnectionString))
                {
                    conn.Open();
                    return MimerexRs.ExecuteQuery (query, conn, commandTimeout);
                }
            }
            catch (Exception e)
            {
                log.Error(e);
                throw new AmWsException(AmWsException.Type.SqlExecution, e);
            }
        }

        /// <summary>
        /// Asks the custom-apps layer whether the named interface is active. The API context is
        /// bound to a connection that stays open during the call.
        /// </summary>
        [WebMethod]
        public bool IsInterfaceActivated(
            string accessToken,
            string interfaceName)
        {
            log.Trace("{InterfaceName}", interfaceName);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                return API.AM.CustomApps.IsInterfaceActivated(
                    new API.Common.Model.CustomApps.Requests.IsInterfaceActivatedRequest
                    {
                        Name = interfaceName
                    });
            }
        }

        /// <summary>
        /// Forwards a pending property change to the custom-apps layer and returns its result to
        /// the console. The person id comes from the caller's parameter.
        /// </summary>
        [WebMethod]
        public ObjectPropertyModifyResult OnObjectPropertyModifying(
            string accessToken,
            int propertyId,
            int personId,
            string newValue)
        {
            log.Trace("{PropertyId}, {PersonId}, {NewValue}", propertyId, personId, newValue);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                return API.AM.CustomApps.OnObjectPropertyModifying(
                    new API.Common.Model.CustomApps.Requests.OnObjectPropertyModifyingRequest
                    {
                        NewValue = newValue,
                        PersonId = personId,
                        PropertyId = propertyId
                    });
            }
        }

        /// <summary>
        /// Tells the custom-apps layer that a property change has been made. Nothing is returned to
        /// the console.
        /// </summary>
        [WebMethod]
        public void OnObjectPropertyModified(
            string accessToken,
            int propertyId,
            int personId)
        {
            log.Trace("{PropertyId}, {PersonId}", propertyId, personId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                API.AM.CustomApps.OnObjectPropertyModified(
                    new API.Common.Model.CustomApps.Requests.OnObjectPropertyModifiedRequest
                    {
                        PersonId = personId,
                        PropertyId = propertyId
                    });
            }
        }

        /// <summary>
        /// Forwards a pending move of an object to a new parent and returns the custom-apps result
        /// to the console.
        /// </summary>
        [WebMethod]
        public ObjectMoveResult OnObjectMoving(
            string accessToken,
            int objectId,
            int newParentObjectId,
            int personId)
        {
            log.Trace("{ObjectId}, {NewParentObjectId}, {PersonId}", objectId, newParentObjectId, personId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                return API.AM.CustomApps.OnObjectMoving(
                    new API.Common.Model.CustomApps.Requests.OnObjectMovingRequest
                    {
                        ObjectId = objectId,
                        NewParentObjectId = newParentObjectId,
                        PersonId = personId
                    });
            }
        }

        /// <summary>
        /// Reports a finished move, with the old parent's id, to the custom-apps layer.
        /// </summary>
        [WebMethod]
        public void OnObjectMoved(
            string accessToken,
            int objectId,
            int oldParentObjectId,
            int personId)
        {
            log.Trace("{ObjectId}, {OldParentObjectId}, {PersonId}", objectId, oldParentObjectId, personId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                API.AM.CustomApps.OnObjectMoved(
                    new API.Common.Model.CustomApps.Requests.OnObjectMovedRequest
                    {
                        ObjectId = objectId,
                        OldParentObjectId = oldParentObjectId,
                        PersonId = personId
                    });
            }
        }

        /// <summary>
        /// Passes a ticket change, with its properties string, to the service-desk custom-apps
        /// layer. It goes through the same console and token checks as the other hooks.
        /// </summary>
        [WebMethod]
        public void OnTicketChanged(
            string accessToken,
            int ticketId,
            int personId,
            string properties)
        {
            log.Trace("{TicketId}, {PersonId}", ticketId, personId);
            CheckAllowConsoleConnection();
            accessTokenProvider.Validate(accessToken);

            using (var conn = new SqlConnection(ConnectionStringHelper.ConnectionString))
            {
                conn.Open();
                ApiUtils.SetApiContext(conn);

                API.SD.CustomApps.OnTicketChanged(
                    new API.Common.Model.CustomApps.Requests.OnTicketChangedRequest
                    {
                        TicketId = ticketId,
                        PersonId = personId,
                        Properties = properties
                    });
            }
        }
    }
}
