using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.WindowsAzure.MobileServices;
using Microsoft.WindowsAzure.MobileServices.Sync;
using System.Collections.ObjectModel;

namespace Quararex.Azure
{
    public class TodoItemManager
    {
        static TodoItemManager defaultInstance = new TodoItemManager();
        MobileServiceClient client;

        IMobileServiceTable<TodoItem> todoTable;

        const string offlineDbPath = @"localstore.db";

        private TodoItemManager() {
            this.client = new MobileServiceClient(Constants.ApplicationURL);
            this.todoTable = client.GetTable<TodoItem>();
        }

        public static TodoItemManager DefaultManager {
            get { return defaultInstance; }
			private set {
				defaultInstance = value;
			}
        }

        public MobileServiceClient CurrentClient {
            get { return client; }
        }

        public bool IsOfflineEnabled {
            get { return todoTable is Microsoft.WindowsAzure.MobileServices.Sync.IMobileServiceSyncTable<TodoItem>; }
        }

        public async Task<ObservableCollection<TodoItem>> GetTodoItemsAsync(bool syncItems = false)
        {
            try
            {
                // The Done filter is part of the query sent to the backend, so only items that are
                // not done are transferred.
                IEnumerable<TodoItem> items = await todoTable
                    .Where(todoItem => !todoItem.Done)
                    .ToEnumerableAsync();

                return new ObservableCollection<TodoItem>(items);
            }
            catch (MobileServiceInvalidOperationException msioe) { throw;
            }
            catch (Exception e) { throw;
            }
        }

        public async Task SaveTaskAsync(TodoItem item) {
            // A null Id marks an item that has never been saved, so it is inserted. Any other Id
            // is treated as an existing row and updated.
            if (item.Id == null) {
                await todoTable.InsertAsync(item);
            } else {
                await todoTable.UpdateAsync(item);
            }
        }
    }
}
