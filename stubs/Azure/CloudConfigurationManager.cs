// Stand-in for Microsoft.Azure.CloudConfigurationManager (not served): reads the host program's appSettings.
using System.Configuration;

namespace Microsoft.Azure
{
    public static class CloudConfigurationManager
    {
        public static string GetSetting(string name)
        {
            return ConfigurationManager.AppSettings[name];
        }
    }
}
