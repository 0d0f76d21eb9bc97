/*
 * Holds one user's rights within one King configuration as change-notifying nullable flags, and
 * converts between this model and KingConfigUserRightDAL rows. The load methods are instance
 * methods that ignore the instance they are called on. They build fresh objects from the DAL,
 * write any exception to the console, and return an empty object or list instead. Per-field edit
 * rights travel as a JSON string in the DAL's InvoiceEditRights. They are expanded against the
 * current invoice and split-row field lists, but only under an enterprise license with the custom
 * development active. Saving flattens the model back into a DAL row and serializes those rights.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SELVINIA.Common.Singletons;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using Newtonsoft.Json;

namespace SELVINIA.Common.Model
{
    public class KingConfigUserRight : ObjectBase
    {
        #region Fields

        /// <summary>
        /// The plain auto-properties from here to IgnoreMe raise no change notification, unlike the
        /// backing-field properties further down.
        /// </summary>
        public long ID { get; set; }
        public FullyObservableCollection<WorkflowApproverGroup> ApproverGroupCollection { get; set; }
        public FullyObservableCollection<WorkflowApproverFieldRights> WorkflowApproverFieldRightsCollection { get; set; }
        public bool IsWorkflowEnabled { get; set; }
        public bool IgnoreMe { get; set; }
        private bool? _workflowapprover;
        private bool? _manageWorkflow;
        private bool? _createNewCreditor;
        private bool? _deleteInvoices;
        private bool? _ownInvoicesOnly;
        private bool? _sendToKing;
        private bool? _accessAdministration;
        private bool? _DeleteApproveInvoices;
        private bool? _EditInvoiceApproverList;
        private bool? _UploadInvoicesViaPortal;
        /// <summary>
        /// A public field rather than a property. Of the loaders here, only GetUserAccessByUserID
        /// fills it, and SaveUserAccessForConfig does not copy it into the DAL row.
        /// </summary>
        public string AdministratieCode;

        /// <summary>
        /// The last-seen ids are nullable longs in the model but are narrowed to Int32 on save; see
        /// SaveUserAccessForConfig.
        /// </summary>
        private long? _lastInvoiceID;

        private long? _lastSalesInvoiceID;

        private long? _LastUBLInvoiceID;

        private long? _LastUBLSalesInvoiceID;

        private long _workflowApproverApproverGroup;

        private long _userID;

        private long _kingConfigID;

        private string _UserName;

        public long WorkflowApproverApproverGroup
        {
            get { return _workflowApproverApproverGroup; }
            set
            {
                _workflowApproverApproverGroup = value;

                // The IsNameValid check runs only once the approver flag is known. It receives the
                // property name, the group id as decimal text and the negated approver flag. While
                // Workflowapprover is null the check is skipped, and only the store and the
                // notification happen.
                if (Workflowapprover != null)
                    IsNameValid("WorkflowApproverApproverGroup", Convert.ToString(value),
                        !Convert.ToBoolean(Workflowapprover));


                OnPropertyChanged("WorkflowApproverApproverGroup");
            }
        }

        public long UserID
        {
            get { return _userID; }
            set
            {
                _userID = value;
                OnPropertyChanged("UserID");
            }
        }

        public long KingConfigID
        {
            get { return _kingConfigID; }
            set
            {
                _kingConfigID = value;
                OnPropertyChanged("KingConfigID");
            }
        }



        /// <summary>
        /// DefaultValue is metadata only. The backing field still starts as null, so a new object
        /// reports null for every right, including EditInvoiceApproverList, which is marked true.
        /// </summary>
        [DefaultValue(false)]
        public bool? AccessAdministration
        {
            get { return _accessAdministration; }
            set
            {
                _accessAdministration = value;
                OnPropertyChanged("AccessAdministration");
            }
        }

        [DefaultValue(false)]
        public bool? SendToKing
        {
            get { return _sendToKing; }
            set
            {
                _sendToKing = value;
                OnPropertyChanged("SendToKing");
            }
        }

        [DefaultValue(false)]
        public bool? OwnInvoicesOnly
        {
            get { return _ownInvoicesOnly; }
            set
            {
                _ownInvoicesOnly = value;
                OnPropertyChanged("OwnInvoicesOnly");
            }
        }

        [DefaultValue(false)]
        public bool? DeleteInvoices
        {
            get { return _deleteInvoices; }
            set
            {
                _deleteInvoices = value;
                OnPropertyChanged("DeleteInvoices");
            }
        }

        [DefaultValue(false)]
        public bool? CreateNewCreditor
        {
            get { return _createNewCreditor; }
            set
            {
                _createNewCreditor = value;
                OnPropertyChanged("CreateNewCreditor");
            }
        }

        [DefaultValue(false)]
        public bool? ManageWorkflow
        {
            get { return _manageWorkflow; }
            set
            {
                _manageWorkflow = value;
                OnPropertyChanged("ManageWorkflow");
            }
        }

        [DefaultValue(false)]
        public bool? Workflowapprover
        {
            get { return _workflowapprover; }
            set
            {
                _workflowapprover = value;
                OnPropertyChanged("Workflowapprover");
                // Re-assigns the group to itself so that its setter reruns the IsNameValid check
                // against the new approver flag. For example, switching from false to true passes
                // false as the third argument where it passed true before. Object initializers
                // assign in order, so this also fires whenever the loaders set Workflowapprover.
                WorkflowApproverApproverGroup = WorkflowApproverApproverGroup;
            }
        }

        [DefaultValue(false)]
        public bool? DeleteApproveInvoices
        {
            get { return _DeleteApproveInvoices; }
            set
            {
                _DeleteApproveInvoices = value;
                OnPropertyChanged("DeleteApproveInvoices");
            }
        }

        [DefaultValue(true)]
        public bool? EditInvoiceApproverList
        {
            get { return _EditInvoiceApproverList; }
            set
            {
                _EditInvoiceApproverList = value;
                OnPropertyChanged("EditInvoiceApproverList");
            }
        }

        public long? LastInvoiceID
        {
            get { return _lastInvoiceID; }
            set
            {
                _lastInvoiceID = value;
                OnPropertyChanged("LastInvoiceID");
            }
        }

        public long? LastSalesInvoiceID
        {
            get { return _lastSalesInvoiceID; }
            set
            {
                _lastSalesInvoiceID = value;
                OnPropertyChanged("LastSalesInvoiceID");
            }
        }

        public long? LastUBLInvoiceID
        {
            get { return _LastUBLInvoiceID; }
            set
            {
                _LastUBLInvoiceID = value;
                OnPropertyChanged("LastUBLInvoiceID");
            }
        }

        public long? LastUBLSalesInvoiceID
        {
            get { return _LastUBLSalesInvoiceID; }
            set
            {
                _LastUBLSalesInvoiceID = value;
                OnPropertyChanged("LastUBLSalesInvoiceID");
            }
        }

        public string UserName
        {
            get { return _UserName; }
            set
            {
                _UserName = value;
                OnPropertyChanged("UserName");
            }
        }

        [DefaultValue(false)]
        public bool? UploadInvoicesViaPortal
        {
            get { return _UploadInvoicesViaPortal; }
            set
            {
                _UploadInvoicesViaPortal = value;
                OnPropertyChanged("UploadInvoicesViaPortal");
            }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Leaves every nullable right null and both collections null.
        /// </summary>
        public KingConfigUserRight()
        { }
        #endregion

        /// <summary>
        /// Loads the rights of one user in one configuration; the calling instance is neither read
        /// nor changed.
        /// </summary>
        public KingConfigUserRight GetConfigUserRightsByID(long UserID, long KingConfigID)
        {
            // Returned as is when the DAL finds no row or anything throws, so callers get an
            // object with null rights rather than null.
            var ua = new KingConfigUserRight();
            try
            {
                // The current product type's name is passed to the DAL alongside both ids.
                KingConfigUserRightDAL db = KingConfigUserRightDAL.GetConfigUserRightsByID(UserID, KingConfigID, SELVINIAVersion.Instance.Type.ToString());
                if (db != null)
                {
                    // ua is replaced only after the whole initializer succeeds. If expanding
                    // InvoiceEditRights throws, for example on malformed JSON, the catch below
                    // leaves the empty object in place. UserName and AdministratieCode are not
                    // copied here.
                    ua = new KingConfigUserRight
                    {
                        CreateNewCreditor = db.CreateNewCreditor,
                        DeleteInvoices = db.DeleteInvoices,
                        LastInvoiceID = db.LastInvoiceID,
                        LastSalesInvoiceID = db.LastSalesInvoiceID,
                        LastUBLInvoiceID = db.LastUBLInvoiceID,
                        LastUBLSalesInvoiceID = db.LastUBLSalesInvoiceID,
                        AccessAdministration = db.AccessAdministration,
                        OwnInvoicesOnly = db.OwnInvoicesOnly,
                        SendToKing = db.SendToKing,
                        Workflowapprover = db.Workflowapprover,
                        ManageWorkflow = db.ManageWorkflow,
                        DeleteApproveInvoices = db.DeleteApproveInvoices,
                        EditInvoiceApproverList = db.EditInvoiceApproverList,
                        UserID = db.UserID,
                        ID = db.ID,
                        KingConfigID = db.KingConfigID,
                        UploadInvoicesViaPortal = db.UploadInvoicesViaPortal,
                        WorkflowApproverFieldRightsCollection = GetJsonWorkflowApproverFieldRightsCollection(db.InvoiceEditRights)
                    };

                }
            }
            catch (Exception ex)
            {
                // Errors are written to the console and not rethrown.
                Console.WriteLine(ex.Message);
            }
            return ua;
        }

        /// <summary>
        /// Expands stored JSON edit rights into one entry per known field: every "invoice" field
        /// name first, then every "splitrow" one. Each entry carries the stored AllowedToEdit for a
        /// matching FieldID, or false when nothing matches. Stored entries whose ids are not in the
        /// current lists are dropped, and PropertyName always comes from the current NameForUser,
        /// never from the JSON.
        /// </summary>
        private FullyObservableCollection<WorkflowApproverFieldRights> GetJsonWorkflowApproverFieldRightsCollection(string InvoiceEditRights)
        {
            // Stays empty unless the enterprise license and the custom development check both
            // hold, so callers then get an empty, non-null collection.
            var db = new FullyObservableCollection<WorkflowApproverFieldRights>();

            //Show when enterprise
            if (SELVINIALicense.Instance.EnterpriseLicense && CustomDevSingleton.Instance.IsDalvotorCustomDevActive())
            {
                if (!string.IsNullOrWhiteSpace(InvoiceEditRights))
                {
                    // Malformed JSON throws here and escapes to the calling loader's catch. The
                    // JSON text "null" gives a null list, which the null-conditional lookups below
                    // treat as no match, so every field becomes false.
                    var lst = JsonConvert.DeserializeObject<FullyObservableCollection<WorkflowApproverFieldRights>>(InvoiceEditRights);
                    foreach (var fn in FieldName.GetListOfNames("invoice"))
                    {
                        // With duplicate FieldIDs in the JSON, the first one wins. Example: stored
                        // [{FieldID:3, AllowedToEdit:true}] with invoice fields 1 and 3 yields (1,
                        // false) and (3, true).
                        var right = lst?.FirstOrDefault(x => x.FieldID == fn.FieldID);
                        if (right != null)
                        {
                            db.Add(new WorkflowApproverFieldRights
                            {
                                FieldID = fn.FieldID,
                                PropertyName = fn.NameForUser,
                                AllowedToEdit = right.AllowedToEdit
                            });
                        }
                        else
                        {
                            db.Add(new WorkflowApproverFieldRights
                            {
                                FieldID = fn.FieldID,
                                PropertyName = fn.NameForUser,
                                AllowedToEdit = false
                            });
                        }
                    }

                    foreach (var fn in FieldName.GetListOfNames("splitrow"))
                    {
                        var right = lst?.FirstOrDefault(x => x.FieldID == fn.FieldID);
                        if (right != null)
                        {
                            db.Add(new WorkflowApproverFieldRights
                            {
                                FieldID = fn.FieldID,
                                PropertyName = fn.NameForUser,
                                AllowedToEdit = right.AllowedToEdit
                            });
                        }
                        else
                        {
                            db.Add(new WorkflowApproverFieldRights
                            {
                                FieldID = fn.FieldID,
                                PropertyName = fn.NameForUser,
                                AllowedToEdit = false
                            });
                        }

                    }
                }
                else
                {

                    // Nothing is stored, so every field is listed but denied.
                    foreach (var fn in FieldName.GetListOfNames("invoice"))
                    {
                        db.Add(new WorkflowApproverFieldRights
                        {
                            FieldID = fn.FieldID,
                            PropertyName = fn.NameForUser,
                            AllowedToEdit = false
                        });
                    }

                    foreach (var fn in FieldName.GetListOfNames("splitrow"))
                    {
                        db.Add(new WorkflowApproverFieldRights
                        {
                            FieldID = fn.FieldID,
                            PropertyName = fn.NameForUser,
                            AllowedToEdit = false
                        });
                    }
                }

            }
            return db;
        }


        /// <summary>
        /// Lists the rights of every user for one configuration. This loader leaves
        /// WorkflowApproverFieldRightsCollection and AdministratieCode unset, so those come back
        /// null.
        /// </summary>
        public List<KingConfigUserRight> GetUserAccessByKingConfigID(int KingConfigID)
        {
            var ua = new List<KingConfigUserRight>();
            try
            {
                // ToList runs inside the try, so any failure yields an empty list rather than a
                // partial one. That includes a null result from the DAL, which makes Select throw.
                ua = KingConfigUserRightDAL.GetUserAccessByKingConfigID(KingConfigID)
                    .Select(x => new KingConfigUserRight
                    {
                        ID = x.ID,
                        AccessAdministration = x.AccessAdministration,
                        CreateNewCreditor = x.CreateNewCreditor,
                        DeleteInvoices = x.DeleteInvoices,
                        KingConfigID = x.KingConfigID,
                        LastInvoiceID = x.LastInvoiceID,
                        LastSalesInvoiceID = x.LastSalesInvoiceID,
                        LastUBLInvoiceID = x.LastUBLInvoiceID,
                        LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID,
                        OwnInvoicesOnly = x.OwnInvoicesOnly,
                        SendToKing = x.SendToKing,
                        UserID = x.UserID,
                        UserName = x.UserName,
                        ManageWorkflow = x.ManageWorkflow,
                        Workflowapprover = x.Workflowapprover,
                        EditInvoiceApproverList = x.EditInvoiceApproverList,
                        DeleteApproveInvoices = x.DeleteApproveInvoices,
                        UploadInvoicesViaPortal = x.UploadInvoicesViaPortal

                    }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return ua;
        }

        /// <summary>
        /// Lists one user's rights across configurations, this time with AdministratieCode and the
        /// expanded field rights. A single row with malformed InvoiceEditRights makes the whole
        /// call return an empty list.
        /// </summary>
        public List<KingConfigUserRight> GetUserAccessByUserID(long UserID)
        {
            var ua = new List<KingConfigUserRight>();
            try
            {
                ua = KingConfigUserRightDAL.GetUserAccessByUserID(UserID)
                    .Select(x => new KingConfigUserRight
                    {
                        ID = x.ID,
                        AccessAdministration = x.AccessAdministration,
                        CreateNewCreditor = x.CreateNewCreditor,
                        DeleteInvoices = x.DeleteInvoices,
                        KingConfigID = x.KingConfigID,
                        LastInvoiceID = x.LastInvoiceID,
                        LastSalesInvoiceID = x.LastSalesInvoiceID,
                        LastUBLInvoiceID = x.LastUBLInvoiceID,
                        LastUBLSalesInvoiceID = x.LastUBLSalesInvoiceID,
                        OwnInvoicesOnly = x.OwnInvoicesOnly,
                        SendToKing = x.SendToKing,
                        UserID = x.UserID,
                        UserName = x.UserName,
                        ManageWorkflow = x.ManageWorkflow,
                        Workflowapprover = x.Workflowapprover,
                        EditInvoiceApproverList = x.EditInvoiceApproverList,
                        DeleteApproveInvoices = x.DeleteApproveInvoices,
                        UploadInvoicesViaPortal = x.UploadInvoicesViaPortal,
                        AdministratieCode = x.AdministratieCode,
                        WorkflowApproverFieldRightsCollection = GetJsonWorkflowApproverFieldRightsCollection(x.InvoiceEditRights) 

                    }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return ua;
        }

        /// <summary>
        /// Flattens the model into a DAL row and returns whatever the DAL save reports. UserName
        /// and AdministratieCode are not part of the row.
        /// </summary>
        public long SaveUserAccessForConfig(KingConfigUserRight ua)
        {
            // Convert.ToInt32 on a null last-invoice id gives 0. A value outside the Int32 range
            // throws OverflowException, which nothing in this method catches.
            var db = new KingConfigUserRightDAL()
            {
                AccessAdministration = ua.AccessAdministration,
                CreateNewCreditor = ua.CreateNewCreditor,
                DeleteInvoices = ua.DeleteInvoices,
                ID = ua.ID,
                KingConfigID = ua.KingConfigID,
                LastInvoiceID = Convert.ToInt32(ua.LastInvoiceID),
                LastSalesInvoiceID = Convert.ToInt32(ua.LastSalesInvoiceID),
                LastUBLInvoiceID = Convert.ToInt32(ua.LastUBLInvoiceID),
                LastUBLSalesInvoiceID = Convert.ToInt32(ua.LastUBLSalesInvoiceID),
                OwnInvoicesOnly = ua.OwnInvoicesOnly,
                SendToKing = ua.SendToKing,
                UserID = ua.UserID,
                ManageWorkflow = ua.ManageWorkflow,
                Workflowapprover = ua.Workflowapprover,
                DeleteApproveInvoices = ua.DeleteApproveInvoices,
                EditInvoiceApproverList = ua.EditInvoiceApproverList,
                UploadInvoicesViaPortal = ua.UploadInvoicesViaPortal
            };
            // InvoiceEditRights is set only for a non-empty collection. A null or empty one leaves
            // the DAL property at its default, for example when the enterprise gate produced no
            // entries.
            if (ua.WorkflowApproverFieldRightsCollection != null && ua.WorkflowApproverFieldRightsCollection.Any())
            {
                // Whole entries are serialized, PropertyName included, though loading reads back
                // only FieldID and AllowedToEdit.
                var json = JsonConvert.SerializeObject(ua.WorkflowApproverFieldRightsCollection);
                db.InvoiceEditRights = json;
            }

            return KingConfigUserRightDAL.SaveUserAccessForConfig(db);
        }
    }
}
