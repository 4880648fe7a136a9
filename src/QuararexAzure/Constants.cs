/*
 * Holds the backend address that each manager's MobileServiceClient connects to.
 */
namespace Quararex.Azure
{
    public static class Constants
    {
        public static string ApplicationURL = @"https://mobilebackend.example";
    }
}
