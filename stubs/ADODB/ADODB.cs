// Stand-in for the ADODB COM library (ActiveX Data Objects), which can't be had here: only the
// members the program calls. The Jet engine can't be had either, so the work is handed on to SQLite
// (Mono.Data.Sqlite) for the file that the connection string's "Data Source" names.
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace ADODB
{
   public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1 }
   public enum SchemaEnum { adSchemaTables = 20 }
   public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
   public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3 }

   public class Connection
   {
      internal SqliteConnection db;
      public string ConnectionString { get; set; } = "";
      public int State { get { return db == null ? (int)ObjectStateEnum.adStateClosed : (int)ObjectStateEnum.adStateOpen; } }

      /// <summary>
      /// The Windows path of "Data Source" as the native SQLite library needs it.
      /// </summary>
      public static string DataSource(string connectionString)
      {
         DbConnectionStringBuilder b = new DbConnectionStringBuilder { ConnectionString = connectionString };
         return ((string)b["Data Source"]).Replace('\\', '/');
      }

      public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
      {
         if (ConnectionString.Length > 0) this.ConnectionString = ConnectionString;
         db = new SqliteConnection("Data Source=" + DataSource(this.ConnectionString));
         db.Open();
      }

      public void Close()
      {
         db.Dispose();
         db = null;
      }

      public void Execute(string CommandText)
      {
         using (SqliteCommand c = new SqliteCommand(CommandText, db)) c.ExecuteNonQuery();
      }

      /// <summary>
      /// adSchemaTables: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME and TABLE_TYPE of each table.
      /// </summary>
      public Recordset OpenSchema(SchemaEnum Schema)
      {
         Recordset rs = new Recordset();
         rs.Open("SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table' ORDER BY name", this);
         return rs;
      }
   }

   public class Recordset
   {
      SqliteDataAdapter adapter;
      DataTable table;
      DataRow added;
      int pos;

      public void Open(object Source, object ActiveConnection, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
      {
         adapter = new SqliteDataAdapter((string)Source, ((Connection)ActiveConnection).db);
         new SqliteCommandBuilder(adapter);
         table = new DataTable();
         adapter.Fill(table);
         pos = 0;
      }

      public bool EOF { get { return pos >= table.Rows.Count; } }
      public Fields Fields { get { return new Fields(this); } }
      internal DataRow Row { get { return added ?? table.Rows[pos]; } }

      public void MoveNext() { pos++; }

      public void AddNew() { added = table.NewRow(); }

      /// <summary>
      /// Writes the row that AddNew began into the table.
      /// </summary>
      public void Update()
      {
         table.Rows.Add(added);
         added = null;
         adapter.Update(table);
      }

      public void Close()
      {
         adapter.Dispose();
         table = null;
      }
   }

   public class Fields
   {
      readonly Recordset rs;
      internal Fields(Recordset rs) { this.rs = rs; }
      public Field this[int Index] { get { return new Field(rs, Index); } }
   }

   public class Field
   {
      readonly Recordset rs;
      readonly int index;
      internal Field(Recordset rs, int index) { this.rs = rs; this.index = index; }
      public object Value { get { return rs.Row[index]; } set { rs.Row[index] = value; } }
   }
}
