/*
 * Reads and writes per-user rights for a King configuration in the UserAccess table. It maps each
 * row onto a flat object with nullable permission flags and four invoice ID counters. Every static
 * method opens its own context from DatabaseDAL.Context and disposes it when its using block ends.
 * The two list readers call GetUserName or GetAdministratieCode for each projected row, and each
 * of those calls opens a further context. SaveUserAccessForConfig is an upsert keyed on the user
 * and configuration pair rather than on ID.
 */
using SELVINIA.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// One user's rights for one configuration. Only the readers fill UserName and
    /// AdministratieCode, and the save method does not write them back.
    /// </summary>
    public class KingConfigUserRightDAL
    {
        public long ID { get; set; }
        public long UserID { get; set; }
        public long KingConfigID { get; set; }
        /// <summary>
        /// These flags are nullable, so a database null can reach callers from the list readers.
        /// GetConfigUserRightsByID turns null into false for some flags but passes the workflow and
        /// portal flags through unchanged.
        /// </summary>
        public bool? AccessAdministration { get; set; }
        public bool? SendToKing { get; set; }
        public bool? OwnInvoicesOnly { get; set; }
        public bool? DeleteInvoices { get; set; }
        public bool? CreateNewCreditor { get; set; }
        public bool? ManageWorkflow { get; set; }
        public bool? Workflowapprover { get; set; }
        public bool? DeleteApproveInvoices { get; set; }
        public bool? EditInvoiceApproverList { get; set; }
        public bool? UploadInvoicesViaPortal { get; set; }
        /// <summary>
        /// The counters are non-nullable, so every reader maps a null column to 0. Saving a 0
        /// writes 0 back to the row; it does not keep the stored value.
        /// </summary>
        public long LastInvoiceID { get; set; }
        public long LastSalesInvoiceID { get; set; }
        public long LastUBLInvoiceID { get; set; }
        public long LastUBLSalesInvoiceID { get; set; }
        /// <summary>
        /// This is a field, not a property, and only GetUserAccessByUserID fills it; the other
        /// readers leave it null.
        /// </summary>
        public string AdministratieCode;
        public string UserName { get; set; }
        public string InvoiceEditRights { get; set; }

        /// <summary>
        /// Returns fixed rights for any SELVINIAType other than "MU", including null. Only "MU"
        /// reads the stored row for the UserID and KingConfigID pair.
        /// </summary>
        public static KingConfigUserRightDAL GetConfigUserRightsByID(long UserID, long KingConfigID, string SELVINIAType)
        {
            KingConfigUserRightDAL kingConfigaccess = new KingConfigUserRightDAL();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // Nothing is read from the database on this path. ID, UserID and KingConfigID
                    // stay 0 and the counters stay 0. For example, type "XX" gives
                    // AccessAdministration, SendToKing, DeleteInvoices and EditInvoiceApproverList
                    // true, and every other flag false.
                    if (SELVINIAType != "MU")
                    {
                        kingConfigaccess.CreateNewCreditor = false;
                        kingConfigaccess.DeleteInvoices = true;
                        kingConfigaccess.AccessAdministration = true;
                        kingConfigaccess.OwnInvoicesOnly = false;
                        kingConfigaccess.SendToKing = true;
                        kingConfigaccess.ManageWorkflow = false;
                        kingConfigaccess.Workflowapprover = false;
                        kingConfigaccess.DeleteApproveInvoices = false;
                        kingConfigaccess.EditInvoiceApproverList = true;
                        kingConfigaccess.UploadInvoicesViaPortal = false;
                    }
                    else
                    {
                        // FirstOrDefault returns null when no row matches. That null replaces the
                        // empty object created above, so "MU" callers must handle a null result.
                        // The first six flags are coalesced to false, but Workflowapprover through
                        // UploadInvoicesViaPortal keep any database null.
                        kingConfigaccess = context.GetTable<SQL.UserAccess>().Where(userconfig => userconfig.UserID == UserID && userconfig.KingConfigID == KingConfigID).Select(x => new KingConfigUserRightDAL
                            {
                                CreateNewCreditor = x.CreateNewCreditor ?? false,
                                DeleteInvoices = x.DeleteInvoices ?? false,
                                LastInvoiceID = x.LastInvoiceID ?? 0,
                                LastSalesInvoiceID = x.LastSalesInvoiceID ?? 0,
                                LastUBLInvoiceID = x.LastUBLInvoiceID ?? 0,
                                LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID ?? 0,
                                AccessAdministration = x.AccessConfig ?? false,
                                OwnInvoicesOnly = x.OwnInvoicesOnly ?? false,
                                SendToKing = x.StartJob ?? false,
                                Workflowapprover = x.WorkflowApprover,
                                ManageWorkflow = x.ManageWorkflow,
                                DeleteApproveInvoices = x.DeleteApproveInvoices,
                                EditInvoiceApproverList = x.EditInvoiceApproverList,
                                UploadInvoicesViaPortal = x.UploadInvoicesViaPortal,
                                UserID = x.UserID,
                                KingConfigID = x.KingConfigID,
                                ID = x.ID,
                                InvoiceEditRights = x.InvoiceEditRights
                            }
                        ).FirstOrDefault();
                    }
                }
                catch
                {
                    // A bare throw rethrows and keeps the original stack trace. The using block
                    // still disposes the context.
                    throw;
                }
            }
            return kingConfigaccess;
        }

        /// <summary>
        /// KingConfigID is an int here but is compared with the stored key. The result is ordered
        /// by row ID and is an empty list when the configuration has no rows.
        /// </summary>
        public static List<KingConfigUserRightDAL> GetUserAccessByKingConfigID(int KingConfigID)
        {
            List<KingConfigUserRightDAL> userAccesses = new List<KingConfigUserRightDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // Flags are copied as-is, so a null column stays null here, unlike the "MU"
                    // path of GetConfigUserRightsByID.
                    userAccesses = context.GetTable<SQL.UserAccess>().Where(useracc => useracc.KingConfigID == KingConfigID).OrderBy(useracc => useracc.ID).Select(x => new KingConfigUserRightDAL
                    {
                        ID = x.ID,
                        AccessAdministration = x.AccessConfig,
                        CreateNewCreditor = x.CreateNewCreditor,
                        DeleteInvoices = x.DeleteInvoices,
                        KingConfigID = x.KingConfigID,
                        LastInvoiceID = x.LastInvoiceID == null ? 0 : Convert.ToInt64(x.LastInvoiceID),
                        LastSalesInvoiceID = x.LastSalesInvoiceID == null ? 0 : Convert.ToInt64(x.LastSalesInvoiceID),
                        LastUBLInvoiceID = x.LastUBLInvoiceID == null ? 0 : Convert.ToInt64(x.LastUBLInvoiceID),
                        LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID == null ? 0 : Convert.ToInt64(x.LastUBLSalesInvoiceID),
                        OwnInvoicesOnly = x.OwnInvoicesOnly,
                        SendToKing = x.StartJob,
                        UserID = x.UserID,
                        UserName = GetUserName(x.UserID),
                        Workflowapprover = x.WorkflowApprover,
                        ManageWorkflow = x.ManageWorkflow,
                        DeleteApproveInvoices = x.DeleteApproveInvoices,
                        EditInvoiceApproverList = x.EditInvoiceApproverList,
                        UploadInvoicesViaPortal = x.UploadInvoicesViaPortal
                    }).ToList();
                }
                catch
                {
                    throw;
                }
            }
            return userAccesses;
        }

        /// <summary>
        /// Returns every configuration the user has rights for, ordered by row ID, with the
        /// configuration's AdministratieCode attached.
        /// </summary>
        public static List<KingConfigUserRightDAL> GetUserAccessByUserID(long UserID)
        {
            List<KingConfigUserRightDAL> userAccesses = new List<KingConfigUserRightDAL>();
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    // This is an inner join, so an access row whose KingConfigID has no KingConfig
                    // row is left out of the result.
                    userAccesses = context.GetTable<SQL.UserAccess>().Join(context.GetTable<SQL.KingConfig>(), useracc => useracc.KingConfigID, kingconfig => kingconfig.ID, (useracc, kingconfig) => new { useracc, kingconfig })
                                            .Where(h => h.useracc.UserID == UserID)
                                            .OrderBy(h => h.useracc.ID)
                                            .Select(x => new {x.useracc, x.kingconfig.AdministratieCode} )
                                            .Select(x => new KingConfigUserRightDAL
                                            {
                                                ID = x.useracc.ID,
                                                AccessAdministration = x.useracc.AccessConfig,
                                                CreateNewCreditor = x.useracc.CreateNewCreditor,
                                                DeleteInvoices = x.useracc.DeleteInvoices,
                                                KingConfigID = x.useracc.KingConfigID,
                                                LastInvoiceID = x.useracc.LastInvoiceID == null ? 0 : Convert.ToInt64(x.useracc.LastInvoiceID),
                                                LastSalesInvoiceID = x.useracc.LastSalesInvoiceID == null ? 0 : Convert.ToInt64(x.useracc.LastSalesInvoiceID),
                                                LastUBLInvoiceID = x.useracc.LastUBLInvoiceID == null ? 0 : Convert.ToInt64(x.useracc.LastUBLInvoiceID),
                                                LastUBLSalesInvoiceID = x.useracc.LastUBLSalesInvoiceID == null ? 0 : Convert.ToInt64(x.useracc.LastUBLSalesInvoiceID),
                                                OwnInvoicesOnly = x.useracc.OwnInvoicesOnly,
                                                SendToKing = x.useracc.StartJob,
                                                UserID = x.useracc.UserID,
                                                UserName = GetAdministratieCode(x.useracc.KingConfigID),
                                                Workflowapprover = x.useracc.WorkflowApprover,
                                                ManageWorkflow = x.useracc.ManageWorkflow,
                                                DeleteApproveInvoices = x.useracc.DeleteApproveInvoices,
                                                EditInvoiceApproverList = x.useracc.EditInvoiceApproverList,
                                                UploadInvoicesViaPortal = x.useracc.UploadInvoicesViaPortal,
                                                AdministratieCode = x.AdministratieCode,
                                                InvoiceEditRights = x.useracc.InvoiceEditRights
                                            })
                                            .ToList();
                }
                catch
                {
                    throw;
                }
            }
            return userAccesses;
        }
        /// <summary>
        /// Returns the UserName of the user with this ID. FirstOrDefault gives null when no user
        /// matches, which overwrites the initial empty string.
        /// </summary>
        internal static string GetUserName(long UserID)
        {
            string username = "";
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    username = context.GetTable<SQL.User>().Where(user => user.ID == UserID).Select(user => user.UserName).FirstOrDefault();
                }
                catch
                {
                    throw;
                }
            }
            return username;
        }
        /// <summary>
        /// Returns the AdministratieCode of the configuration with this ID, or null when none
        /// matches, for the same reason as GetUserName.
        /// </summary>
        internal static string GetAdministratieCode(long KingConfigID)
        {
            string AdministratieCode = "";
            using (var context = DatabaseDAL.Context)
            {
                try
                {
                    AdministratieCode = context.GetTable<SQL.KingConfig>().Where(kingconfig => kingconfig.ID == KingConfigID).Select(kingconfig => kingconfig.AdministratieCode).FirstOrDefault();
                }
                catch
                {
                    throw;
                }
            }
            return AdministratieCode;
        }
        
        /// <summary>
        /// Updates the row for ua.UserID and ua.KingConfigID if one exists, and inserts a new one
        /// otherwise. Unlike the readers, there is no catch here; exceptions simply propagate after
        /// the context is disposed.
        /// </summary>
        public static long SaveUserAccessForConfig(KingConfigUserRightDAL ua)
        {
            var useraccess = new SQL.UserAccess();
            long returnvalue = 0;
            using (var context = DatabaseDAL.Context)
            {
                // The match uses only the user and configuration pair, so ua.ID plays no part in
                // choosing which row is updated.
                useraccess = context.GetTable<SQL.UserAccess>().Where(change => change.UserID == ua.UserID && change.KingConfigID == ua.KingConfigID).FirstOrDefault();
                if (useraccess != null)
                {
                    // Every mapped column is overwritten, including with nulls. A caller must load
                    // the current rights first, or the flags it leaves unset will be cleared.
                    useraccess.AccessConfig = ua.AccessAdministration;
                    useraccess.CreateNewCreditor = ua.CreateNewCreditor;
                    useraccess.DeleteInvoices = ua.DeleteInvoices;
                    // KingConfigID and UserID are set to the same values they were matched on, so
                    // the row's key pair never changes here.
                    useraccess.KingConfigID = ua.KingConfigID;
                    useraccess.LastInvoiceID = ua.LastInvoiceID;
                    useraccess.LastSalesInvoiceID = ua.LastSalesInvoiceID;
                    useraccess.LastUBLInvoiceID = ua.LastUBLInvoiceID;
                    useraccess.LastUBLSalesInvoiceID = ua.LastUBLSalesInvoiceID;
                    useraccess.OwnInvoicesOnly = ua.OwnInvoicesOnly;
                    useraccess.StartJob = ua.SendToKing;
                    useraccess.UserID = ua.UserID;
                    useraccess.WorkflowApprover = ua.Workflowapprover;
                    useraccess.ManageWorkflow = ua.ManageWorkflow;
                    useraccess.DeleteApproveInvoices = ua.DeleteApproveInvoices;
                    useraccess.EditInvoiceApproverList = ua.EditInvoiceApproverList;
                    useraccess.UploadInvoicesViaPortal = ua.UploadInvoicesViaPortal;
                    useraccess.InvoiceEditRights = ua.InvoiceEditRights;
                    // Writes the changes made to the tracked row loaded above.
                    context.SubmitChanges();
                    // The update path returns the ID the caller passed in, not the ID read from
                    // the matched row.
                    returnvalue = ua.ID;
                }
                else
                {
                    // UserName and AdministratieCode are not part of the row and are dropped.
                    var userrighttoAdd = new SQL.UserAccess
                    {
                        AccessConfig = ua.AccessAdministration,
                        CreateNewCreditor = ua.CreateNewCreditor,
                        DeleteInvoices = ua.DeleteInvoices,
                        KingConfigID = ua.KingConfigID,
                        LastInvoiceID = ua.LastInvoiceID,
                        LastSalesInvoiceID = ua.LastSalesInvoiceID,
                        LastUBLInvoiceID = ua.LastUBLInvoiceID,
                        LastUBLSalesInvoiceID = ua.LastUBLSalesInvoiceID,
                        OwnInvoicesOnly = ua.OwnInvoicesOnly,
                        StartJob = ua.SendToKing,
                        UserID = ua.UserID,
                        WorkflowApprover = ua.Workflowapprover,
                        ManageWorkflow = ua.ManageWorkflow,
                        DeleteApproveInvoices = ua.DeleteApproveInvoices,
                        EditInvoiceApproverList = ua.EditInvoiceApproverList,
                        UploadInvoicesViaPortal = ua.UploadInvoicesViaPortal,
                        InvoiceEditRights = ua.InvoiceEditRights
                    };
                    context.GetTable<SQL.UserAccess>().InsertOnSubmit(userrighttoAdd);
                    // The new row's ID is read only after SubmitChanges has run the insert.
                    context.SubmitChanges();
                    returnvalue = userrighttoAdd.ID;
                }
            }
            return returnvalue;
        }
    }
}
