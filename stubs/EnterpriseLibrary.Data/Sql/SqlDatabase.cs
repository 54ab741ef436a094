// Stand-in for Enterprise Library's SqlDatabase (see Database.cs): a Database on SQL Server.
namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql
{
    public class SqlDatabase : Database
    {
        public SqlDatabase(string connectionString) : base(connectionString)
        {
        }
    }
}
