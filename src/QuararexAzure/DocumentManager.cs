/*
 * Reads and writes Document rows through one shared Azure Mobile Apps client, with every query
 * limited to the current UserKey and BackendId. Callers set those two properties on DefaultManager
 * before querying, because all filters and inserts read them from the shared instance. The simple
 * reads issue a single query, and GetDocumentByClientIdAsync returns the first match.
 * GetAllDocumentsAsync and GetUpdatedDocumentsAsync first ask for a total count, then fetch the
 * remaining pages by skip offset and concatenate them. Saving chooses insert or update by whether
 * the item already has an Id.
 */
namespace Quararex.Azure
{
    using Microsoft.WindowsAzure.MobileServices;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;

    public class DocumentManager
    {
        /// <summary>
        /// Created eagerly with the type, and the constructor is private, so every caller shares
        /// one client and one UserKey/BackendId pair.
        /// </summary>
        static DocumentManager defaultInstance = new DocumentManager();
        MobileServiceClient client;
        IMobileServiceTable<Document> documentTable;

        /// <summary>
        /// Every query filters on this, and new inserts copy it, so changing it on the shared
        /// instance changes what all callers see.
        /// </summary>
        public string UserKey { get; set; }
        public string BackendId { get; set; }

        DocumentManager()
        {
            this.client = new MobileServiceClient(Constants.ApplicationURL);
            this.documentTable = client.GetTable<Document>();
        }

        public static DocumentManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public MobileServiceClient CurrentClient
        {
            get { return client; }
        }

        public async Task<IEnumerable<Document>> GetDocumentsAsync()
        {
            try
            {
                return await documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).ToEnumerableAsync();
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

        public async Task<Document> GetDocumentByClientIdAsync(int clientId)
        {
            try
            {
                // The whole filtered result is fetched, then the first row is taken; this yields
                // null when nothing matches and an arbitrary one of several when the client id
                // repeats.
                return (await documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.ClientId == clientId).ToEnumerableAsync()).FirstOrDefault();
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

        public async Task<IEnumerable<Document>> GetDocumentsByWorkIdAsync(string workId)
        {
            try
            {
                return await documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.WorkId == workId).ToEnumerableAsync();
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

        public async Task<List<Document>> GetAllDocumentsAsync()
        {
            try
            {
                //Page Size is 50 in easy tables
                var allItems = new List<Document>();
                // IncludeTotalCount makes the result report how many rows match in total, not just
                // how many came back, which the cast below reads.
                var items = await this.documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).IncludeTotalCount().ToEnumerableAsync();

                long ct = (items as IQueryResultEnumerable<Document>).TotalCount;
                // For example, 120 matching rows give Ceiling(2.4) = 3 pages; at 50 rows or fewer
                // the loop below does not run.
                double totalPages = Math.Ceiling(ct / (double)50);

                allItems.AddRange(items);

                // Starts at page 2 because the first page is already in allItems.
                for (int page = 2; page <= totalPages; page++)
                {
                    // Same filter without the count; page 3 skips (3 - 1) * 50 = 100 rows.
                    items = await this.documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId).Skip((page - 1) * 50).ToEnumerableAsync();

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

        public async Task<List<Document>> GetUpdatedDocumentsAsync(DateTime fromLastSync)
        {
            try
            {
                //Page Size is 50 in easy tables
                var allItems = new List<Document>();
                // IncludeDeleted returns rows flagged as deleted, so a sync can also learn of
                // removals; >= also returns rows stamped exactly at fromLastSync again.
                var items = await this.documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().IncludeTotalCount().ToEnumerableAsync();

                long ct = (items as IQueryResultEnumerable<Document>).TotalCount;
                double totalPages = Math.Ceiling(ct / (double)50);

                allItems.AddRange(items);

                for (int page = 2; page <= totalPages; page++)
                {
                    // The filter must match the first query, deleted rows included, so that the
                    // skip offsets line up with the counted total.
                    items = await this.documentTable.Where(e => e.UserKey == UserKey && e.BackendId == BackendId && e.UpdatedAt >= fromLastSync).IncludeDeleted().Skip((page - 1) * 50).ToEnumerableAsync();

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

        public async Task SaveTaskAsync(Document item)
        {
            // A null Id means the server has not yet stored this item.
            if (item.Id == null)
            {
                // Ownership is stamped only on insert; an update sends whatever UserKey and
                // BackendId the item already holds.
                item.UserKey = this.UserKey;
                item.BackendId = this.BackendId;
                await this.documentTable.InsertAsync(item);
            }
            else
            {
                await this.documentTable.UpdateAsync(item);
            }
        }

        public async Task DeleteAsync(Document item)
        {
            await this.documentTable.DeleteAsync(item);
        }
    }
}
