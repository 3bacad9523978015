// Stand-in for the Jet replication objects (JRO, a COM library) that MyDB compacts its database
// with. The database is an SQLite file here (see OleDb.cs): CompactDatabase writes a compacted copy
// of the source file to the target file with SQLite's VACUUM INTO.
using System.Data.OleDb;
using Mono.Data.Sqlite;

namespace JRO
{
    public class JetEngine
    {
        public void CompactDatabase(string SourceConnection, string Destconnection)
        {
            using (OleDbConnection source = new OleDbConnection(SourceConnection))
            {
                source.Open();
                using (SqliteCommand vacuum = new SqliteCommand("VACUUM INTO @target", source.Sqlite))
                {
                    vacuum.Parameters.AddWithValue("@target", OleDbConnection.DataSource(Destconnection));
                    vacuum.ExecuteNonQuery();
                }
            }
        }
    }
}
