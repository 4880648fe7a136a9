/*
 * Gives the app one shared client for the backend's Work table through DefaultManager. Each query
 * is scoped to the current UserKey and BackendId, and new items are stamped with both keys on
 * insert. Set these two properties before calling any method, because every filter reads them when
 * the query runs. There are single-row lookups by Id or client id, contact-filtered and full
 * listings, paged reads of all rows or of rows changed since a time, and save and delete
 * operations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.WindowsAzure.MobileServices;
using Microsoft.WindowsAzure.MobileServices.Sync;

namespace Quararex.Azure
{
    public class WorkManager
    {
        static WorkManager defaultInstance = new WorkManager();
        MobileServiceClient client;

        IMobileServiceTable<Work> table;

        /// <summary>
        /// UserKey and BackendId are mutable shared state on the singleton. Changing them changes
        /// the scope of every later query and insert.
        /// </summary>
        public string UserKey { get; set; }

        public string BackendId { get; set; }

        private WorkManager()
        {
            this.client = new MobileServiceClient(Constants.ApplicationURL);
            this.table = client.GetTable<Work>();
        }

        public static WorkManager DefaultManager
        {
            get { return defaultInstance; }
            private set
            {
                defaultInstance = value;
            }
        }

        public MobileServiceClient CurrentClient
        {
            get { return client; }
        }

        public bool IsOfflineEnabled
        {
            get { return table is Microsoft.WindowsAzure.MobileServices.Sync.IMobileServiceSyncTable<Work>; }
        }

        public async Task<IEnumerable<Work>> GetWorksAsync(bool syncItems = false)
        {
            try
            {
                // Both equality tests are sent to the backend as part of the filter, so rows
                // belonging to other users or backends are never returned.
                IMobileServiceTableQuery<Work> query = table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId);
                IEnumerable<Work> items = await query.ToEnumerableAsync();

                return items;
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task<Work> GetWorkAsync(string entityId)
        {
            try
            {
                Work work = await table.LookupAsync(entityId);

                return work;
            }
            catch (MobileServiceInvalidOperationException msioe) when (msioe.Response?.StatusCode == System.Net.HttpStatusCode.NotFound)
            {
                return null;
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task<Work> GetWorkByClientIdAsync(int clientId)
        {
            try
            {
                IEnumerable<Work> items = await table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId && e.ClientId == clientId).ToEnumerableAsync();
                // FirstOrDefault yields null when no row matches. When several rows share the
                // client id, the first one in the returned order wins.
                if (items != null)
                {
                    return items.FirstOrDefault();
                }
                else
                {
                    return null;
                }
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task<List<Work>> GetAllWorksAsync()
        {
            try
            {
                const int pageSize = 50;
                List<Work> allItems = new List<Work>();
                // IncludeTotalCount makes the backend report the full match count alongside the
                // first batch. The cast on the next line relies on that result shape.
                IEnumerable<Work> items = await table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId).IncludeTotalCount().ToEnumerableAsync();
                long ct = ((IQueryResultEnumerable<Work>)items).TotalCount;
                // Example: with 120 matches, 120 / 50.0 = 2.4, which rounds up to 3. The loop then
                // runs for page 2 with Skip 50 and for page 3 with Skip 100, and every batch is
                // appended.
                double totalPages = Math.Ceiling(ct / (double)pageSize);

                allItems.AddRange(items);
                // The first batch already came back with the count query, so the loop starts at
                // page 2.
                for (int page = 1 + 1; page <= totalPages; page++)
                {
                    items = await table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId).Skip((page - 1) * pageSize).ToEnumerableAsync();
                    allItems.AddRange(items);
                }

                return allItems;
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task<List<Work>> GetUpdatedWorksAsync(DateTime fromLastSync)
        {
            try
            {
                const int pageSize = 50;
                List<Work> allItems = new List<Work>();
                // The >= comparison re-includes rows updated exactly at fromLastSync.
                // IncludeDeleted adds soft-deleted rows so that removals can be applied by the
                // caller.
                IEnumerable<Work> items = await table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().IncludeTotalCount().ToEnumerableAsync();
                long ct = ((IQueryResultEnumerable<Work>)items).TotalCount;
                double totalPages = Math.Ceiling(ct / (double)pageSize);

                allItems.AddRange(items);
                // This loop has the same page arithmetic as GetAllWorksAsync, driven by the count
                // of changed rows.
                for (int page = 1 + 1; page <= totalPages; page++)
                {
                    items = await table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().Skip((page - 1) * pageSize).ToEnumerableAsync();
                    allItems.AddRange(items);
                }

                return allItems;
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task<IEnumerable<Work>> GetWorksByContactIdAsync(string contactId)
        {
            try
            {
                // The contact filter is combined with the user and backend scope, so a matching
                // contact id from another user's rows is never returned.
                IMobileServiceTableQuery<Work> query = table.Where((e) => e.UserKey == this.UserKey && e.BackendId == this.BackendId && e.ContactId == contactId);

                IEnumerable<Work> items = await query.ToEnumerableAsync();

                return items;
            }
            catch (MobileServiceInvalidOperationException msioe)
            {
                throw;
            }
            catch (Exception e)
            {
                throw;
            }
        }

        public async Task SaveTaskAsync(Work item)
        {
            // Only new items get the current scoping keys. Updates send whatever UserKey and
            // BackendId the item already holds.
            if (item.Id == null)
            {
                item.UserKey = this.UserKey;
                item.BackendId = this.BackendId;
                await table.InsertAsync(item);
            }
            else
            {
                await table.UpdateAsync(item);
            }
        }

        public async Task DeleteAsync(Work item)
        {
            // The delete targets the item's Id. The other field values on the item are not used to
            // pick the row.
            await table.DeleteAsync(item);
        }
    }
}
