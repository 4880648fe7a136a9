using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.WindowsAzure.MobileServices;
using Quararex.Azure;
using Xunit;

namespace QuararexAzure.Tests
{
    public class ManagerTests
    {
        public ManagerTests()
        {
            MobileServiceClient.StoreRoot = Path.Combine(Path.GetTempPath(), "QuararexAzure.Tests", Guid.NewGuid().ToString("N"));
            // dynamic lets one loop set UserKey and BackendId on managers of unrelated types; a
            // manager lacking either member would fail only at run time.
            foreach (var m in new dynamic[] { ContactManager.DefaultManager, WorkManager.DefaultManager, DocumentManager.DefaultManager,
                                              HangingPlanManager.DefaultManager, HangingPlanItemManager.DefaultManager })
            {
                m.UserKey = "user";
                m.BackendId = "backend";
            }
        }

        [Fact]
        public async Task ContactRoundTrip()
        {
            var manager = ContactManager.DefaultManager;
            // A second in the past, so the saves below fall after it with room to spare when the
            // updated-since query compares times.
            var before = DateTime.UtcNow.AddSeconds(-1);
            var contact = new Contact { ClientId = 7, Forename = "Ada" };
            await manager.SaveTaskAsync(contact);
            // The insert filled in Id, and the manager copied its own UserKey onto the contact.
            Assert.NotNull(contact.Id);
            Assert.Equal("user", contact.UserKey);
            contact.Surname = "Lovelace";
            // A contact that already has an Id is saved as an update of its row, which is why the
            // listings below find a single contact.
            await manager.SaveTaskAsync(contact);

            Assert.Equal("Lovelace", (await manager.GetContactAsync(contact.Id)).Surname);
            Assert.Equal(contact.Id, (await manager.GetContactByClientIdAsync(7)).Id);
            Assert.Single(await manager.GetContactsAsync());
            Assert.Single(await manager.GetUpdatedContactsAsync(before));
            Assert.Empty(await manager.GetUpdatedContactsAsync(DateTime.UtcNow.AddMinutes(1)));
            // Under another user key the same store lists nothing, so the listing is scoped to the
            // manager's key.
            manager.UserKey = "other";
            Assert.Empty(await manager.GetAllContactsAsync());
            manager.UserKey = "user";

            await manager.DeleteAsync(contact);
            // A missing id gives null from the manager, not an exception.
            Assert.Null(await manager.GetContactAsync(contact.Id));
        }

        [Fact]
        public async Task WorkRoundTripAndPagingPastFifty()
        {
            var manager = WorkManager.DefaultManager;
            var before = DateTime.UtcNow.AddSeconds(-1);
            // 120 works; the even ClientIds, 60 of them, get ContactId "c".
            for (int i = 1; i <= 120; i++)
                await manager.SaveTaskAsync(new Work { ClientId = i, Title = "W" + i, ContactId = i % 2 == 0 ? "c" : null });

            // The store answers at most 50 rows per query, so GetWorksAsync stops at 50, while
            // GetAllWorksAsync pages through all 120 and keeps ClientId order.
            Assert.Equal(50, (await manager.GetWorksAsync()).Count());
            var all = await manager.GetAllWorksAsync();
            Assert.Equal(Enumerable.Range(1, 120), all.Select(w => w.ClientId));
            Assert.Equal(120, (await manager.GetUpdatedWorksAsync(before)).Count);
            // 60 works match "c", yet only 50 come back, so this query reads a single page.
            Assert.Equal(50, (await manager.GetWorksByContactIdAsync("c")).Count());

            var work = await manager.GetWorkByClientIdAsync(99);
            var version = work.Version;
            work.Title = "changed";
            await manager.SaveTaskAsync(work);
            // Each update stamps a new Version, and the save copies it back into the object.
            Assert.NotEqual(version, work.Version);
            Assert.Equal("changed", (await manager.GetWorkAsync(work.Id)).Title);
            await manager.DeleteAsync(work);
            Assert.Null(await manager.GetWorkAsync(work.Id));
            Assert.Equal(119, (await manager.GetAllWorksAsync()).Count);
        }

        [Fact]
        public async Task DocumentRoundTrip()
        {
            var manager = DocumentManager.DefaultManager;
            var before = DateTime.UtcNow.AddSeconds(-1);
            var doc = new Document { ClientId = 3, WorkId = "w1", Hyperlink = "a.jpg" };
            await manager.SaveTaskAsync(doc);
            doc.Sort = 2;
            await manager.SaveTaskAsync(doc);

            Assert.Equal(2, (await manager.GetDocumentByClientIdAsync(3)).Sort);
            Assert.Single(await manager.GetDocumentsByWorkIdAsync("w1"));
            Assert.Single(await manager.GetDocumentsAsync());
            Assert.Single(await manager.GetUpdatedDocumentsAsync(before));
            await manager.DeleteAsync(doc);
            Assert.Empty(await manager.GetAllDocumentsAsync());
            // Document has a Deleted member, so the delete only marks the row. The full listing
            // leaves the row out, while the updated-since listing still returns it with Deleted
            // set.
            Assert.True((await manager.GetUpdatedDocumentsAsync(before)).Single().Deleted);
        }

