// Stand-in for the Azure Mobile Apps client and its backend, which can't be had here.
// It does the backend's work in-process: each table, named after the entity class, is a JSON
// file in a store folder derived from the client's URL. Only the members the code calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Net.Http;
using System.Reflection;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Microsoft.WindowsAzure.MobileServices
{
    public class MobileServiceClient
    {
        /// <summary>Folder that holds the stores of all backends; tests may point it elsewhere.</summary>
        public static string StoreRoot { get; set; } = Path.Combine(Path.GetTempPath(), "MobileServices");

        public MobileServiceClient(string mobileAppUri)
        {
            MobileAppUri = new Uri(mobileAppUri);
        }

        public Uri MobileAppUri { get; }

        internal string StoreFolder
        {
            get
            {
                var name = MobileAppUri.Host + "_" + MobileAppUri.Port + MobileAppUri.AbsolutePath.TrimEnd('/').Replace('/', '_');
                return Path.Combine(StoreRoot, name);
            }
        }

        public IMobileServiceTable<T> GetTable<T>()
        {
            return new MobileServiceTable<T>(this);
        }

        /// <summary>
        /// No backend API is called here: only "datetime" is known, and it answers the local
        /// machine's current UTC time rather than a server's. Any other name throws at once, where
        /// the real client would send the request to the backend.
        /// </summary>
        public Task<T> InvokeApiAsync<T>(string apiName, HttpMethod method, IDictionary<string, string> parameters)
        {
            if (apiName != "datetime")
                throw new MobileServiceInvalidOperationException("The API '" + apiName + "' does not exist.");
            return Task.FromResult(JToken.FromObject(DateTimeOffset.UtcNow).ToObject<T>());
        }
    }

    public class MobileServiceInvalidOperationException : InvalidOperationException
    {
        public MobileServiceInvalidOperationException(string message, HttpResponseMessage response = null) : base(message) { Response = response; }

        /// <summary>The backend's answer, where there was one.</summary>
        public HttpResponseMessage Response { get; }
    }

    /// <summary>Marks the property that holds the backend's version of an item.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class VersionAttribute : Attribute { }

    public interface IQueryResultEnumerable<T> : IEnumerable<T>
    {
        long TotalCount { get; }
    }

    public interface IMobileServiceTableQuery<T>
    {
        IMobileServiceTableQuery<T> Where(Expression<Func<T, bool>> predicate);
        IMobileServiceTableQuery<T> Skip(int count);
        IMobileServiceTableQuery<T> IncludeTotalCount();
        IMobileServiceTableQuery<T> IncludeDeleted();
        Task<IEnumerable<T>> ToEnumerableAsync();
        Task<List<T>> ToListAsync();
    }

    public interface IMobileServiceTable<T> : IMobileServiceTableQuery<T>
    {
        Task<T> LookupAsync(object id);
        Task InsertAsync(T instance);
        Task UpdateAsync(T instance);
        Task DeleteAsync(T instance);
    }

    internal class QueryResultEnumerable<T> : IQueryResultEnumerable<T>
    {
        private readonly List<T> items;
        public QueryResultEnumerable(List<T> items, long totalCount) { this.items = items; TotalCount = totalCount; }
        public long TotalCount { get; }
        public IEnumerator<T> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    internal class MobileServiceTableQuery<T> : IMobileServiceTableQuery<T>
    {
        private const int PageSize = 50;
        private readonly MobileServiceTable<T> table;
        private readonly List<Func<T, bool>> predicates;
        private readonly int skip;
        private readonly bool includeTotalCount;
        private readonly bool includeDeleted;

        internal MobileServiceTableQuery(MobileServiceTable<T> table, List<Func<T, bool>> predicates, int skip, bool includeTotalCount, bool includeDeleted)
        {
            this.table = table;
            this.predicates = predicates;
            this.skip = skip;
            this.includeTotalCount = includeTotalCount;
            this.includeDeleted = includeDeleted;
        }

        /// <summary>
        /// The predicate is compiled and run in-process, so any expression works here, unlike the
        /// real client, which translates it into an OData query and throws for expressions it can't
        /// translate.
        /// </summary>
        public IMobileServiceTableQuery<T> Where(Expression<Func<T, bool>> predicate)
        {
            return new MobileServiceTableQuery<T>(table, predicates.Concat(new[] { predicate.Compile() }).ToList(), skip, includeTotalCount, includeDeleted);
        }

        public IMobileServiceTableQuery<T> Skip(int count)
        {
            return new MobileServiceTableQuery<T>(table, predicates, skip + count, includeTotalCount, includeDeleted);
        }

        public IMobileServiceTableQuery<T> IncludeTotalCount()
        {
            return new MobileServiceTableQuery<T>(table, predicates, skip, true, includeDeleted);
        }

        /// <summary>Soft-deleted items (Deleted set) are left out unless the query asks for them.</summary>
        public IMobileServiceTableQuery<T> IncludeDeleted()
        {
            return new MobileServiceTableQuery<T>(table, predicates, skip, includeTotalCount, true);
        }

        public Task<IEnumerable<T>> ToEnumerableAsync()
        {
            var matches = table.ReadAll(includeDeleted).Where(item => predicates.All(p => p(item))).ToList();
            var page = matches.Skip(skip).Take(PageSize).ToList();
            return Task.FromResult<IEnumerable<T>>(new QueryResultEnumerable<T>(page, includeTotalCount ? matches.Count : -1));
        }

        public async Task<List<T>> ToListAsync()
        {
            return (await ToEnumerableAsync()).ToList();
        }
    }

    internal class MobileServiceTable<T> : IMobileServiceTable<T>
    {
        private static readonly object FileLock = new object();
        private readonly MobileServiceClient client;

        internal MobileServiceTable(MobileServiceClient client)
        {
            this.client = client;
        }

        private string FilePath { get { return Path.Combine(client.StoreFolder, typeof(T).Name + ".json"); } }

        private IMobileServiceTableQuery<T> Query() { return new MobileServiceTableQuery<T>(this, new List<Func<T, bool>>(), 0, false, false); }
        public IMobileServiceTableQuery<T> Where(Expression<Func<T, bool>> predicate) { return Query().Where(predicate); }
        public IMobileServiceTableQuery<T> Skip(int count) { return Query().Skip(count); }
        public IMobileServiceTableQuery<T> IncludeTotalCount() { return Query().IncludeTotalCount(); }
        public IMobileServiceTableQuery<T> IncludeDeleted() { return Query().IncludeDeleted(); }
        public Task<IEnumerable<T>> ToEnumerableAsync() { return Query().ToEnumerableAsync(); }
        public Task<List<T>> ToListAsync() { return Query().ToListAsync(); }

        internal List<T> ReadAll(bool includeDeleted)
        {
            return Change(rows => false).Where(row => includeDeleted || !IsDeleted(row))
                .Select(row => row.ToObject<T>()).ToList();
        }

        public Task<T> LookupAsync(object id)
        {
            var row = Change(rows => false).FirstOrDefault(r => (string)IdOf(r) == Convert.ToString(id) && !IsDeleted(r));
            if (row == null)
                throw new MobileServiceInvalidOperationException("The item does not exist.", new HttpResponseMessage(System.Net.HttpStatusCode.NotFound));
            return Task.FromResult(row.ToObject<T>());
        }

        public Task InsertAsync(T instance)
        {
            var item = JObject.FromObject(instance);
            Change(rows =>
            {
                var id = IdOf(item);
                if (string.IsNullOrEmpty((string)id))
                    id.Replace(Guid.NewGuid().ToString());
                else if (rows.Any(r => (string)IdOf(r) == (string)id))
                    throw new MobileServiceInvalidOperationException("An item with the same id already exists.");
                var now = DateTimeOffset.UtcNow;
                SetSystemProperty(item, "CreatedAt", JToken.FromObject(now));
                Stamp(item, now);
                rows.Add(item);
                return true;
            });
            JsonConvert.PopulateObject(item.ToString(), instance);
            return Task.CompletedTask;
        }

        /// <summary>
        /// The Version the instance carries is not compared with the stored one, so a stale update
        /// simply replaces the row. A Mobile Apps backend instead refuses such a version mismatch
        /// with 412 Precondition Failed.
        /// </summary>
        public Task UpdateAsync(T instance)
        {
            var item = JObject.FromObject(instance);
            Change(rows =>
            {
                var index = rows.IndexOf(rows.FirstOrDefault(r => (string)IdOf(r) == (string)IdOf(item) && !IsDeleted(r)));
                if (index < 0)
                    throw new MobileServiceInvalidOperationException("The item does not exist.", new HttpResponseMessage(System.Net.HttpStatusCode.NotFound));
                SetSystemProperty(item, "CreatedAt", PropertyOf(rows[index], "CreatedAt")?.Value);
                Stamp(item, DateTimeOffset.UtcNow);
                rows[index] = item;
                return true;
            });
            JsonConvert.PopulateObject(item.ToString(), instance);
            return Task.CompletedTask;
        }

        public Task DeleteAsync(T instance)
        {
            var id = (string)IdOf(JObject.FromObject(instance));
            Change(rows =>
            {
                var row = rows.FirstOrDefault(r => (string)IdOf(r) == id && !IsDeleted(r));
                if (row == null)
                    throw new MobileServiceInvalidOperationException("The item does not exist.", new HttpResponseMessage(System.Net.HttpStatusCode.NotFound));
                // Items with a Deleted member are soft-deleted: kept, marked and stamped, so a query
                // with IncludeDeleted still finds them.
                var deleted = PropertyOf(row, "deleted");
                if (deleted == null)
                    rows.Remove(row);
                else
                {
                    deleted.Value = true;
                    Stamp(row, DateTimeOffset.UtcNow);
                }
                return true;
            });
            return Task.CompletedTask;
        }

        private static JToken IdOf(JObject item)
        {
            var property = PropertyOf(item, "id");
            if (property == null)
                throw new MobileServiceInvalidOperationException("The type " + typeof(T).Name + " has no id member.");
            return property.Value;
        }

        private static bool IsDeleted(JObject item)
        {
            return (bool?)PropertyOf(item, "deleted")?.Value == true;
        }

        private static JProperty PropertyOf(JObject item, string name)
        {
            return item.Properties().FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        private static void SetSystemProperty(JObject item, string name, JToken value)
        {
            var property = PropertyOf(item, name);
            if (property != null && value != null)
                property.Value = value;
        }

        /// <summary>Sets UpdatedAt and a new Version, in the form the Version member takes.</summary>
        private static void Stamp(JObject item, DateTimeOffset now)
        {
            SetSystemProperty(item, "UpdatedAt", JToken.FromObject(now));
            var versionMember = typeof(T).GetProperties().FirstOrDefault(p => p.GetCustomAttribute<VersionAttribute>() != null || p.Name == "Version");
            if (versionMember == null)
                return;
            var version = Guid.NewGuid().ToByteArray();
            var name = versionMember.GetCustomAttribute<JsonPropertyAttribute>()?.PropertyName ?? versionMember.Name;
            item[name] = versionMember.PropertyType == typeof(byte[]) ? JToken.FromObject(version) : Convert.ToBase64String(version);
        }

        /// <summary>Reads the table's file and, when the change answers true, writes it back.</summary>
        private List<JObject> Change(Func<List<JObject>, bool> change)
        {
            lock (FileLock)
            {
                Directory.CreateDirectory(client.StoreFolder);
                var rows = new List<JObject>();
                if (File.Exists(FilePath))
                {
                    using (var reader = new JsonTextReader(new StreamReader(FilePath)) { DateParseHandling = DateParseHandling.None })
                        rows = JArray.Load(reader).Cast<JObject>().ToList();
                }
                if (change(rows))
                {
                    var temp = FilePath + "." + Guid.NewGuid().ToString("N");
                    File.WriteAllText(temp, new JArray(rows).ToString());
                    if (File.Exists(FilePath))
                        File.Replace(temp, FilePath, null);
                    else
                        File.Move(temp, FilePath);
                }
                return rows;
            }
        }
    }
}

namespace Microsoft.WindowsAzure.MobileServices.Sync
{
    /// <summary>A table kept offline; nothing here creates one, the code only tests for it.</summary>
    public interface IMobileServiceSyncTable<T> { }
}
