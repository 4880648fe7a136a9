using Microsoft.WindowsAzure.MobileServices;
using Microsoft.WindowsAzure.MobileServices.Sync;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Quararex.Azure
{
    public class ContactManager
    {
        /// <summary>
        /// Gets or sets the current user key. This should equal the id of a master account.
        /// </summary>
        public string UserKey { get; set; }
        /// <summary>
        /// Gets or sets the client's globally unique Id.
        /// </summary>
        public string BackendId { get; set; }

        static ContactManager defaultInstance = new ContactManager();
        MobileServiceClient client;
        IMobileServiceTable<Contact> table;

        private ContactManager()
        {
            client = new MobileServiceClient(Constants.ApplicationURL);
            table = client.GetTable<Contact>();
        }

        /// <summary>
        /// Gets the instance of Manager to interact with Contacts.
        /// </summary>
        public static ContactManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public MobileServiceClient CurrentClient { get { return client; } }

        public bool IsOfflineEnabled
        {
            get { return (table is IMobileServiceSyncTable<Contact>); }
        }

        /// <summary>
        /// Gets a list of all entities in the database. Asynchronous call to get 50 items per call.
        /// </summary>
        /// <param name="syncItems">For offline sync usage, only, not supported from backend.</param>
        /// <returns>The list of items, or null when an MobileServiceInvalidOperationException or an generic exception occured.</returns>
        public async Task<IEnumerable<Contact>> GetContactsAsync(bool syncItems = false)
        {
            try
            {
                return await table
                    .Where(e => e.UserKey == UserKey && e.BackendId == BackendId)
                    .ToEnumerableAsync();
            }
            catch (MobileServiceInvalidOperationException) { throw; }
            catch (Exception) { throw; }
        }

        /// <summary>
        /// Gets an entity from id. Saves data consumption.
        /// </summary>
        /// <param name="entityId">The identifier of entity.</param>
        /// <returns>A single entity. Null if not found.</returns>
        public async Task<Contact> GetContactAsync(string entityId)
        {
            try
            {
                return await table.LookupAsync(entityId);
            }
            catch (MobileServiceInvalidOperationException msioe) when (msioe.Response?.StatusCode == System.Net.HttpStatusCode.NotFound) { return null; }
            catch (MobileServiceInvalidOperationException) { throw; }
            catch (Exception) { throw; }
        }

        public async Task<Contact> GetContactByClientIdAsync(int clientId)
        {
            try
            {
                return (await table
                    .Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.ClientId == clientId)
                    .ToEnumerableAsync()).FirstOrDefault();
            }
            catch (MobileServiceInvalidOperationException) { throw; }
            catch (Exception) { throw; }
        }

        /// <summary>
        /// Gets a list of all entities, even more than 50 items. Wrapped Call of GetContactsAsync.
        /// </summary>
        /// <returns>The list of items, or null when an MobileServiceInvalidOperationException or an generic exception occured.</returns>
        public async Task<List<Contact>> GetAllContactsAsync()
        {
            try
            {
                var allItems = new List<Contact>();
                var items = await table
                    .Where(e => e.UserKey == UserKey && e.BackendId == BackendId)
                    .IncludeTotalCount().ToEnumerableAsync();
                var ct = (items as IQueryResultEnumerable<Contact>).TotalCount;
                var totalPages = Math.Ceiling(ct / 50.0);
                allItems.AddRange(items);

                for (int page = 2; page <= totalPages; page++)
                {
                    items = await table
                        .Where(e => e.UserKey == UserKey && e.BackendId == BackendId)
                        .Skip((page - 1) * 50).ToEnumerableAsync();
                    allItems.AddRange(items);
                }
                return allItems;
            }
            catch (MobileServiceInvalidOperationException) { throw; }
            catch (Exception) { throw; }
        }

        /// <summary>
        /// Gets a list of updated entities after last sync date.
        /// </summary>
        /// <param name="fromLastSync">The Last sync date.</param>
        /// <returns>A list with all updated entities, even more than 50. </returns>
        public async Task<List<Contact>> GetUpdatedContactsAsync(DateTime fromLastSync)
        {
            try
            {
                var allItems = new List<Contact>();
                var items = await table
                    .Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted()
                    .IncludeTotalCount().ToEnumerableAsync();
                var ct = (items as IQueryResultEnumerable<Contact>).TotalCount;
                var totalPages = Math.Ceiling(ct / 50.0);
                allItems.AddRange(items);

                for (int page = 2; page <= totalPages; page++)
                {
                    items = await table
                        .Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted()
                        .Skip((page - 1) * 50).ToEnumerableAsync();
                    allItems.AddRange(items);
                }
                return allItems;
            }
            catch(MobileServiceInvalidOperationException) { throw; }
            catch(Exception) { throw; }
        }

        /// <summary>
        /// Saves/updates an item. Updates are already implemented.
        /// </summary>
        /// <param name="item">The item to save</param>
        public async Task SaveTaskAsync(Contact item)
        {
            if (item.Id == null)
            {
                item.UserKey = UserKey;
                item.BackendId = BackendId;
                await table.InsertAsync(item);
            }
            else
            {
                await table.UpdateAsync(item);
            }
        }

        /// <summary>
        /// Deletes an item.
        /// </summary>
        /// <param name="item">The item to delete.</param>
        public async Task DeleteAsync(Contact item)
        {
            await table.DeleteAsync(item);
        }
    }
}
