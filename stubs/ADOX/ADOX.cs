// Stand-in for the ADOX COM library (ADO Extensions), which can't be had here: only Catalog.Create,
// which makes the database file that "Data Source" names, handed on to SQLite (Mono.Data.Sqlite).
using Mono.Data.Sqlite;

namespace ADOX
{
   public class Catalog
   {
      public void Create(string ConnectString)
      {
         SqliteConnection.CreateFile(ADODB.Connection.DataSource(ConnectString));
      }
   }
}
