// Stand-in for UpdateDLL, an older update library that can't be had here: the program only makes
// one (modMain.UpdateObj) and calls nothing on it.
namespace UpdateDLL
{
   public class clsUpdate
   {
      public clsUpdate(string program, string site, bool report)
      {
      }
   }
}
