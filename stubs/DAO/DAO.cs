// Stand-in for DAO (Data Access Objects), the Jet engine's COM library, which can't be had here:
// only the members the program calls, for ODBC databases only. The work is handed on to
// System.Data.Odbc; the table list comes from ODBC's SQLTables, called directly, because
// OdbcConnection.GetSchema is broken in Mono.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace DAO
{
   public enum RecordsetTypeEnum { dbOpenTable = 1, dbOpenDynaset = 2, dbOpenSnapshot = 4, dbOpenForwardOnly = 8 }
   public enum RecordsetOptionEnum { dbReadOnly = 4 }
   public enum DataTypeEnum
   {
      dbBoolean = 1, dbByte = 2, dbInteger = 3, dbLong = 4, dbCurrency = 5, dbSingle = 6, dbDouble = 7, dbDate = 8,
      dbBinary = 9, dbText = 10, dbLongBinary = 11, dbMemo = 12, dbGUID = 15, dbDecimal = 20
   }

   public class DBEngine
   {
      public int LoginTimeout { get; set; } = 20;
      public Workspace[] Workspaces { get; }
      public DBEngine() { Workspaces = new Workspace[] { new Workspace(this) }; }
   }

   public class Workspace
   {
      readonly DBEngine engine;
      internal Workspace(DBEngine engine) { this.engine = engine; }

      /// <summary>
      /// Connect is "ODBC;" followed by an ODBC connection string.
      /// </summary>
      public Database OpenDatabase(string Name, object Options, object ReadOnly, string Connect)
      {
         string odbc = Regex.Replace(Connect, "^ODBC;", "", RegexOptions.IgnoreCase);
         OdbcConnection conn = new OdbcConnection(odbc);
         conn.ConnectionTimeout = engine.LoginTimeout;
         conn.Open();
         return new Database(conn, odbc);
      }
   }

   public class Database
   {
      readonly OdbcConnection conn;
      readonly string odbc;
      internal Database(OdbcConnection conn, string odbc) { this.conn = conn; this.odbc = odbc; }

      /// <summary>
      /// Unlike DAO's TableDefs collection, this is a new list built on every read, and it can only
      /// be indexed by position.
      /// </summary>
      public List<TableDef> TableDefs
      {
         get
         {
            List<TableDef> list = new List<TableDef>();
            IntPtr env, dbc, stmt;
            SQLAllocHandle(1, IntPtr.Zero, out env);
            SQLSetEnvAttr(env, 200, (IntPtr)3, 0);
            SQLAllocHandle(2, env, out dbc);
            try
            {
               if (SQLDriverConnect(dbc, IntPtr.Zero, odbc, -3, IntPtr.Zero, 0, IntPtr.Zero, 0) < 0)
                  throw new InvalidOperationException("SQLDriverConnect failed");
               SQLAllocHandle(3, dbc, out stmt);
               SQLTables(stmt, conn.Database, -3, null, 0, null, 0, null, 0);
               StringBuilder name = new StringBuilder(256);
               IntPtr size;
               short fetched;
               while ((fetched = SQLFetch(stmt)) == 0 || fetched == 1)
               {
                  SQLGetData(stmt, 3, 1, name, (IntPtr)name.Capacity, out size);
                  list.Add(new TableDef { Name = name.ToString() });
               }
               SQLFreeHandle(3, stmt);
               SQLDisconnect(dbc);
            }
            finally
            {
               SQLFreeHandle(2, dbc);
               SQLFreeHandle(1, env);
            }
            return list;
         }
      }

      /// <summary>
      /// Runs Jet SQL on the source as Jet does for an ODBC source: a [bracketed] name is quoted the
      /// source's way, and "SELECT TOP n" reads only n rows.
      /// </summary>
      public Recordset OpenRecordset(string Name, object Type = null, object Options = null)
      {
         int limit = -1;
         Match top = Regex.Match(Name, @"^\s*SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase);
         if (top.Success)
         {
            limit = int.Parse(top.Groups[1].Value);
            Name = "SELECT " + Name.Substring(top.Length);
         }
         if (conn.State != ConnectionState.Open) conn.Open();
         OdbcCommandBuilder quote = new OdbcCommandBuilder();
         string sql = Regex.Replace(Name, @"\[([^\]]*)\]", m => quote.QuoteIdentifier(m.Groups[1].Value, conn));
         return new Recordset(new OdbcCommand(sql, conn).ExecuteReader(), limit);
      }

      public void Close() { conn.Close(); }

      [DllImport("odbc32.dll")] static extern short SQLAllocHandle(short type, IntPtr input, out IntPtr output);
      [DllImport("odbc32.dll")] static extern short SQLSetEnvAttr(IntPtr env, int attribute, IntPtr value, int length);
      [DllImport("odbc32.dll")] static extern short SQLDriverConnect(IntPtr dbc, IntPtr hwnd, string inString, short inLength, IntPtr outString, short outMax, IntPtr outLength, ushort completion);
      [DllImport("odbc32.dll")] static extern short SQLTables(IntPtr stmt, string catalog, short catalogLength, string schema, short schemaLength, string table, short tableLength, string type, short typeLength);
      [DllImport("odbc32.dll")] static extern short SQLFetch(IntPtr stmt);
      [DllImport("odbc32.dll")] static extern short SQLGetData(IntPtr stmt, ushort column, short targetType, StringBuilder value, IntPtr valueMax, out IntPtr length);
      [DllImport("odbc32.dll")] static extern short SQLDisconnect(IntPtr dbc);
      [DllImport("odbc32.dll")] static extern short SQLFreeHandle(short type, IntPtr handle);
   }

   public class TableDef
   {
      public string Name { get; internal set; }
   }

   public class Recordset
   {
      readonly OdbcDataReader reader;
      int left;

      internal Recordset(OdbcDataReader reader, int limit)
      {
         this.reader = reader;
         Fields = new Fields();
         foreach (DataRow col in reader.GetSchemaTable().Rows)
            Fields.Add(new Field(this, Fields.Count, (string)col["ColumnName"], (Type)col["DataType"], Convert.ToInt32(col["ColumnSize"])));
         left = limit;
         MoveNext();
      }

      public Fields Fields { get; }
      public bool EOF { get; private set; }
      internal object Value(int index) { return reader.GetValue(index); }

      public void MoveNext()
      {
         EOF = left == 0 || !reader.Read();
         left--;
      }

      public void Close() { reader.Close(); }
   }

   /// <summary>
   /// A plain list, so a field can only be found by position, unlike DAO, where Fields can also be
   /// indexed by name.
   /// </summary>
   public class Fields : List<Field> { }

   public class Field
   {
      readonly Recordset rs;
      readonly int index;

      internal Field(Recordset rs, int index, string name, Type type, int size)
      {
         this.rs = rs;
         this.index = index;
         Name = name;
         Size = size;
         Type = type == typeof(string) ? (size > 255 ? DataTypeEnum.dbMemo : DataTypeEnum.dbText)
            : type == typeof(bool) ? DataTypeEnum.dbBoolean
            : type == typeof(byte) ? DataTypeEnum.dbByte
            : type == typeof(short) ? DataTypeEnum.dbInteger
            : type == typeof(int) ? DataTypeEnum.dbLong
            : type == typeof(float) ? DataTypeEnum.dbSingle
            : type == typeof(double) ? DataTypeEnum.dbDouble
            : type == typeof(decimal) ? DataTypeEnum.dbDecimal
            : type == typeof(DateTime) || type == typeof(TimeSpan) ? DataTypeEnum.dbDate
            : type == typeof(Guid) ? DataTypeEnum.dbGUID
            : type == typeof(byte[]) ? (size > 255 ? DataTypeEnum.dbLongBinary : DataTypeEnum.dbBinary)
            : DataTypeEnum.dbText;
      }

      public string Name { get; }
      public DataTypeEnum Type { get; }
      public int Size { get; }
      /// <summary>
      /// Read-only in this stub, while DAO's Field.Value can also be set.
      /// </summary>
      public object Value { get { return rs.Value(index); } }
   }
}
