using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.WindowsAzure.MobileServices;
using System.Threading.Tasks;

namespace Quararex.Azure
{
    public class HangingPlanManager
    {
        MobileServiceClient client;
        IMobileServiceTable<HangingPlan> table;

        public string UserKey { get; set; }
        public string BackendId { get; set; }

        //initialize
        public HangingPlanManager()
        {
            client = new MobileServiceClient(Constants.ApplicationURL);
            table = client.GetTable<HangingPlan>();
        }

        static HangingPlanManager defaultInstance = new HangingPlanManager();

        public static HangingPlanManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public MobileServiceClient CurrentClient
        {
            get { return client; }
        }

        // Get items with paging. Default page size is 50 items
        public async Task<IEnumerable<HangingPlan>> GetHangingPlansAsync()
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
        public async Task<HangingPlan> GetHangingPlanByClientIdAsync(int clientId)
        {
            try
            {
                var hangingPlans = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.ClientId == clientId).ToEnumerableAsync();
                return hangingPlans.FirstOrDefault();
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
        
        public async Task<List<HangingPlan>> GetAllHangingPlansAsync()
        {
            try
            {
                //we use this var to store all the options
                List<HangingPlan> allItems = new List<HangingPlan>();

                //works for logged-in user and compatible api
                var everything = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).IncludeTotalCount().ToEnumerableAsync();
                var numItems = (everything as IQueryResultEnumerable<HangingPlan>).TotalCount;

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
        public async Task<List<HangingPlan>> GetUpdatedHangingPlansAsync(DateTime fromLastSync)
        {
            try
            {
                //we use this var to store all the options
                List<HangingPlan> allItems = new List<HangingPlan>();

                //works for logged-in user and compatible api
                var everything = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().IncludeTotalCount().ToEnumerableAsync();
                var numItems = (everything as IQueryResultEnumerable<HangingPlan>).TotalCount;

                // Figure out how many queries we'll need to run to pull down all the data (based off an default page size of 50 items)
                var numPages = Math.Ceiling((numItems / 50.0));
                allItems.AddRange(everything);

                // For each additional page, query and add to the allItems variable
                for (int currentPage = 2; currentPage <= numPages; currentPage++)
                {
                    var items = await table.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().Skip((currentPage - 1) * 50).ToEnumerableAsync();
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
        public async Task SaveTaskAsync(HangingPlan item)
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
        public async Task DeleteAsync(HangingPlan item)
        {
            await table.DeleteAsync(item);
        }

    }
}
