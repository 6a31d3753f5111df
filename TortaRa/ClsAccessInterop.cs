/*
 * Turns a database path and the installed Access version into a connection string on one of three
 * caller-supplied connection objects: ADODB, OLE DB or ODBC. Each Open method records its
 * connection kind in Type, requires that connection object to be set, and runs Starter to fill
 * RegID, strip a trailing semicolon from the path and pick the bitness text. It then closes the
 * connection if it is open and calls VersionInstalled. VersionInstalled parses the registry's
 * current Access version, stores a version label in per-user settings under RegID, and writes the
 * connection string or clears bOpened. None of the Open methods opens the connection; the caller
 * sets VPath and the matching connection property first.
 */
using System;
using Microsoft.Win32;
using Microsoft.VisualBasic;
using TortaRa.Properties;

namespace TortaRa
{
  public class ClsAccessInterop
  {
    /* Set up general paths to various MS Access DRIVE Types */
    private string AccessODBC = "Driver={Microsoft Access Driver (*.mdb, *.accdb)}; DBQ=";  // All versions
    private string AccessOleDb = "Provider=Microsoft Office 12.0 Access Database Engine OLE DB Provider;Data Source="; // All versions
    /// <summary>
    /// The Jet 4.0 prefix, used only for version 11.
    /// </summary>
    private string Access2003 = "PROVIDER=Microsoft.Jet.OLEDB.4.0;Data Source=";
    private string Access2007 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
    private string Access2010 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
    private string Access2013 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
    private string Access2016 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
    
    /* End of paths */
    private string NoDBengine;
    /// <summary>
    /// Connection kind set by the Open methods; VersionInstalled reads it to choose which
    /// connection object gets a connection string.
    /// </summary>
    private string Type;
    /// <summary>
    /// The database path with at most one trailing semicolon removed, so each connection string can
    /// append its own ";".
    /// </summary>
    private string myPath;
    /// <summary>
    /// The last version number found by VersionInstalled, or -1 when it could not be read or
    /// parsed.
    /// </summary>
    private int iVer;
    /// <summary>
    /// Version label such as "(2016)", "97" or "End", set by VersionInstalled.
    /// </summary>
    private string Vn;

    private string nl = Environment.NewLine;


    /*
    RegID to save information in registry on good database 
    */

    public string VregID { get { return RegID; } set { RegID = value; } }



    public string Vname { get { return Vn; } set { Vn = value; } }

    public string VBitSize { get { return BitSize; } set { BitSize = value; } }

    public ADODB.Connection Vadodb
    { get { return sADODB; } set { sADODB = value; } }
    public System.Data.OleDb.OleDbConnection Voledb
    { get { return sOLEDB; } set { sOLEDB = value; } }
    public System.Data.Odbc.OdbcConnection Vodbc
    { get { return sODBC; } set { sODBC = value; } }
    public string VPath { get { return sPath; } set { sPath = value; } }
    /// <summary>
    /// Only stored here and exposed through the property; nothing in this class reads it.
    /// </summary>
    public bool VIgnore { get { return bIgnore; } set { bIgnore = value; } }  // Ignore (do not overwrite) preexisting tables
    public bool VSQLServer
    { get { return bSQLServer; } set { bSQLServer = value; } }
    /// <summary>
    /// Read-only: it reports whether VersionInstalled accepted the version, not whether a
    /// connection is open.
    /// </summary>
    public bool VOpened { get { return bOpened; } }

