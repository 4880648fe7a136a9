/*
 * Fetches the server's current time from the backend's "datetime" custom API with a GET request,
 * falling back to local UTC time on failure.
 */
using Microsoft.WindowsAzure.MobileServices;
using Newtonsoft.Json.Linq;
using System;
using System.Net.Http;
using System.Threading.Tasks;

namespace Quararex.Azure
{
    public class DateTimeManager
    {
        /// <summary>
        /// Created once at type load; DefaultManager hands out this instance.
        /// </summary>
        static DateTimeManager defaultInstance = new DateTimeManager();
        MobileServiceClient client;

        public DateTimeManager()
        {
            client = new MobileServiceClient(Constants.ApplicationURL);
        }

        /// <summary>
        /// Gets the instance of Manager to interact with DateTimes.
        /// </summary>
        public static DateTimeManager DefaultManager
        {
            get { return defaultInstance; }
            private set { defaultInstance = value; }
        }

        public async Task<DateTimeOffset> GetDbServerDateTime()
        {
            try
            {
                return await client.InvokeApiAsync<DateTimeOffset>("datetime", HttpMethod.Get, null);
            }
            catch (MobileServiceInvalidOperationException) { }
            catch (Exception) { }
            // Every exception is swallowed, so callers cannot tell server time from this
            // device-clock fallback.
            return DateTime.UtcNow;
        }
    }
}
