// Stand-in for the host's current user.
using System;
namespace SyreRa.Common
{
    public static class CurrentUser
    {
        public static string GetCurrentUser() { return Environment.UserName; }
    }
}