    SyroRio.Dialog msgbox = new SyroRio.Dialog();
    int MSAccessVn = 0;
    private string RegID="";
    /// <summary>
    /// Replaced by Starter with a "(set)" or "(default)" value; VersionInstalled compares against
    /// the exact text "x-64 Bit (set)".
    /// </summary>
    private string BitSize = "x-32 Bit (default)";
    private ADODB.Connection sADODB = null;
    private System.Data.OleDb.OleDbConnection sOLEDB = null;
    private System.Data.Odbc.OdbcConnection sODBC = null;
    private string sPath = "";
    /// <summary>
    /// Ignore tables if they already exist ? true : false
    /// </summary>
    private bool bIgnore = false;
    private bool bSQLServer = false;
    /// <summary>
    /// Starts true and is only ever set to false, by VersionInstalled for versions it rejects.
    /// </summary>
    private bool bOpened = true;
    public void Starter()
    {
      // A caller-supplied VregID is kept; only an empty one falls back to the entry assembly's
      // name.
      if (RegID.Length == 0)
      { // Work out a registry ID for this database
        RegID = System.Reflection.Assembly.GetEntryAssembly().GetName().Name;
      }
      // Sanity checks
      if (RegID.Length == 0)
      {
        msgbox.Box("I need the name of your program", "Unknown Name", msgbox.BtnOK, msgbox.IdCritical);
        throw new AppDomainUnloadedException(Resources.unknown);
      }
      // The null check covers a VPath set to null, since sPath starts as "" but the setter accepts
      // anything.
      if ((sPath ?? "").Length == 0)
      {
        msgbox.Box("I need the path to your database", "Unknown Path", msgbox.BtnOK, msgbox.IdCritical);
        throw new AppDomainUnloadedException(Resources.nopath);
      }
      // For example, "C:\data\app.accdb;" becomes "C:\data\app.accdb"; Length is already known to
      // be at least 1, so Substring is safe.
      if (sPath.Substring(sPath.Length - 1) == ";")
      {
        myPath = sPath.Substring(0, sPath.Length - 1);
      }
      else
      {
        myPath = sPath;
      }
      string pathToExe = @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\MSACCESS.EXE";
      string msaccesspath = null;
      // Opened read-only; the null-conditional below covers a missing App Paths key.
      RegistryKey oKey = Registry.LocalMachine.OpenSubKey(pathToExe, false);
      if (oKey?.GetValue("Path") != null)
      {
        msaccesspath = (string)oKey.GetValue("Path");
        // An install path containing "(x86)" is taken to be a 32-bit Access under Program Files
        // (x86); any other path is treated as 64-bit.
        int pos = msaccesspath.IndexOf("(x86)");
        if (pos == -1)
        {
          Access2010 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
          Access2013 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
          Access2016 = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=";
          BitSize = "x-64 Bit (set)";
        }
        else
        {
          BitSize = "x-32 Bit (set)";
        }
      }
      else
      {
        // With no App Paths entry, or one with no Path value, the 32-bit default is assumed.
        BitSize = "x-32 Bit (default)";
      }
      // Closes the key only if it was found.
      oKey?.Close();
      // The bitness text is cut just before "(", so "x-64 Bit (set)" gives "x-64 Bit ", and the
      // message reads "an x-64 Bit Runtime version".
      NoDBengine = "Not MS Access 2003, Access 2007, Access 2010, Access 2013 nor MS Access 2016" + nl + "Please download and install an " + BitSize.Substring(0, BitSize.IndexOf("(")) + "Runtime version" + nl + "of MS Access from the Microsoft Web Site" + nl + "(The Runtime version is a no charge option)" + nl + nl + "Program terminating";
    }
    public bool OpenODBC()
    {
      Type = "ODBC";
      // Checked before Starter, so a missing connection object is reported ahead of a missing path
      // or name.
      if (sODBC is null)
      {
        msgbox.Box("I need the connection string to your database", "Unknown Connection", msgbox.BtnOK, msgbox.IdCritical);
        throw new AppDomainUnloadedException(Resources.noconnection);
      }
      Starter();
      // Closed first because VersionInstalled assigns ConnectionString, which cannot be changed
      // while the connection is open.
      if (sODBC.State == System.Data.ConnectionState.Open)
      {
        sODBC.Close();
      }
      MSAccessVn = VersionInstalled();
      // Reports whether a usable Access version was found; the connection itself is left closed.
      return bOpened;
    }
    public bool OpenOLEDB()
    {
      Type = "OLEDB";
      if (sOLEDB is null)
      {
        msgbox.Box("I need the connection string to your database", "Unknown Connection", msgbox.BtnOK, msgbox.IdCritical);
        throw new AppDomainUnloadedException(Resources.noconnection);
      }
      Starter();
      if (sOLEDB.State == System.Data.ConnectionState.Open)
      {
        sOLEDB.Close();
      }
      MSAccessVn = VersionInstalled();
      return bOpened;
    }
    public bool OpenADODB()
    {
      Type = "ADODB";
      if (sADODB is null)
      {
        msgbox.Box("I need the connection string to your database", "Unknown Connection", msgbox.BtnOK, msgbox.IdCritical);
        throw new AppDomainUnloadedException(Resources.noconnection);
      }
      Starter();
      if (sADODB.State == (int)ADODB.ObjectStateEnum.adStateOpen)
      {
        sADODB.Close();
      }
      MSAccessVn = VersionInstalled();
      return bOpened;
    }


