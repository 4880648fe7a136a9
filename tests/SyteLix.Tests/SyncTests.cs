/*
 * Tests SyteLix's Sync end to end. Each test instance builds a backend and a local SQLite database
 * from the SQL scripts in src/QuadeRia/Data, inside a fresh temp folder whose "cloud" subfolder is
 * the Mobile Services store, and seeds the backend. SyncAll runs the five sync steps in a fixed
 * order and then records the sync time. The tests check that local rows and the document's file
 * reach the cloud, and that cloud edits come back. They also check that later local edits go up,
 * that last-sync times survive a new Sync, and how progress and cancellation behave.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.WindowsAzure.MobileServices;
using MinoLor.Data;
using MinoLor.Data.Backend;
using Mono.Data.Sqlite;
using Quararex.Azure;
using SyteLix;
using Xunit;

namespace SyteLix.Tests
{
    public class SyncTests
    {
        /// <summary>
        /// Climbs five folders from the test binaries, so the scripts are found only when the build
        /// output sits five levels below the folder that holds src, as under the project's bin,
        /// configuration and framework folders.
        /// </summary>
        static readonly string DataFolder = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "src", "QuadeRia", "Data"));
        /// <summary>
        /// A new folder per test instance, and xUnit makes one instance per test, so every test
        /// starts from fresh databases and an empty cloud store.
        /// </summary>
        readonly string folder = Path.Combine(Path.GetTempPath(), "SyteLix.Tests", Guid.NewGuid().ToString("N"));
        readonly string backend, local;
        /// <summary>
        /// Also the blob container that the first test downloads the document's file from.
        /// </summary>
        readonly string userKey = "4711";

        class Recorder : IProgress<int>
        {
            public readonly List<int> Values = new List<int>();
            public void Report(int value) => Values.Add(value);
        }

        static string MakeDb(string file, string script)
        {
            Execute(file, File.ReadAllText(Path.Combine(DataFolder, script + ".sql")));
            return file;
        }

        // Runs SQL on the file itself, each ? taking the next value.
        static void Execute(string file, string sql, params object[] values)
        {
            using (var connection = new SqliteConnection("Data Source=" + file + ";Version=3;"))
            {
                connection.Open();
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sql;
                    foreach (var value in values)
                        cmd.Parameters.Add(new SqliteParameter { Value = value });
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public SyncTests()
        {
            Directory.CreateDirectory(Path.Combine(folder, "HyperlinkBase", "Temp"));
            MobileServiceClient.StoreRoot = Path.Combine(folder, "cloud");
            backend = MakeDb(Path.Combine(folder, "quararexb.accdb"), "backend");
            local = MakeDb(Path.Combine(folder, "quararexlocal.accdb"), "local");
            // The backend GUID becomes the first part of the document's blob name, as the download
            // in the first test shows.
            DataUtility.SetBackendGUID(backend, "backend-guid");

            var thumbnail = Path.Combine(folder, "photo.jpg");
            File.WriteAllBytes(thumbnail, new byte[] { 9, 8, 7 });
            using (var dm = new DataManager(backend))
            {
                var contact = dm.InsertContact(new Dictionary<string, object> { { "dtForename", "Ada" }, { "dtSurname", "Lovelace" } });
                var work = dm.InsertWork(new Dictionary<string, object> { { "dtTitle", "Bild" }, { "fiArtist", contact }, { "dtWidth", 40m } });
                dm.InsertWork(new Dictionary<string, object> { { "dtTitle", "Ohne Künstler" } });
                // The hyperlink is relative and starts with a backslash; the first test finds the
                // blob under the GUID joined with this path minus that backslash.
                var document = dm.InsertDocument(work, new Dictionary<string, object> { { "dtHyperlink", "\\Work\\1\\photo.jpg" } });
                dm.SaveThumbnailInDocument(document, thumbnail);
                // The plan goes in by plain SQL, and the item below refers to plan ID 1, the ID
                // the first row of the fresh table is expected to get.
                Execute(backend, "INSERT INTO tblHangingPlan (dtDescription, dtWallWidth) VALUES (?, ?)", "Wand", 500);
                dm.InsertHangingPlanItem(1, document, new Dictionary<string, object> { { "dtPosX", 10 } });
            }
        }

        /// <summary>
        /// Runs the steps in the example program's order and records the last-sync time only after
        /// all of them succeed.
        /// </summary>
        async Task SyncAll(Sync sync, IProgress<int> progress = null, CancellationToken ct = default(CancellationToken))
        {
            await sync.SyncContactsAsync(progress, ct);
            await sync.SyncWorksAsync(progress, ct);
            await sync.SyncDocumentsAsync(progress, ct);
            await sync.SyncHangingPlansAsync(progress, ct);
            await sync.SyncHangingPlanItemsAsync(progress, ct);
            await sync.UpdateLastSync();
        }

        [Fact]
        public async Task LocalRowsReachTheCloudAndTheDocumentsFileBlobStorage()
        {
            var sync = new Sync(userKey, backend, local);
            await SyncAll(sync);

            Assert.Equal("Lovelace", (await ContactManager.DefaultManager.GetAllContactsAsync()).Single().Surname);
            var works = await WorkManager.DefaultManager.GetAllWorksAsync();
            Assert.Equal(new[] { "Bild", "Ohne Künstler" }, works.OrderBy(w => w.ClientId).Select(w => w.Title));
            Assert.Equal(40, works.Single(w => w.ClientId == 1).Width);
            var document = (await DocumentManager.DefaultManager.GetAllDocumentsAsync()).Single();
            // The document's WorkId holds the cloud Id of its work, not the backend's fiWork
            // number.
            Assert.Equal(works.Single(w => w.ClientId == 1).Id, document.WorkId);
            Assert.Equal(500, (await HangingPlanManager.DefaultManager.GetAllHangingPlansAsync()).Single().WallWidth);
            Assert.Equal(document.Id, (await HangingPlanItemManager.DefaultManager.GetAllHangingPlanItemsAsync()).Single().DocumentId);

            var download = Path.Combine(folder, "download.jpg");
            await sync.CloudStorage.DownloadBlobFromContainerAsync(userKey, Path.Combine("backend-guid", "Work\\1\\photo.jpg"), download, CancellationToken.None);
            Assert.Equal(new byte[] { 9, 8, 7 }, File.ReadAllBytes(download));
        }

        [Fact]
        public async Task CloudChangesReachTheBackend()
        {
            var sync = new Sync(userKey, backend, local);
            await SyncAll(sync);
            // Changes in the cloud in the second after a sync count as its own (LocalToRemote time).
            await Task.Delay(1100);
            var contacts = ContactManager.DefaultManager;
            var newContact = new Contact { Forename = "Grace", Surname = "Hopper" };
            await contacts.SaveTaskAsync(newContact);
            var ada = (await contacts.GetAllContactsAsync()).Single(c => c.ClientId == 1);
            ada.Surname = "King";
            await contacts.SaveTaskAsync(ada);
            // A backend deletion made after the first sync; the second sync must remove this work
            // from the cloud, leaving only ClientId 1.
            Execute(backend, "DELETE FROM tblWork WHERE ID = ?", 2);
            var plan = new HangingPlan { Description = "aus der Cloud" };
            await HangingPlanManager.DefaultManager.SaveTaskAsync(plan);
            // Document has a Deleted member, so this delete only marks the cloud row, and the sync
            // must carry the deletion down to tblDocument.
            await DocumentManager.DefaultManager.DeleteAsync((await DocumentManager.DefaultManager.GetAllDocumentsAsync()).Single());

            await SyncAll(sync);

            var rows = DataUtility.ExecuteSelect(backend, "SELECT ID, dtSurname FROM tblContact ORDER BY ID");
            // The cloud rename of Ada to King came down to the backend, and Grace Hopper, created
            // in the cloud, became backend row 2.
            Assert.Equal(new[] { "King", "Hopper" }, rows.Rows.Cast<System.Data.DataRow>().Select(r => r["dtSurname"]));
            // That new backend ID, 2, was written back as the cloud contact's ClientId.
            Assert.Equal(2, (await contacts.GetContactAsync(newContact.Id)).ClientId);
            Assert.Equal(new[] { 1 }, (await WorkManager.DefaultManager.GetAllWorksAsync()).Select(w => w.ClientId));
            Assert.Equal(0, DataUtility.ExecuteSelect(backend, "SELECT ID FROM tblDocument").Rows.Count);
            Assert.Contains(await HangingPlanManager.DefaultManager.GetAllHangingPlansAsync(), p => p.Id == plan.Id);
        }

        [Fact]
        public async Task LocalEditsAfterASyncReachTheCloud()
        {
            var sync = new Sync(userKey, backend, local);
            // A second document with an empty hyperlink; it is synced once and then deleted
            // locally below.
            Execute(backend, "INSERT INTO tblDocument (fiWork, dtSort, dtHyperlink) VALUES (?, ?, ?)", 1, 2, "");
            await SyncAll(sync);
            Execute(backend, "UPDATE tblWork SET dtTitle = ?, fiArtist = NULL WHERE ID = ?", "Neu", 1);
            Execute(backend, "DELETE FROM tblDocument WHERE dtHyperlink = ?", "");

            // After this sync the cloud must show the new title and the cleared artist, and only
            // the document with a hyperlink may remain of the two.
            await SyncAll(sync);

            var work = (await WorkManager.DefaultManager.GetAllWorksAsync()).Single(w => w.ClientId == 1);
            Assert.Equal("Neu", work.Title);
            Assert.Null(work.ContactClientId);
            Assert.Single(await DocumentManager.DefaultManager.GetAllDocumentsAsync());
        }

        [Fact]
        public async Task LastSyncTimesAreStoredAndReadBack()
        {
            var sync = new Sync(userKey, backend, local);
            // Before any sync, the stored times read as DateTime.MinValue.
            Assert.Equal(DateTime.MinValue, sync.LastSyncWorksLocalToRemote);
            var before = DateTime.UtcNow.AddSeconds(-1);
            await SyncAll(sync);
            // A new Sync on the same files reads back the times the first one saved, so they are
            // stored and not only held in memory.
            var again = new Sync(userKey, backend, local);
            Assert.InRange(again.LastSyncWorksLocalToRemote, before, DateTime.UtcNow.AddSeconds(2));
            Assert.InRange(again.LastSyncContactsRemoteToLocal, before, DateTime.UtcNow.AddSeconds(2));
            Assert.InRange(again.LastSync, before, DateTime.UtcNow.AddSeconds(2));
        }

        [Fact]
        public async Task ProgressEndsAtHundredAndCancellationStopsAStep()
        {
            var sync = new Sync(userKey, backend, local);
            var progress = new Recorder();
            await sync.SyncContactsAsync(progress, CancellationToken.None);
            // A finished step reports 100 as its last progress value.
            Assert.Equal(100, progress.Values.Last());

            Execute(backend, "UPDATE tblWork SET dtTitle = ?", "geändert");
            var cancelled = new CancellationTokenSource();
            cancelled.Cancel();
            // With a token cancelled in advance, the works step throws OperationCanceledException,
            // and none of the works reaches the cloud.
            await Assert.ThrowsAnyAsync<OperationCanceledException>(() => sync.SyncWorksAsync(null, cancelled.Token));
            Assert.Empty(await WorkManager.DefaultManager.GetAllWorksAsync());
        }
    }
}
