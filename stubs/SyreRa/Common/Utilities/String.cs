// Stand-in for the host's string helpers: upper case of any value (empty for null/DBNull).
namespace SyreRa.Common.Utilities
{
    public static class String
    {
        public static string ToUpper(object value)
        {
            return value == null || value is System.DBNull ? "" : value.ToString().ToUpper();
        }
    }
}
