using System.Windows.Forms;
using Xunit;

namespace CsTests
{
   public class SyroRioTests
   {
      [Fact]
      public void CloseAfterEndsTheBoxWithTheDefaultAnswer()
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         box.CloseAfter = 1;
         Assert.Equal(2, box.Box("Closes by itself", "Test", box.BtnYes + box.BtnNo + box.DefButton2, box.IdQuestion));
      }
   }
}
