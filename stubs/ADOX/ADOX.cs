// Stand-in for the ADOX COM library (ADO Extensions), which can't be had here: only Catalog.Create,
// which makes the database file that "Data Source" names, handed on to SQLite (Mono.Data.Sqlite).
using System.IO;
using Mono.Data.Sqlite;

namespace ADOX
{
   public class Catalog
   {
      public void Create(string ConnectString)
      {
         string file = ADODB.Connection.DataSource(ConnectString);
         // Mono's MONO_IOMAP makes the program's folder "C:\Temp" under another name than its files.
         Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
         SqliteConnection.CreateFile(file);
      }
   }
}
