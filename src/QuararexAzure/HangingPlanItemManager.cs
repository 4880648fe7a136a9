using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.WindowsAzure.MobileServices;
using System.Threading.Tasks;

namespace Quararex.Azure
{
    public class HangingPlanItemManager
    {
        MobileServiceClient client;
        IMobileServiceTable<HangingPlanItem> table;

        public string UserKey { get; set; }
        public string BackendId { get; set; }

        //initialize
        public HangingPlanItemManager()
        {
            client = new MobileServiceClient(Constants.ApplicationURL);
            table = client.GetTable<HangingPlanItem>();
        }

        static HangingPlanItemManager defaultInstance = new HangingPlanItemManager();

        public static HangingPlanItemManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public MobileServiceClient CurrentClient
        {
            get { return client; }
        }

        // Get items with paging. Default page size is 50 items
        public async Task<IEnumerable<HangingPlanItem>> GetHangingPlanItemsAsync()
        {
            try
            {
                return await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).ToEnumerableAsync();                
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

        // Get items with paging. Default page size is 50 items
        //Filtering are thus limited to calling ToListAsync with predicates that are OData v3-compatible expressions
        public async Task<IEnumerable<HangingPlanItem>> GetHangingPlanItemsByDocumentIdAsync(string documentId)
        {
            try
            {                
                return await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.DocumentId == documentId).ToEnumerableAsync();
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

        public async Task<List<HangingPlanItem>> GetAllHangingPlanItemsAsync()
        {
            try
            {
                //we use this var to store all the options
                List<HangingPlanItem> allItems = new List<HangingPlanItem>();

                //works for logged-in user and compatible api
                var everything = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).IncludeTotalCount().ToEnumerableAsync();
                var numItems = (everything as IQueryResultEnumerable<HangingPlanItem>).TotalCount;

                // Figure out how many queries we'll need to run to pull down all the data (based off an default page size of 50 items)
                var numPages = Math.Ceiling((numItems / 50.0));
                allItems.AddRange(everything);

                // For each additional page, query and add to the allItems variable
                for (int currentPage = 2; currentPage <= numPages; currentPage++)
                {                                        
                    var items = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).Skip((currentPage - 1) * 50).ToEnumerableAsync();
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

        // Get items with paging. Default page size is 50 items
        public async Task<List<HangingPlanItem>> GetUpdatedHangingPlanItemsAsync(DateTime fromLastSync)
        {
            try
            {
                //we use this var to store all the options
                List<HangingPlanItem> allItems = new List<HangingPlanItem>();

                //works for logged-in user and compatible api
                var everything = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().IncludeTotalCount().ToEnumerableAsync();
                var numItems = (everything as IQueryResultEnumerable<HangingPlanItem>).TotalCount;

                // Figure out how many queries we'll need to run to pull down all the data (based off an default page size of 50 items)
                var numPages = Math.Ceiling((numItems / 50.0));
                allItems.AddRange(everything);

                // For each additional page, query and add to the allItems variable
                for (int currentPage = 2; currentPage <= numPages; currentPage++)
                {
                    var items = await table.IncludeDeleted().Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).Skip((currentPage - 1) * 50).ToEnumerableAsync();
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

        //CRUD
        //C
        public async Task SaveTaskAsync(HangingPlanItem item)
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

        //D
        public async Task DeleteAsync(HangingPlanItem item)
        {
            await table.DeleteAsync(item);
        }

    }
}
