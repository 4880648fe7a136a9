/*
 * Runs a two-way sync of contacts, works, documents, hanging plans and hanging plan items between
 * a local backend database and cloud records. Each Sync*Async method has two passes: first it
 * applies cloud records changed since a stored mark to the backend database through DataManager,
 * writing each newly assigned local id back to the cloud record; then it compares every local row
 * with the full cloud set, deleting cloud records that have no local row and saving new or changed
 * ones. The marks are datetime settings in a separate local settings database, one pair per entity
 * type plus an overall LastSync. Cloud records reference parents both by cloud Id and by local
 * ClientId, so a child pass relies on its parent records already being in the cloud. Document
 * files move between a HyperlinkBase folder beside the backend database and blob storage.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Data;
using System.Data.OleDb;
using MinoLor.Data;
using MinoLor.Data.Backend;
using MinoLor.Data.Local;
using Quararex.Azure;
using System.IO;
using System.Linq;

namespace SyteLix
{
    /// <summary>
    /// Holds the paths and user key for one backend database and drives the per-entity sync passes;
    /// the caller picks the order of the Sync*Async calls.
    /// </summary>
    public class Sync
    {
        /// <summary>
        /// Backing field for BackendDb, kept so the setter can derive BackendId each time the path
        /// changes.
        /// </summary>
        private string _backendDb = null;
        /// <summary>
        /// Taken straight from Constants.ApplicationURL and not used elsewhere in this class.
        /// </summary>
        public static string CloudServiceUrl => Constants.ApplicationURL;
        /// <summary>
        /// Passed to Storage, to every blob call as the container argument and to each manager, so
        /// cloud records and blobs are scoped per user.
        /// </summary>
        public string UserKey { get; set; }
        /// <summary>
        /// Path of the backend database that DataManager and DataUtility.ExecuteSelect work on;
        /// HyperlinkBase is also derived from it.
        /// </summary>
        public string BackendDb { 
            get
            {
                return _backendDb;
            }
            set
            {
                _backendDb = value;
                // Keeps BackendId in step with the path, since BackendId scopes manager queries
                // and prefixes every blob name.
                BackendId = DataUtility.GetBackendGUID(value);
            }
        }
        /// <summary>
        /// Identifier of the backend database, used to tell apart the cloud data of several
        /// backends under one user key.
        /// </summary>
        private string BackendId { get; set; }
        /// <summary>
        /// Path of the separate settings database that stores the sync marks; GetLastSync and
        /// SetLastSync open it on every access.
        /// </summary>
        public string LocalDb { get; set; }
        /// <summary>
        /// Folder named HyperlinkBase beside the backend file; for a backend at C:\Data\art.mdb it
        /// gives C:\Data\HyperlinkBase, under which Work, Hanging and Temp subfolders are used.
        /// </summary>
        public string HyperlinkBase { get { return Path.Combine(Path.GetDirectoryName(BackendDb), "HyperlinkBase"); } }
        /// <summary>
        /// Blob storage client built from the user key in the constructor; documents download,
        /// upload and delete their files through it.
        /// </summary>
        public Storage CloudStorage { get; set; }

        /// <summary>
        /// Overall mark, written only through UpdateLastSync; each getter reads the settings
        /// database again rather than caching the value.
        /// </summary>
        public DateTime LastSync { get { return GetLastSync(SettingNames.LS_LASTSYNC); } private set { SetLastSync(SettingNames.LS_LASTSYNC, value); } }
        /// <summary>
        /// Each entity has a RemoteToLocal mark, set when cloud changes have been applied locally,
        /// and a LocalToRemote mark, set when local rows have been pushed up; UpdatedSince takes
        /// the later of the two as the start of the next cloud fetch.
        /// </summary>
        public DateTime LastSyncContactsRemoteToLocal { get { return GetLastSync(SettingNames.LS_LASTSYNC_CONTACTS_REMOTETOLOCAL); } private set { SetLastSync(SettingNames.LS_LASTSYNC_CONTACTS_REMOTETOLOCAL, value); } }
        public DateTime LastSyncContactsLocalToRemote { get { return GetLastSync(SettingNames.LS_LASTSYNC_CONTACTS_LOCALTOREMOTE); } private set { SetLastSync(SettingNames.LS_LASTSYNC_CONTACTS_LOCALTOREMOTE, value); } }
        public DateTime LastSyncWorksRemoteToLocal { get { return GetLastSync(SettingNames.LS_LASTSYNC_WORKS_REMOTETOLOCAL); } private set { SetLastSync(SettingNames.LS_LASTSYNC_WORKS_REMOTETOLOCAL, value); } }
        public DateTime LastSyncWorksLocalToRemote { get { return GetLastSync(SettingNames.LS_LASTSYNC_WORKS_LOCALTOREMOTE); } private set { SetLastSync(SettingNames.LS_LASTSYNC_WORKS_LOCALTOREMOTE, value); } }
        public DateTime LastSyncDocumentsRemoteToLocal { get { return GetLastSync(SettingNames.LS_LASTSYNC_DOCUMENTS_REMOTETOLOCAL); } private set { SetLastSync(SettingNames.LS_LASTSYNC_DOCUMENTS_REMOTETOLOCAL, value); } }
        public DateTime LastSyncDocumentsLocalToRemote { get { return GetLastSync(SettingNames.LS_LASTSYNC_DOCUMENTS_LOCALTOREMOTE); } private set { SetLastSync(SettingNames.LS_LASTSYNC_DOCUMENTS_LOCALTOREMOTE, value); } }
        public DateTime LastSyncHangingPlansRemoteToLocal { get { return GetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANS_REMOTETOLOCAL); } private set { SetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANS_REMOTETOLOCAL, value); } }
        public DateTime LastSyncHangingPlansLocalToRemote { get { return GetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANS_LOCALTOREMOTE); } private set { SetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANS_LOCALTOREMOTE, value); } }
        public DateTime LastSyncHangingPlanItemsRemoteToLocal { get { return GetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANITEMS_REMOTETOLOCAL); } private set { SetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANITEMS_REMOTETOLOCAL, value); } }
        public DateTime LastSyncHangingPlanItemsLocalToRemote { get { return GetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANITEMS_LOCALTOREMOTE); } private set { SetLastSync(SettingNames.LS_LASTSYNC_HANGINGPLANITEMS_LOCALTOREMOTE, value); } }

        /// <summary>
        /// Reads a mark from the settings database, creating the setting first when it is missing
        /// or empty.
        /// </summary>
        private DateTime GetLastSync(string settingName)
        {
            LocalDb ldb = new LocalDb(LocalDb);
            // A missing or empty setting is seeded with DateTime.MinValue, so the first sync of an
            // entity fetches every cloud change ever made.
            if (String.IsNullOrEmpty(ldb.GetSettingValue(settingName)))
            {
                ldb.InsertSetting(settingName, "datetime", "", "Datetime of the last sync operation in EN-US format.");
                ldb.SetSettingValueDate(settingName, DateTime.MinValue);
            }

            // Returns the value now stored, which after seeding is DateTime.MinValue.
            return ldb.GetSettingValueDate(settingName);
        }

        /// <summary>
        /// Writes a mark, inserting the setting row first only when reading it returns null.
        /// </summary>
        private void SetLastSync(string settingName, DateTime value)
        {
            LocalDb ldb = new LocalDb(LocalDb);
            if (ldb.GetSettingValue(settingName) == null) { ldb.InsertSetting(settingName, "datetime", "", "Datetime of the last sync operation in EN-US format."); }
            ldb.SetSettingValueDate(settingName, value);
        }

        /// <summary>
        /// The UTC time from which cloud changes are fetched: the later of the two stored times, so
        /// what the last sync sent up to its LocalToRemote time is not taken back over later local edits.
        /// </summary>
        private static DateTime UpdatedSince(DateTime remoteToLocal, DateTime localToRemote)
        {
            // The stored marks are local times; the fetch needs UTC. Example: RemoteToLocal 10:00
            // and LocalToRemote 10:05 local give 10:05 converted to UTC.
            return (localToRemote > remoteToLocal ? localToRemote : remoteToLocal).ToUniversalTime();
        }

        /// <summary>
        /// Sets only the overall mark from the database server clock, not from the local machine,
        /// so all marks share one time source.
        /// </summary>
        public async Task UpdateLastSync() { LastSync = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }
        /// <summary>
        /// Takes the server time after the local-to-remote pass and adds one second, which moves
        /// the next fetch start past the records this pass saved in the cloud.
        /// </summary>
        private async Task UpdateLastSyncContactsLocalToRemote() { LastSyncContactsLocalToRemote = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }
        private async Task UpdateLastSyncWorksLocalToRemote() { LastSyncWorksLocalToRemote = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }
        private async Task UpdateLastSyncDocumentsLocalToRemote() { LastSyncDocumentsLocalToRemote = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }
        private async Task UpdateLastSyncHangingPlansLocalToRemote() { LastSyncHangingPlansLocalToRemote = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }
        private async Task UpdateLastSyncHangingPlanItemsLocalToRemote() { LastSyncHangingPlanItemsLocalToRemote = (await DateTimeManager.DefaultManager.GetDbServerDateTime()).LocalDateTime.AddSeconds(1); }

        /// <summary>
        /// BackendDb is assigned before anything else so BackendId is ready; the constructor does
        /// no database or network work.
        /// </summary>
        public Sync(string userKey, string backendDb, string localDb)
        {
            UserKey = userKey;
            BackendDb = backendDb;
            LocalDb = localDb;
            CloudStorage = new Storage(userKey);
        }

        /// <summary>
        /// The selected column names must match the Field calls in SyncContactsAsync, or reading a
        /// row throws.
        /// </summary>
        private DataTable GetLocalContacts()
        {
            return DataUtility.ExecuteSelect(BackendDb, "select ID, dtForename, dtSurname from tblContact");
        }

        private DataTable GetLocalWorks()
        {
            // Width, height and depth are read as nullable decimals and later cast to int for the
            // cloud record.
            return DataUtility.ExecuteSelect(BackendDb, "select ID, dtDate, fiArtist, dtDateOfCreation, dtTitle, dtDescription, dtWidth, dtHeight, dtDepth from tblWork");
        }

        private DataTable GetLocalDocuments()
        {
            // Only documents attached to a work are read, so a document with no work is never
            // uploaded and its cloud copy, if any, is deleted because its ID is not in the local
            // set.
            return DataUtility.ExecuteSelect(BackendDb, "select ID, fiWork, dtHyperlink, dtSort, dtDescription, dtWidth, dtHeight from tblDocument where fiWork IS NOT NULL");
        }

        private DataTable GetLocalHangingPlans()
        {
            // Every numeric column is read as a nullable int and taken as 0 when null.
            return DataUtility.ExecuteSelect(BackendDb, "select ID, dtDescription, dtBackColorIndex, dtWallWidth, dtWallHeight, dtHelplineBluePosX, dtHelplineBluePosY, dtHelplineRedPosX, dtHelplineRedPosY from tblHangingPlan");
        }

        private DataTable GetLocalHangingPlanItems()
        {
            // fiHangingPlan and fiDocument are the local ids of the parent plan and document.
            return DataUtility.ExecuteSelect(BackendDb, "select ID, fiHangingPlan, fiDocument, dtNewWidth, dtNewHeight, dtPosX, dtPosY, dtNote from tblHangingPlanItem");
        }

        /// <summary>
        /// Syncs contacts in both directions; works that point at a contact created in the cloud
        /// get its new local id in the first pass.
        /// </summary>
        public async Task SyncContactsAsync(IProgress<int> progress, CancellationToken ct)
        {
            // Both managers are given this backend's user key and id before any call, because they
            // serve the queries for whatever backend is set on them.
            WorkManager workManager = WorkManager.DefaultManager;
            ContactManager contactManager = ContactManager.DefaultManager;
            workManager.UserKey = UserKey;
            workManager.BackendId = BackendId;
            contactManager.UserKey = UserKey;
            contactManager.BackendId = BackendId;
            int totalCount = 0;
            int tempCount = 0;
            int lastProgress = 0;

            // Server time taken before fetching, so a cloud change made while this pass runs falls
            // after the stored mark and is fetched next time.
            var tempLastSync = await DateTimeManager.DefaultManager.GetDbServerDateTime();

            // Fetches cloud contacts changed since the later of the two contact marks.
            var remoteUpdatedEntitiesList = await contactManager.GetUpdatedContactsAsync(UpdatedSince(LastSyncContactsRemoteToLocal, LastSyncContactsLocalToRemote));
            // totalCount is only a divisor for progress; the loop does not run when the list is
            // empty, so no division by zero happens.
            totalCount = remoteUpdatedEntitiesList.Count();
            tempCount = 0;
            lastProgress = 0;

            // One DataManager serves all local inserts, updates and deletes of this pass.
            var bdm = new DataManager(BackendDb);
            foreach (var entity in remoteUpdatedEntitiesList)
            {
                // Cancellation stops between records; records already applied stay applied and the
                // marks are not moved.
                ct.ThrowIfCancellationRequested();
                var dictFields = new Dictionary<string, object>();
                dictFields.Add("dtForename", entity.Forename);
                dictFields.Add("dtSurname", entity.Surname);

                // ClientId 0 marks a contact made in the cloud that has no local row yet; a
                // deleted one of these is skipped, since there is nothing local to remove.
                if (entity.ClientId == 0)
                {
                    if (!entity.Deleted)
                    {
                        // Inserts the local row and stores its new id on the cloud record, so the
                        // second pass finds it by ClientId and does not create a duplicate.
                        int newClientId = bdm.InsertContact(dictFields);
                        entity.ClientId = newClientId;
                        await contactManager.SaveTaskAsync(entity);
                        // Works in the cloud that reference this contact by cloud Id also get the
                        // new local id, so their fiArtist can be written locally.
                        var relatedWorkEnts = await workManager.GetWorksByContactIdAsync(entity.Id);
                        foreach (var relatedEnt in relatedWorkEnts)
                        {
                            relatedEnt.ContactClientId = newClientId;
                            await workManager.SaveTaskAsync(relatedEnt);
                        }
                    }
                }
                else
                {
                    // A contact known locally is deleted or overwritten from the cloud copy; the
                    // local row is not compared first.
                    if (entity.Deleted)
                    {
                        bdm.DeleteContact(entity.ClientId);
                    }
                    else
                    {
                        bdm.UpdateContact(entity.ClientId, dictFields);
                    }
                }

                // Reports the whole-number percent done only when it rises; with 3 records it
                // reports nothing at 0, then 33 and 66, and 100 after the loop.
                if (progress != null)
                {
                    int currProgress = tempCount * 100 / totalCount;
                    if (currProgress > lastProgress)
                    {
                        progress.Report(currProgress);
                        lastProgress = currProgress;
                    }
                }
                tempCount++;
            }
            if (progress != null) progress.Report(100);
            // The remote-to-local mark takes the time read before the fetch, not the time now.
            LastSyncContactsRemoteToLocal = tempLastSync.LocalDateTime;

            // The second pass reads every local row and every cloud contact, not just changed
            // ones.
            DataTable localEntities = GetLocalContacts();
            var totalRemoteEntities = await contactManager.GetAllContactsAsync();
            totalCount = localEntities.Rows.Count;
            tempCount = 0;
            lastProgress = 0;

            // Local IDs are collected so cloud records can be matched to local rows by ClientId.
            var localIDs = (from row in localEntities.AsEnumerable()
                            select row.Field<int>("ID")
                           ).ToList();

            // Any cloud contact whose ClientId matches no local ID is deleted from the cloud,
            // which is how a local deletion reaches the cloud.
            var remoteEntitiesForDelete = totalRemoteEntities.Where(re => !localIDs.Contains(re.ClientId)).ToList();
            foreach (var item in remoteEntitiesForDelete)
            {
                await contactManager.DeleteAsync(item);
            }

            // Each local row is matched by ID to a cloud record and saved only when new or
            // different.
            foreach (DataRow localRow in localEntities.Rows)
            {
                ct.ThrowIfCancellationRequested();
                bool syncEntity = false;

                try
                {
                    int ID = localRow.Field<int>("ID");
                    string dtForename = localRow.Field<string>("dtForename");
                    string dtSurname = localRow.Field<string>("dtSurname");

                    // Searches the list fetched before the deletes; deleted records cannot match,
                    // since their ClientIds are not local IDs.
                    var remoteEntity = totalRemoteEntities.Find(e => e.ClientId == ID);

                    if (remoteEntity == null)
                    {
                        syncEntity = true;
                        // A local row with no cloud record gets a new cloud record carrying the
                        // local ID as ClientId.
                        remoteEntity = new Contact() { ClientId = ID };
                    }
                    else
                    {
                        // Compares names with string inequality, so null and empty differ and a
                        // case change triggers a save.
                        syncEntity = remoteEntity.Forename != dtForename || remoteEntity.Surname != dtSurname;
                    }

                    if (syncEntity)
                    {
                        remoteEntity.Forename = dtForename;
                        remoteEntity.Surname = dtSurname;
                        await contactManager.SaveTaskAsync(remoteEntity);
                    }

                    if (progress != null)
                    {
                        int currProgress = tempCount * 100 / totalCount;
                        if (currProgress > lastProgress)
                        {
                            progress.Report(currProgress);
                            lastProgress = currProgress;
                        }
                    }
                    tempCount++;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            if (progress != null) progress.Report(100);
            // The local-to-remote mark is set from the server time after the pushes, one second
            // ahead.
            await UpdateLastSyncContactsLocalToRemote();
        }

        /// <summary>
        /// Syncs works both ways; documents that point at a work created in the cloud get the
        /// work's new local id.
        /// </summary>
        public async Task SyncWorksAsync(IProgress<int> progress, CancellationToken ct)
        {
            WorkManager workManager = WorkManager.DefaultManager;
            DocumentManager documentManager = DocumentManager.DefaultManager;
            workManager.UserKey = UserKey;
            workManager.BackendId = BackendId;
            documentManager.UserKey = UserKey;
            documentManager.BackendId = BackendId;
            int totalCount = 0;
            int tempCount = 0;
            int lastProgress = 0;

            // Server time read before the fetch becomes the new RemoteToLocal mark.
            var tempLastSync = await DateTimeManager.DefaultManager.GetDbServerDateTime();

            // Fetches cloud works changed since the later of the two work marks.
            var remoteUpdatedEntitiesList = await workManager.GetUpdatedWorksAsync(UpdatedSince(LastSyncWorksRemoteToLocal, LastSyncWorksLocalToRemote));
            totalCount = remoteUpdatedEntitiesList.Count();
            tempCount = 0;
            lastProgress = 0;

            var bdm = new DataManager(BackendDb);
            foreach (var entity in remoteUpdatedEntitiesList)
            {
                ct.ThrowIfCancellationRequested();
                var dictFields = new Dictionary<string, object>();
                // A cloud date is written as the clock time of its DateTimeOffset with the offset
                // dropped; no date gives a null column value.
                if (entity.Date.HasValue)
                {
                    dictFields.Add("dtDate", entity.Date.Value.DateTime);
                }
                else
                {
                    dictFields.Add("dtDate", null);
                }
                // fiArtist is the contact's local id held on the cloud work, which the contact
                // pass fills in for contacts created in the cloud.
                dictFields.Add("fiArtist", entity.ContactClientId);
                dictFields.Add("dtDateOfCreation", entity.DateOfCreation);
                dictFields.Add("dtTitle", entity.Title);
                dictFields.Add("dtDescription", entity.Description);
                dictFields.Add("dtWidth", entity.Width);
                dictFields.Add("dtHeight", entity.Height);
                dictFields.Add("dtDepth", entity.Depth);

                // ClientId 0 means the work was made in the cloud; a deleted one of these has no
                // local row to remove and is skipped.
                if (entity.ClientId == 0)
                {
                    if (!entity.Deleted)
                    {
                        // Inserts the work locally and writes its new id back to the cloud record
                        // before children are patched.
                        int newClientId = bdm.InsertWork(dictFields);
                        entity.ClientId = newClientId;
                        await workManager.SaveTaskAsync(entity);
                        // Cloud documents referencing this work by cloud Id get its new local id
                        // as WorkClientId, which the document pass writes to fiWork.
                        var relatedDocumentEnts = await documentManager.GetDocumentsByWorkIdAsync(entity.Id);
                        foreach (var relatedEnt in relatedDocumentEnts)
                        {
                            relatedEnt.WorkClientId = newClientId;
                            await documentManager.SaveTaskAsync(relatedEnt);
                        }
                    }
                }
                else 
                {
                    // Works with a local id are deleted or overwritten locally from the cloud
                    // record without comparing fields first.
                    if (entity.Deleted)
                    {
                        bdm.DeleteWork(entity.ClientId);
                    }
                    else
                    {
                        bdm.UpdateWork(entity.ClientId, dictFields);
                    }
                }

                // Same whole-number percent as the contact pass, reported only when it rises.
                if (progress != null)
                {
                    int currProgress = tempCount * 100 / totalCount;
                    if (currProgress > lastProgress)
                    {
                        progress.Report(currProgress);
                        lastProgress = currProgress;
                    }
                }
                tempCount++;
            }
            if (progress != null) progress.Report(100);
            // Changes made in the cloud after the time read at the start are fetched next time.
            LastSyncWorksRemoteToLocal = tempLastSync.LocalDateTime;

            DataTable localEntities = GetLocalWorks();
            var totalRemoteEntities = await workManager.GetAllWorksAsync();
            totalCount = localEntities.Rows.Count;
            tempCount = 0;
            lastProgress = 0;

            // IDs of all local works, used to find cloud records whose local row is gone.
            var localIDs = (from row in localEntities.AsEnumerable()
                                select row.Field<int>("ID")
                               ).ToList();

            // Cloud works matching no local ID are deleted from the cloud.
            var remoteEntitiesForDelete = totalRemoteEntities.Where(re => !localIDs.Contains(re.ClientId)).ToList();
            foreach (var item in remoteEntitiesForDelete)
            {
                await workManager.DeleteAsync(item);
            }

            foreach (DataRow localRow in localEntities.Rows)
            {
                ct.ThrowIfCancellationRequested();
                bool syncEntity = false;

                try
                {
                    int ID = localRow.Field<int>("ID");
                    // A null date stays null; otherwise the DateTime becomes a DateTimeOffset
                    // through the implicit conversion.
                    DateTime? tempDtDate = localRow.Field<DateTime?>("dtDate");
                    DateTimeOffset? dtDate = (tempDtDate.HasValue == false ? (DateTimeOffset?)null : tempDtDate.GetValueOrDefault());
                    int? fiArtist = localRow.Field<int?>("fiArtist");
                    string dtDateOfCreation = localRow.Field<string>("dtDateOfCreation");
                    string dtTitle = localRow.Field<string>("dtTitle");
                    string dtDescription = localRow.Field<string>("dtDescription");
                    // Null sizes count as 0 so they can be compared with the cloud integers.
                    decimal dtWidth = localRow.Field<decimal?>("dtWidth") ?? 0;
                    decimal dtHeight = localRow.Field<decimal?>("dtHeight") ?? 0;
                    decimal dtDepth = localRow.Field<decimal?>("dtDepth") ?? 0;

                    var remoteEntity = totalRemoteEntities.Find(e => e.ClientId == ID);

                    if (remoteEntity == null)
                    {
                        syncEntity = true;
                        remoteEntity = new Work() { ClientId = ID };
                    }
                    else
                    {
                        // Sizes are compared after an int cast, which truncates: a local width of
                        // 12.7 and a cloud width of 12 compare equal and cause no save.
                        syncEntity =
                            remoteEntity.Date != dtDate ||
                            remoteEntity.ContactClientId != fiArtist ||
                            remoteEntity.DateOfCreation != dtDateOfCreation ||
                            remoteEntity.Title != dtTitle ||
                            remoteEntity.Description != dtDescription ||
                            remoteEntity.Width != (int)dtWidth ||
                            remoteEntity.Height != (int)dtHeight ||
                            remoteEntity.Depth != (int)dtDepth;
                    }

                    if (syncEntity)
                    {
                        remoteEntity.Date = dtDate;
                        // The cloud contact Id is looked up only when the artist changed; it
                        // becomes null when fiArtist is null or no cloud contact has that client
                        // id.
                        if (remoteEntity.ContactClientId != fiArtist)
                        {
                            remoteEntity.ContactId = fiArtist.HasValue ? (await ContactManager.DefaultManager.GetContactByClientIdAsync(fiArtist.Value))?.Id : null;
                            remoteEntity.ContactClientId = fiArtist;
                        }
                        remoteEntity.DateOfCreation = dtDateOfCreation;
                        remoteEntity.Title = dtTitle;
                        remoteEntity.Description = dtDescription;
                        // The decimals are stored truncated, matching the comparison above.
                        remoteEntity.Width = (int)dtWidth;
                        remoteEntity.Height = (int)dtHeight;
                        remoteEntity.Depth = (int)dtDepth;

                        await workManager.SaveTaskAsync(remoteEntity);
                    }

                    if (progress != null)
                    {
                        int currProgress = tempCount * 100 / totalCount;
                        if (currProgress > lastProgress)
                        {
                            progress.Report(currProgress);
                            lastProgress = currProgress;
                        }
                    }
                    tempCount++;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            if (progress != null) progress.Report(100);
            // Moves the work local-to-remote mark to server time plus one second.
            await UpdateLastSyncWorksLocalToRemote();
        }

        /// <summary>
        /// Syncs documents and their files: files come down from blob storage into the
        /// HyperlinkBase folder and local thumbnails go up as blobs.
        /// </summary>
        public async Task SyncDocumentsAsync(IProgress<int> progress, CancellationToken ct)
        {
            DocumentManager documentManager = DocumentManager.DefaultManager;
            WorkManager workManager = WorkManager.DefaultManager;
            // The plan item manager is needed to give cloud plan items the local id of a newly
            // inserted document.
            HangingPlanItemManager hangingPlanItemManager = HangingPlanItemManager.DefaultManager;
            documentManager.UserKey = UserKey;
            documentManager.BackendId = BackendId;
            workManager.UserKey = UserKey;
            workManager.BackendId = BackendId;
            hangingPlanItemManager.UserKey = UserKey;
            hangingPlanItemManager.BackendId = BackendId;
            int totalCount = 0;
            int tempCount = 0;
            int lastProgress = 0;

            // Server time read before the fetch, stored as the document RemoteToLocal mark after
            // the first pass.
            var tempLastSync = await DateTimeManager.DefaultManager.GetDbServerDateTime();

            // Fetches cloud documents changed since the later of the two document marks.
            var remoteUpdatedEntitiesList = await documentManager.GetUpdatedDocumentsAsync(UpdatedSince(LastSyncDocumentsRemoteToLocal, LastSyncDocumentsLocalToRemote));
            totalCount = remoteUpdatedEntitiesList.Count();
            tempCount = 0;
            lastProgress = 0;

            var bdm = new DataManager(BackendDb);
            foreach (var entity in remoteUpdatedEntitiesList)
            {
                ct.ThrowIfCancellationRequested();
                var dictFields = new Dictionary<string, object>();
                // fiWork comes from WorkClientId, which the work pass fills in for works made in
                // the cloud.
                dictFields.Add("fiWork", entity.WorkClientId);
                dictFields.Add("dtSort", entity.Sort);
                dictFields.Add("dtHyperlink", entity.Hyperlink);
                dictFields.Add("dtWidth", entity.Width);
                dictFields.Add("dtHeight", entity.Height);
                dictFields.Add("dtDescription", entity.Description);

                // A document made in the cloud has ClientId 0; a deleted one is skipped since
                // nothing local exists.
                if (entity.ClientId == 0)
                {
                    if (!entity.Deleted)
                    {
                        // The first character of the hyperlink is dropped and the rest put under
                        // the backend id: a hyperlink \Work\12\a.jpg gives the blob name
                        // BackendId\Work\12\a.jpg.
                        var blobName = Path.Combine(BackendId, entity.Hyperlink.Substring(1, entity.Hyperlink.Length - 1));
                        // The blob is downloaded to a temporary file first, then copied into the
                        // work's folder and the temporary file removed.
                        var documentFilePath = Path.GetTempFileName();
                        await CloudStorage.DownloadBlobFromContainerAsync(UserKey, blobName, documentFilePath, ct);
                        // Local files go under HyperlinkBase\Work\<WorkClientId>; the folder is
                        // created when missing, and File.Copy overwrites a file of the same name.
                        var workPath = Path.Combine(HyperlinkBase, $"Work\\{entity.WorkClientId}");
                        var documentFile = Path.Combine(workPath, Path.GetFileName(blobName));
                        if (!Directory.Exists(workPath))
                        {
                            Directory.CreateDirectory(workPath);
                        }
                        File.Copy(documentFilePath, documentFile, true);
                        File.Delete(documentFilePath);
                        // The local hyperlink is rebuilt from the work's local id and the file
                        // name, so it points at the copied file whatever path the cloud record
                        // held.
                        dictFields["dtHyperlink"] = "\\Work\\" + entity.WorkClientId + "\\" + Path.GetFileName(blobName);
                        // Inserts the document under its work, then stores a thumbnail built from
                        // the copied file in the new row.
                        int newClientId = bdm.InsertDocument(entity.WorkClientId, dictFields);
                        bdm.SaveThumbnailInDocument(newClientId, documentFile);
                        entity.ClientId = newClientId;
                        await documentManager.SaveTaskAsync(entity);
                        // Cloud plan items that reference this document by cloud Id get the new
                        // local id as DocumentClientId.
                        var relatedHangingPlanItemEnts = await hangingPlanItemManager.GetHangingPlanItemsByDocumentIdAsync(entity.Id);
                        foreach (var relatedEnt in relatedHangingPlanItemEnts)
                        {
                            relatedEnt.DocumentClientId = newClientId;
                            await hangingPlanItemManager.SaveTaskAsync(relatedEnt);
                        }
                        // Once the file is held locally its blob is deleted from storage.
                        await CloudStorage.DeleteBlobFromContainerAsync(UserKey, blobName, ct);
                    }
                }
                else 
                {
                    // Documents already known locally are deleted or updated from the cloud
                    // record; no file is moved in this branch.
                    if (entity.Deleted)
                    {
                        bdm.DeleteDocument(entity.ClientId);
                    }
                    else
                    {
                        bdm.UpdateDocument(entity.ClientId, dictFields);
                    }
                }

                // Percent reported only when it rises, then 100 after the loop.
                if (progress != null)
                {
                    int currProgress = tempCount * 100 / totalCount;
                    if (currProgress > lastProgress)
                    {
                        progress.Report(currProgress);
                        lastProgress = currProgress;
                    }
                }
                tempCount++;
            }
            if (progress != null) progress.Report(100);
            // The document RemoteToLocal mark is the server time read before the fetch.
            LastSyncDocumentsRemoteToLocal = tempLastSync.LocalDateTime;

            // All cloud documents and the local documents that have a work are read for the second
            // pass.
            var totalRemoteEntities = await documentManager.GetAllDocumentsAsync();
            DataTable localEntities = GetLocalDocuments();

            var localIDs = (from row in localEntities.AsEnumerable()
                                select row.Field<int>("ID")
                               ).ToList();

            // Cloud documents matching no local ID are deleted, and then so is their blob when
            // they have a hyperlink.
            var remoteEntitiesForDelete = totalRemoteEntities.Where(re => !localIDs.Contains(re.ClientId)).ToList();
            foreach (var entity in remoteEntitiesForDelete)
            {
                await documentManager.DeleteAsync(entity);
                if (String.IsNullOrEmpty(entity.Hyperlink)) continue;
                var blobName = Path.Combine(BackendId, entity.Hyperlink.Substring(1, entity.Hyperlink.Length - 1));
                await CloudStorage.DeleteBlobFromContainerAsync(UserKey, blobName, ct);
            }

            // The counter is reset for the local rows; the deletes above report no progress.
            totalCount = localEntities.Rows.Count;
            tempCount = 0;
            lastProgress = 0;

            foreach (DataRow localRow in localEntities.Rows)
            {
                ct.ThrowIfCancellationRequested();
                bool syncEntity = false;

                try
                {
                    int ID = localRow.Field<int>("ID");
                    // The query leaves out rows with a null fiWork, so fiWork is always read from
                    // a value here.
                    int fiWork = localRow.Field<int?>("fiWork") ?? 0;
                    short dtSort = localRow.Field<short?>("dtSort") ?? 0;
                    string dtHyperlink = localRow.Field<string>("dtHyperlink");
                    string dtDescription = localRow.Field<string>("dtDescription");
                    int dtWidth = localRow.Field<int?>("dtWidth") ?? 0;
                    int dtHeight = localRow.Field<int?>("dtHeight") ?? 0;

                    var remoteEntity = totalRemoteEntities.Find(e => e.ClientId == ID);

                    if (remoteEntity == null)
                    {
                        syncEntity = true;
                        // A new cloud document needs the cloud Id of its work, so the work with
                        // this local id must already be in the cloud, or reading Id throws.
                        remoteEntity = new Document() { ClientId = ID, WorkId = (await workManager.GetWorkByClientIdAsync(fiWork)).Id };
                    }
                    else 
                    {
                        // Any field difference, including a different hyperlink string, causes a
                        // save and, when a hyperlink is set, a thumbnail upload.
                        syncEntity =
                            remoteEntity.WorkClientId != fiWork ||
                            remoteEntity.Sort != dtSort ||
                            remoteEntity.Hyperlink != dtHyperlink ||
                            remoteEntity.Description != dtDescription ||
                            remoteEntity.Width != dtWidth ||
                            remoteEntity.Height != dtHeight;
                    }

                    if (syncEntity)
                    {
                        // The upload is the document's thumbnail exported to
                        // HyperlinkBase\Temp\thumbnail.jpg, stored under the blob name built from
                        // the hyperlink; it is skipped when no file exists there.
                        if (!String.IsNullOrEmpty(dtHyperlink))
                        {
                            bdm.ExportDocumentThumbnail(ID, Path.Combine(HyperlinkBase, "Temp"), "thumbnail.jpg");
                            var documentFilePath = Path.Combine(HyperlinkBase, "Temp\\thumbnail.jpg");
                            var blobName = Path.Combine(BackendId, dtHyperlink.Substring(1, dtHyperlink.Length - 1));
                            if (File.Exists(documentFilePath))
                            {
                                await CloudStorage.UploadBlobInContainerAsync(documentFilePath, UserKey, blobName, ct);
                            }
                        }

                        remoteEntity.WorkClientId = fiWork;
                        remoteEntity.Sort = dtSort;
                        remoteEntity.Hyperlink = dtHyperlink;
                        remoteEntity.Description = dtDescription;
                        remoteEntity.Width = dtWidth;
                        remoteEntity.Height = dtHeight;

                        // The cloud record is saved after the upload, with the local values copied
                        // over.
                        await documentManager.SaveTaskAsync(remoteEntity);
                    }

                    if (progress != null)
                    {
                        int currProgress = tempCount * 100 / totalCount;
                        if (currProgress > lastProgress)
                        {
                            progress.Report(currProgress);
                            lastProgress = currProgress;
                        }
                    }
                    tempCount++;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            if (progress != null) progress.Report(100);
            // Moves the document local-to-remote mark to server time plus one second.
            await UpdateLastSyncDocumentsLocalToRemote();
        }

        /// <summary>
        /// Syncs hanging plans; unlike the other entities, plans made in the cloud are not inserted
        /// locally here.
        /// </summary>
        public async Task SyncHangingPlansAsync(IProgress<int> progress, CancellationToken ct)
        {
            HangingPlanManager manager = HangingPlanManager.DefaultManager;
            manager.UserKey = UserKey;
            manager.BackendId = BackendId;
            int totalCount = 0;
            int tempCount = 0;
            int lastProgress = 0;

            // Server time read before the fetch becomes the plan RemoteToLocal mark.
            var tempLastSync = await DateTimeManager.DefaultManager.GetDbServerDateTime();

            // Fetches cloud plans changed since the later of the two plan marks.
            var remoteUpdatedEntitiesList = await manager.GetUpdatedHangingPlansAsync(UpdatedSince(LastSyncHangingPlansRemoteToLocal, LastSyncHangingPlansLocalToRemote));
            totalCount = remoteUpdatedEntitiesList.Count();
            tempCount = 0;
            lastProgress = 0;

            var bdm = new DataManager(BackendDb);
            foreach (var entity in remoteUpdatedEntitiesList)
            {
                ct.ThrowIfCancellationRequested();
                var dictFields = new Dictionary<string, object>();
                dictFields.Add("dtDescription", entity.Description);
                dictFields.Add("dtBackColorIndex", entity.BackColorIndex);
                dictFields.Add("dtWallWidth", entity.WallWidth);
                dictFields.Add("dtWallHeight", entity.WallHeight);
                dictFields.Add("dtHelplineBluePosX", entity.HelplineBluePosX);
                dictFields.Add("dtHelplineBluePosY", entity.HelplineBluePosY);
                dictFields.Add("dtHelplineRedPosX", entity.HelplineRedPosX);
                dictFields.Add("dtHelplineRedPosY", entity.HelplineRedPosY);

                // Only plans that already have a local id are applied; a cloud plan with ClientId
                // 0 is passed over, deleted or not.
                if (entity.ClientId != 0)
                {
                    if (entity.Deleted)
                    {
                        bdm.DeleteHangingPlan(entity.ClientId);
                    }
                    else
                    {
                        bdm.UpdateHangingPlan(entity.ClientId, dictFields);
                    }
                }

                if (progress != null)
                {
                    // Percent reported only when it rises, then 100 after the loop.
                    int currProgress = tempCount * 100 / totalCount;
                    if (currProgress > lastProgress)
                    {
                        progress.Report(currProgress);
                        lastProgress = currProgress;
                    }
                }
                tempCount++;
            }
            if (progress != null) progress.Report(100);
            // The plan RemoteToLocal mark is set after every changed plan has been processed.
            LastSyncHangingPlansRemoteToLocal = tempLastSync.LocalDateTime;

            // All cloud plans and all local plans are read for the second pass.
            var totalRemoteEntities = await manager.GetAllHangingPlansAsync();
            DataTable localEntities = GetLocalHangingPlans();

            var localIDs = (from row in localEntities.AsEnumerable()
                            select row.Field<int>("ID")
                           ).ToList();

            // A plan made in the cloud has no client id yet; it is kept, not taken for one deleted locally.
            var remoteEntitiesForDelete = totalRemoteEntities.Where(re => re.ClientId != 0 && !localIDs.Contains(re.ClientId)).ToList();
            foreach (var item in remoteEntitiesForDelete)
            {
                await manager.DeleteAsync(item);
            }

            totalCount = localEntities.Rows.Count;
            tempCount = 0;
            lastProgress = 0;

            foreach (DataRow localRow in localEntities.Rows)
            {
                ct.ThrowIfCancellationRequested();
                bool syncEntity = false;

                try
                {
                    int ID = localRow.Field<int>("ID");
                    string dtDescription = localRow.Field<string>("dtDescription");
                    // Null numeric columns count as 0 for both comparison and storage.
                    int dtBackColorIndex = localRow.Field<int?>("dtBackColorIndex") ?? 0;
                    int dtWallWidth = localRow.Field<int?>("dtWallWidth") ?? 0;
                    int dtWallHeight = localRow.Field<int?>("dtWallHeight") ?? 0;
                    int dtHelplineBluePosX = localRow.Field<int?>("dtHelplineBluePosX") ?? 0;
                    int dtHelplineBluePosY = localRow.Field<int?>("dtHelplineBluePosY") ?? 0;
                    int dtHelplineRedPosX = localRow.Field<int?>("dtHelplineRedPosX") ?? 0;
                    int dtHelplineRedPosY = localRow.Field<int?>("dtHelplineRedPosY") ?? 0;

                    // Looks up the cloud plan by local ID in the list read before the deletes.
                    var remoteEntity = totalRemoteEntities.Find(e => e.ClientId == ID);

                    if (remoteEntity == null)
                    {
                        syncEntity = true;
                        // A local plan with no cloud record gets a new cloud record keyed by its
                        // local ID.
                        remoteEntity = new HangingPlan() { ClientId = ID };
                    }
                    else
                    {
                        // Any difference in the eight fields saves every field of the cloud
                        // record.
                        syncEntity =
                            remoteEntity.Description != dtDescription ||
                            remoteEntity.BackColorIndex != dtBackColorIndex ||
                            remoteEntity.WallWidth != dtWallWidth ||
                            remoteEntity.WallHeight != dtWallHeight ||
                            remoteEntity.HelplineBluePosX != dtHelplineBluePosX ||
                            remoteEntity.HelplineBluePosY != dtHelplineBluePosY ||
                            remoteEntity.HelplineRedPosX != dtHelplineRedPosX ||
                            remoteEntity.HelplineRedPosY != dtHelplineRedPosY;
                    }

                    if (syncEntity)
                    {
                        remoteEntity.Description = dtDescription;
                        remoteEntity.BackColorIndex = dtBackColorIndex;
                        remoteEntity.WallWidth = dtWallWidth;
                        remoteEntity.WallHeight = dtWallHeight;
                        remoteEntity.HelplineBluePosX = dtHelplineBluePosX;
                        remoteEntity.HelplineBluePosY = dtHelplineBluePosY;
                        remoteEntity.HelplineRedPosX = dtHelplineRedPosX;
                        remoteEntity.HelplineRedPosY = dtHelplineRedPosY;
                        await manager.SaveTaskAsync(remoteEntity);
                    }

                    if (progress != null)
                    {
                        int currProgress = tempCount * 100 / totalCount;
                        if (currProgress > lastProgress)
                        {
                            progress.Report(currProgress);
                            lastProgress = currProgress;
                        }
                    }
                    tempCount++;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            if (progress != null) progress.Report(100);
            // Moves the plan local-to-remote mark to server time plus one second.
            await UpdateLastSyncHangingPlansLocalToRemote();
        }

        /// <summary>
        /// Syncs hanging plan items; on insert it also exports the document thumbnail the plan
        /// shows for that item.
        /// </summary>
        public async Task SyncHangingPlanItemsAsync(IProgress<int> progress, CancellationToken ct)
        {
            HangingPlanItemManager hangingPlanItemManager = HangingPlanItemManager.DefaultManager;
            HangingPlanManager hangingPlanManager = HangingPlanManager.DefaultManager;
            DocumentManager documentManager = DocumentManager.DefaultManager;
            hangingPlanItemManager.UserKey = UserKey;
            hangingPlanItemManager.BackendId = BackendId;
            hangingPlanManager.UserKey = UserKey;
            hangingPlanManager.BackendId = BackendId;
            documentManager.UserKey = UserKey;
            documentManager.BackendId = BackendId;
            int totalCount = 0;
            int tempCount = 0;
            int lastProgress = 0;

            // Server time read before the fetch becomes the item RemoteToLocal mark.
            var tempLastSync = await DateTimeManager.DefaultManager.GetDbServerDateTime();

            // Fetches cloud items changed since the later of the two item marks.
            var remoteUpdatedEntitiesList = await hangingPlanItemManager.GetUpdatedHangingPlanItemsAsync(UpdatedSince(LastSyncHangingPlanItemsRemoteToLocal, LastSyncHangingPlanItemsLocalToRemote));
            totalCount = remoteUpdatedEntitiesList.Count();
            tempCount = 0;
            lastProgress = 0;

            var bdm = new DataManager(BackendDb);
            foreach (var entity in remoteUpdatedEntitiesList)
            {
                ct.ThrowIfCancellationRequested();
                var dictFields = new Dictionary<string, object>();
                // Both parent links use local ids, filled in on the cloud items by the plan and
                // document passes.
                dictFields.Add("fiHangingPlan", entity.HangingPlanClientId);
                dictFields.Add("fiDocument", entity.DocumentClientId);
                dictFields.Add("dtNewWidth", entity.NewWidth);
                dictFields.Add("dtNewHeight", entity.NewHeight);
                dictFields.Add("dtPosX", entity.PosX);
                dictFields.Add("dtPosY", entity.PosY);
                dictFields.Add("dtNote", entity.Note);


                // ClientId 0 means the item was made in the cloud; a deleted one has nothing local
                // to remove.
                if (entity.ClientId == 0)
                {
                    if (!entity.Deleted)
                    {
                        // Inserts the item under its local plan and document, then writes the new
                        // id back to the cloud record.
                        int newClientId = bdm.InsertHangingPlanItem(entity.HangingPlanClientId, entity.DocumentClientId, dictFields);
                        entity.ClientId = newClientId;
                        await hangingPlanItemManager.SaveTaskAsync(entity);
                        string hangingPlanItemThumbnailPath = Path.Combine(HyperlinkBase, $"Hanging\\{entity.HangingPlanClientId}");
                        bdm.ExportDocumentThumbnail(entity.DocumentClientId, hangingPlanItemThumbnailPath, String.Format("{0}.jpg", entity.DocumentClientId));
                    }
                }
                else 
                {
                    // Items already known locally are deleted or updated from the cloud record.
                    if (entity.Deleted)
                    {
                        bdm.DeleteHangingPlanItem(entity.ClientId);
                    }
                    else
                    {
                        bdm.UpdateHangingPlanItem(entity.ClientId, dictFields);
                    }
                }

                // Percent reported only when it rises, then 100 after the loop.
                if (progress != null)
                {
                    int currProgress = tempCount * 100 / totalCount;
                    if (currProgress > lastProgress)
                    {
                        progress.Report(currProgress);
                        lastProgress = currProgress;
                    }
                }
                tempCount++;
            }
            if (progress != null) progress.Report(100);
            // The item RemoteToLocal mark is the server time read before the fetch.
            LastSyncHangingPlanItemsRemoteToLocal = tempLastSync.LocalDateTime;

            var totalRemoteEntities = await hangingPlanItemManager.GetAllHangingPlanItemsAsync();
            DataTable localEntities = GetLocalHangingPlanItems();

            var localIDs = (from row in localEntities.AsEnumerable()
                            select row.Field<int>("ID")
                           ).ToList();

            // Cloud items matching no local ID are deleted from the cloud.
            var remoteEntitiesForDelete = totalRemoteEntities.Where(re => !localIDs.Contains(re.ClientId)).ToList();
            foreach (var item in remoteEntitiesForDelete)
            {
                await hangingPlanItemManager.DeleteAsync(item);
            }

            totalCount = localEntities.Rows.Count;
            tempCount = 0;
            lastProgress = 0;

            foreach (DataRow localRow in localEntities.Rows)
            {
                ct.ThrowIfCancellationRequested();
                bool syncEntity = false;

                try
                {
                    int ID = localRow.Field<int>("ID");
                    // Null parent links count as 0, which matters when a new cloud item looks up
                    // its parents by these ids.
                    int fiHangingPlan = localRow.Field<int?>("fiHangingPlan") ?? 0;
                    int fiDocument = localRow.Field<int?>("fiDocument") ?? 0;
                    int dtNewWidth = localRow.Field<int?>("dtNewWidth") ?? 0;
                    int dtNewHeight = localRow.Field<int?>("dtNewHeight") ?? 0;
                    int dtPosX = localRow.Field<int?>("dtPosX") ?? 0;
                    int dtPosY = localRow.Field<int?>("dtPosY") ?? 0;
                    string dtNote = localRow.Field<string>("dtNote");

                    var remoteEntity = totalRemoteEntities.Find(e => e.ClientId == ID);

                    if (remoteEntity == null)
                    {
                        syncEntity = true;
                        // A new cloud item needs the cloud Ids of its plan and document, so both
                        // must already be in the cloud, or reading Id throws.
                        remoteEntity = new HangingPlanItem() { ClientId = ID, HangingPlanId = (await hangingPlanManager.GetHangingPlanByClientIdAsync(fiHangingPlan)).Id, DocumentId = (await documentManager.GetDocumentByClientIdAsync(fiDocument)).Id };
                    }
                    else
                    {
                        // Compares the parent links, size, position and note; any difference saves
                        // the record.
                        syncEntity =
                            remoteEntity.HangingPlanClientId != fiHangingPlan ||
                            remoteEntity.DocumentClientId != fiDocument ||
                            remoteEntity.NewWidth != dtNewWidth ||
                            remoteEntity.NewHeight != dtNewHeight ||
                            remoteEntity.PosX != dtPosX ||
                            remoteEntity.PosY != dtPosY ||
                            remoteEntity.Note != dtNote;
                    }

                    if (syncEntity)
                    {
                        // Only the client-side parent ids are updated on a changed record; the
                        // cloud parent Ids set at creation stay as they are.
                        remoteEntity.HangingPlanClientId = fiHangingPlan;
                        remoteEntity.DocumentClientId = fiDocument;
                        remoteEntity.NewWidth = dtNewWidth;
                        remoteEntity.NewHeight = dtNewHeight;
                        remoteEntity.PosX = dtPosX;
                        remoteEntity.PosY = dtPosY;
                        remoteEntity.Note = dtNote;

                        await hangingPlanItemManager.SaveTaskAsync(remoteEntity);
                    }

                    if (progress != null)
                    {
                        int currProgress = tempCount * 100 / totalCount;
                        if (currProgress > lastProgress)
                        {
                            progress.Report(currProgress);
                            lastProgress = currProgress;
                        }
                    }
                    tempCount++;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
            if (progress != null) progress.Report(100);
            // Moves the item local-to-remote mark to server time plus one second.
            await UpdateLastSyncHangingPlanItemsLocalToRemote();
        }
    }
}
