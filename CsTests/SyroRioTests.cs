using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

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

namespace CsTests
{
   public class SyroRioAnswerTests
   {
      /// <summary>
      /// Shows a Yes / No / Cancel box with Button2 as default and clicks the named button.
      /// </summary>
      static int Answer(string button)
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         using (Timer user = new Timer { Interval = 200 })
         {
            user.Tick += (s, e) =>
            {
               foreach (Form f in Application.OpenForms)
                  if (f is SyroRio.frmMsg && f.Visible) { user.Stop(); ((Button)f.Controls[button]).PerformClick(); return; }
            };
            user.Start();
            return box.Box("Save?", "Test", box.BtnYes + box.BtnNo + box.BtnCancel + box.DefButton2, box.IdQuestion);
         }
      }

      [Fact]
      public void EachButtonGivesItsAnswer()
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         Assert.Equal(box.AnsYes, Answer("button1"));
         Assert.Equal(box.AnsNo, Answer("button2"));
         Assert.Equal(box.AnsCancel, Answer("button3"));
      }
   }
}