        [Fact]
        public async Task HangingPlanAndItemRoundTrip()
        {
            var plans = HangingPlanManager.DefaultManager;
            var items = HangingPlanItemManager.DefaultManager;
            var before = DateTime.UtcNow.AddSeconds(-1);
            var plan = new HangingPlan { ClientId = 1, Description = "Wall" };
            await plans.SaveTaskAsync(plan);
            plan.WallWidth = 400;
            await plans.SaveTaskAsync(plan);
            var item = new HangingPlanItem { ClientId = 5, HangingPlanId = plan.Id, DocumentId = "d1" };
            await items.SaveTaskAsync(item);
            item.PosX = 10;
            await items.SaveTaskAsync(item);

            Assert.Equal(400, (await plans.GetHangingPlanByClientIdAsync(1)).WallWidth);
            Assert.Single(await plans.GetHangingPlansAsync());
            Assert.Single(await plans.GetUpdatedHangingPlansAsync(before));
            Assert.Equal(10, (await items.GetHangingPlanItemsByDocumentIdAsync("d1")).Single().PosX);
            Assert.Single(await items.GetHangingPlanItemsAsync());
            Assert.Single(await items.GetUpdatedHangingPlanItemsAsync(before));

            await items.DeleteAsync(item);
            await plans.DeleteAsync(plan);
            Assert.Empty(await items.GetAllHangingPlanItemsAsync());
            Assert.Empty(await plans.GetAllHangingPlansAsync());
        }

        [Fact]
        public async Task AccountByKeyAndTodoOpenItems()
        {
            var accounts = AccountManager.DefaultManager;
            await accounts.SaveTaskAsync(new Account { QuararexWvKey = "k1", CloudUserKey = "1" });
            var account = await accounts.GetAccountFromKeyAsync("k1");
            account.Blacklist = true;
            await accounts.SaveTaskAsync(account);
            Assert.True((await accounts.GetAccountFromKeyAsync("k1")).Blacklist);
            // An unknown key gives null rather than an exception.
            Assert.Null(await accounts.GetAccountFromKeyAsync("k2"));
            Assert.Single(await accounts.GetAllAccountsAsync());

            var todos = TodoItemManager.DefaultManager;
            await todos.SaveTaskAsync(new TodoItem { Text = "open" });
            var done = new TodoItem { Text = "done" };
            await todos.SaveTaskAsync(done);
            done.Done = true;
            await todos.SaveTaskAsync(done);
            // Only the item not marked Done is listed as open.
            Assert.Equal("open", (await todos.GetTodoItemsAsync()).Single().Text);
        }

        [Fact]
        public async Task UpdateOfUnknownItemFailsAndSoDoQueriesOnAnUnreadableStore()
        {
            // An Id that was never inserted makes the save an update; the store's not-found
            // MobileServiceInvalidOperationException reaches the caller with its type unchanged.
            await Assert.ThrowsAsync<MobileServiceInvalidOperationException>(
                () => ContactManager.DefaultManager.SaveTaskAsync(new Contact { Id = "nope" }));
            // StoreFolder gives this folder name for a client URL with host mobilebackend.example,
            // port 443 and a bare "/" path: host, underscore, port, and nothing for the path. It
            // is the folder the managers' tables read.
            var store = Path.Combine(MobileServiceClient.StoreRoot, "mobilebackend.example_443");
            Directory.CreateDirectory(store);
            foreach (var table in new[] { "Contact", "Work", "HangingPlan" })
                File.WriteAllText(Path.Combine(store, table + ".json"), "not json");
            // Each table file now holds "not json", so loading it fails; the managers pass the
            // failure on instead of answering an empty list.
            await Assert.ThrowsAnyAsync<Exception>(() => ContactManager.DefaultManager.GetAllContactsAsync());
            await Assert.ThrowsAnyAsync<Exception>(() => WorkManager.DefaultManager.GetUpdatedWorksAsync(DateTime.UtcNow));
            await Assert.ThrowsAnyAsync<Exception>(() => HangingPlanManager.DefaultManager.GetHangingPlanByClientIdAsync(1));
        }

        [Fact]
        public async Task StorageUploadDownloadDelete()
        {
            var storage = new Storage("test" + Guid.NewGuid().ToString("N"));
            var source = Path.GetTempFileName();
            var target = source + ".back";
            File.WriteAllText(source, "blob content");
            // The blob name contains a slash; upload, download and delete all address it by the
            // same string.
            await storage.UploadBlobInContainerAsync(source, storage.ContainerName, "a/b.txt", CancellationToken.None);
            await storage.DownloadBlobFromContainerAsync(storage.ContainerName, "a/b.txt", target, CancellationToken.None);
            Assert.Equal("blob content", File.ReadAllText(target));
            await storage.DeleteBlobFromContainerAsync(storage.ContainerName, "a/b.txt", CancellationToken.None);
            // Once the blob is deleted, a download of it throws.
            await Assert.ThrowsAnyAsync<Exception>(() => storage.DownloadBlobFromContainerAsync(storage.ContainerName, "a/b.txt", target, CancellationToken.None));
        }
    }
}
