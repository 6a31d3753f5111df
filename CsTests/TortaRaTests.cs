/*
 * Tests ClsAccessInterop.OpenODBC by writing or deleting the Access.Application\CurVer key under
 * HKEY_CLASSES_ROOT, which VersionInstalled reads, and then checking the connection string and
 * version name it leaves behind.
 */
using System.Data.Odbc;
using Microsoft.Win32;
using Xunit;

namespace CsTests
{
   public class TortaRaTests
   {
      const string Db = @"C:\Data\shop.accdb;";

      [Fact]
      public void OpenOdbcSetsTheConnectionStringOfTheInstalledAccess()
      {
         // The value "Access.Application.16" sends VersionInstalled into its 2016 case. Starter
         // trims Db's trailing ';' and the ODBC string adds one back, so the result ends in a
         // single ';'.
         using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(@"Access.Application\CurVer")) key.SetValue("", "Access.Application.16");
         TortaRa.ClsAccessInterop ca = new TortaRa.ClsAccessInterop { VregID = "TortaRaTests", VPath = Db, Vodbc = new OdbcConnection() };
         Assert.True(ca.OpenODBC());
         Assert.Equal(@"Driver={Microsoft Access Driver (*.mdb, *.accdb)}; DBQ=C:\Data\shop.accdb;", ca.Vodbc.ConnectionString);
         Assert.Equal("(2016)", ca.Vname);
         Registry.ClassesRoot.DeleteSubKeyTree("Access.Application");
      }

      [Fact]
      public void OpenOdbcWithNoAccessReportsItAndFails()
      {
         Registry.ClassesRoot.DeleteSubKeyTree("Access.Application", false);
         TortaRa.ClsAccessInterop ca = new TortaRa.ClsAccessInterop { VregID = "TortaRaTests", VPath = Db, Vodbc = new OdbcConnection() };
         SyroRio.frmMsg.autoClose = 1;
         Assert.False(ca.OpenODBC());
         Assert.Equal("End", ca.Vname);
         // Case -1 assigns no connection string, so the connection keeps the empty string it was
         // built with.
         Assert.Equal("", ca.Vodbc.ConnectionString);
      }
   }
}
