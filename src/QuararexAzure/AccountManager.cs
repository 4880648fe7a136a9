using Microsoft.WindowsAzure.MobileServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Quararex.Azure
{
    public class AccountManager
    {
        static AccountManager defaultInstance = new AccountManager();
        MobileServiceClient client;
        IMobileServiceTable<Account> table;

        private AccountManager()
        {
            client = new MobileServiceClient(Constants.ApplicationURL);
            table = client.GetTable<Account>();
        }

        public static AccountManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public MobileServiceClient CurrentClient { get { return client; } }

        /// <summary>
        /// Gets a list of all entities in the database. Asynchronous call to get 50 items per call.
        /// </summary>
        /// <returns>The list of items, or null when an MobileServiceInvalidOperationException or an generic exception occured.</returns>
        public async Task<IEnumerable<Account>> GetAccountsAsync()
        {
            try
            {
                return await table.ToEnumerableAsync();
            }
            catch (MobileServiceInvalidOperationException) { }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// Gets a list of all entities, even more than 50 items. Wrapped Call of GetAccountsAsync.
        /// </summary>
        /// <returns>The list of items, or null when an MobileServiceInvalidOperationException or an generic exception occured.</returns>
        public async Task<List<Account>> GetAllAccountsAsync()
        {
            try
            {
                var allItems = new List<Account>();
                var items = await table.IncludeTotalCount().ToEnumerableAsync();
                var ct = (items as IQueryResultEnumerable<Account>).TotalCount;
                var totalPages = Math.Ceiling(ct / 50.0);
                allItems.AddRange(items);

                for (int page = 2; page <= totalPages; page++)
                {
                    items = await table.Skip((page - 1) * 50).ToEnumerableAsync();
                    allItems.AddRange(items);
                }
                return allItems;
            }
            catch (MobileServiceInvalidOperationException) { }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// Gets a list of updated entities after last sync date.
        /// </summary>
        /// <param name="fromLastSync">The Last sync date.</param>
        /// <returns>A list with all updated entities, even more than 50. </returns>
        public async Task<List<Account>> GetUpdatedAccountsAsync(DateTime fromLastSync)
        {
            try
            {
                var allItems = new List<Account>();
                var items = await table.Where(e => e.UpdatedAt >= fromLastSync).IncludeTotalCount().ToEnumerableAsync();
                var ct = (items as IQueryResultEnumerable<Account>).TotalCount;
                var totalPages = Math.Ceiling(ct / 50.0);
                allItems.AddRange(items);

                for (int page = 2; page <= totalPages; page++)
                {
                    items = await table.Where(e => e.UpdatedAt >= fromLastSync).Skip((page - 1) * 50).ToEnumerableAsync();
                    allItems.AddRange(items);
                }
                return allItems;
            }
            catch (MobileServiceInvalidOperationException) { }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// Gets a specific account from key
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public async Task<Account> GetAccountFromKeyAsync(string key)
        {
            try
            {
                var accounts = await table
                    .Where(e => e.QuararexWvKey == key)
                    .ToListAsync();
                if (accounts.Count > 0)
                    return accounts[0];
            }
            catch (MobileServiceInvalidOperationException) { }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// Saves/updates an item. Updates are already implemented.
        /// </summary>
        /// <param name="item">The item to save</param>
        public async Task SaveTaskAsync(Account item)
        {
            if (item.Id == null)
            {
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
        /// <returns></returns>
        public async Task DeleteAsync(Account item)
        {
            await table.DeleteAsync(item);
        }
    }
}
