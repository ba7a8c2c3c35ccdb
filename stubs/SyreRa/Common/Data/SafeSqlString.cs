// Stand-in for the host's SQL text wrapper: SQL the caller vouches for.
namespace SyreRa.Common.Data
{
    public class SafeSqlString
    {
        public string Sql { get; private set; }
        public SafeSqlString(string sql) { Sql = sql; }
        public override string ToString() { return Sql; }
    }
}