    /// <summary>
    /// Inspects the registry to find out what version of MS Access is installed
    /// </summary>
    /// <returns>-1 if no access or can not determine, 11 if MS Access 2003, 12 is MS Access 2007, 14 is MS Access 2010, 15 is MS Access 2013, 16 is MS Access 2016</returns>
    public int VersionInstalled()
    {
      // Relies on Starter having run first, because myPath, NoDBengine and RegID are used in the
      // messages and settings below.
      try
      {
        // CurVer's default value names the current version, for example "Access.Application.16".
        RegistryKey sKeyv = Registry.ClassesRoot.OpenSubKey(@"Access.Application\CurVer");

        if (sKeyv is null)
        { // Access not installed
          iVer = -1;
        }
        else
        {
          // A missing default value makes ToString throw, and the catch below turns that into -1.
          string ReturnValue = sKeyv.GetValue("").ToString();
          // "Access.Application." is 19 characters long, so "Access.Application.16" gives index 0,
          // Substring(19) is "16", and s is 16. Text without the prefix makes the parse fail,
          // which ends in the catch.
          int s = int.Parse(ReturnValue.Substring(ReturnValue.IndexOf("Access.Application.") + 19));

          // The prefix check and the lower bound of 2 reject text that parsed but does not name an
          // Access version.
          if (ReturnValue.StartsWith("Access.Application.") && s >= 2)
          {
            iVer = s;
          }
          else
          {
            iVer = -1;
          }
        }
      }
      catch (Exception e)
      {
        System.Diagnostics.Debug.WriteLine(e.Message);
        iVer = -1;
      }
      switch (iVer)
      {
        // Shows the error with a single "End" button and stores "0" as the version, so the
        // settings never keep an older value after a failed lookup.
        case -1:
          Vn = "End";
          msgbox.ButtonLabels("End", "", "");
          msgbox.Box("Error processing file" + nl + myPath + nl + NoDBengine, "Bad MS Access", msgbox.BtnOK, msgbox.IdExclamation);
          // SaveSetting writes under the current user's VB and VBA Program Settings key, grouped
          // by RegID.
          Interaction.SaveSetting(RegID, "MS Access", "Version", "0");
          bOpened = false;
          break;
        // Versions 2 through 10 get a stored label and bOpened is cleared, but no connection
        // string is written.
        case 2:
          Vn = "2";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2");
          bOpened = false;
          break;
        case 7:
          Vn = "95";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "95");
          bOpened = false;
          break;
        case 8:
          Vn = "97";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "97");
          bOpened = false;
          break;
        case 9:
          Vn = "2000";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2000");
          bOpened = false;
          break;
        case 10:
          Vn = "XP";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "XP");
          bOpened = false;
          break;
        // From here on a connection string is written only to the object that matches Type, and
        // bOpened keeps its current value.
        case 11:
          if (Type == "ADODB")
          { // MS Access 2003 Driver
            sADODB.ConnectionString = Access2003 + myPath + ";";
          }
          else if (Type == "OLEDB")
          { // MS Access 2003 Driver
            sOLEDB.ConnectionString = Access2003 + myPath + ";";
          }
          else if (Type == "ODBC")
          { // MS Access 2003 Driver
            sODBC.ConnectionString = AccessODBC + myPath + ";";
          }
          // Accepted versions store the year in parentheses in Vn but a bare year in the settings.
          Vn = "(2003)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2003");
          break;
        case 12:
          if (Type == "ADODB")
          { // MS Access 2007 Driver
            sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
          }
          else if (Type == "OLEDB")
          { // MS Access 2007 Driver
            sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
          }
          else if (Type == "ODBC")
          { // MS Access 2003 Driver
            sODBC.ConnectionString = AccessODBC + myPath + ";";
          }
          Vn = "(2007)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2007");
          break;
        // For version 14 and up, the ADODB and OLE DB branches each test BitSize, and both choices
        // build an ACE 12.0 provider string from myPath.
        case 14:
          if (Type == "ADODB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2010 Driver (Actually 2007 despite the name)
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";

            }
            else
            { // MS Access 2010 Driver
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "OLEDB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2010 Driver (Actually 2007 despite the name)
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
            else
            { // MS Access 2010 Driver
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "ODBC")
          { // MS Access 2003 Driver
            sODBC.ConnectionString = AccessODBC + myPath + ";";
          }
          Vn = "(2010)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2010");
          break;
        case 15:
          if (Type == "ADODB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2013 Driver (Actually 2007 despite the name)
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
     
            }
            else
            { // MS Access 2013 Driver
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "OLEDB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2013 Driver (Actually 2007 despite the name)
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
            else
            { // MS Access 2013 Driver
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "ODBC")
          { // MS Access 2003 Driver
            sODBC.ConnectionString = AccessODBC + myPath + ";";
          }
          Vn = "(2013)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2013");
          break;
        case 16:
          if (Type == "ADODB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2016 Driver (Actually 2007 despite the name)
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
            else
            { // MS Access 2016 Driver
              sADODB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "OLEDB")
          {
            if (BitSize == "x-64 Bit (set)")
            { // MS Access 2016 Driver (Actually 2007 despite the name)
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
            else
            { // MS Access 2016 Driver
              sOLEDB.ConnectionString = "PROVIDER=Microsoft.ACE.OLEDB.12.0;Data Source=" + myPath + ";";
            }
          }
          else if (Type == "ODBC")
          { // MS Access 2003 Driver
            sODBC.ConnectionString = AccessODBC + myPath + ";";
          }
          Vn = "(2016)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "2016");
          break;
        // Any number not listed, including 13 and values above 16, is labelled "(Not Known)",
        // stores "0" and clears bOpened.
        default:
          Vn = "(Not Known)";
          Interaction.SaveSetting(RegID, "MS Access", "Version", "0");
          bOpened = false;
          break;
      }
      // Returns the raw number, -1 on failure, even when the switch rejected that version.
      return iVer;
    }


  }
}
