/*
 * Xunit tests that drive SyroRio.Dialog message boxes with no person at the keyboard. A Windows
 * Forms Timer is started before the blocking Box call and ticks inside the box's modal message
 * loop. On each tick it looks for the visible frmMsg in Application.OpenForms and clicks a button
 * found by control name or by text, and Box's return value is then compared with the dialog's
 * answer constants. Parallel runs are turned off because every test scans the process-wide
 * OpenForms list, and one test also changes the process's current directory.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CsTests
{
   public class SyroRioTests
   {
      /// <summary>
      /// Nobody clicks here, so after CloseAfter runs out the box must end on its default button,
      /// DefButton2, which on a Yes/No box is expected to give AnsNo.
      /// </summary>
      [Fact]
      public void CloseAfterEndsTheBoxWithTheDefaultAnswer()
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         box.CloseAfter = 1;
         Assert.Equal(box.AnsNo, box.Box("Closes by itself", "Test", box.BtnYes + box.BtnNo + box.DefButton2, box.IdQuestion));
      }

      /// <summary>
      /// Shows the box and hands its form, once visible, to the step; the step returns true once
      /// it has clicked.
      /// </summary>
      static int Answer(SyroRio.Dialog box, Func<Form, bool> step, int btns = 0)
      {
         // A Forms Timer ticks on the UI thread's message loop, so it can only fire while Box is
         // showing its modal form. That is why it is started before Box, which does not return
         // until the form closes.
         using (Timer user = new Timer { Interval = 100 })
         {
            // A step that returns false leaves the timer running, so the same step is tried again
            // 100 ms later until it reports a click.
            user.Tick += (s, e) =>
            {
               foreach (Form f in Application.OpenForms)
                  if (f is SyroRio.frmMsg && f.Visible && step(f)) { user.Stop(); return; }
            };
            user.Start();
            return box.Box("Counting", "Test", btns, box.IdQuestion);
         }
      }

      /// <summary>
      /// Searches nested controls too and takes the first match. A name with no match throws,
      /// because index 0 of an empty array is read.
      /// </summary>
      static Button ButtonOf(Form f, string name) { return (Button)f.Controls.Find(name, true)[0]; }

      [Fact]
      public void TheCountingButtonGivesItsOwnAnswer()
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         string seen = null;
         box.ButtonLabels("OKCANCEL");
         box.CloseAfter = 5;
         // The step waits until the Cancel text contains "(", which the test treats as the
         // countdown having started, and records that text before clicking.
         Assert.Equal(box.AnsCancel, Answer(box, f =>
         {
            Button cancel = ButtonOf(f, "button2");
            if (!cancel.Text.Contains("(")) return false;
            seen = cancel.Text;
            cancel.PerformClick();
            return true;
         }, box.DefButton2));
         Assert.StartsWith("&Cancel (", seen);

         // The second call leaves btns at 0 with the same OKCANCEL labels, and the test expects
         // the click on button2 to give AnsOK. In the first call the same click gave AnsCancel.
         box.CloseAfter = 5;
         Assert.Equal(box.AnsOK, Answer(box, f => { ButtonOf(f, "button2").PerformClick(); return true; }));
      }

      [Fact]
      public void DelayShowsTheBoxAtOnceWithItsButtonsOffUntilItEnds()
      {
         SyroRio.Dialog box = new SyroRio.Dialog();
         // Null until the first tick sees the form, so only the state on that first look is
         // recorded.
         bool? offAtFirst = null;
         box.Delay = 1;
         try
         {
            Assert.Equal(box.AnsYes, Answer(box, f =>
            {
               Button yes = ButtonOf(f, "button1");
               if (offAtFirst == null) offAtFirst = !yes.Enabled;
               if (!yes.Enabled) return false;
               yes.PerformClick();
               return true;
            }, box.BtnYes + box.BtnNo));
         }
         finally
         {
            // Restored in finally so the setting is reset even when the assertion above throws.
            box.Delay = 0;
         }
         // A null value also fails here, which catches the case where the step never ran.
         Assert.True(offAtFirst);
      }

      [Fact]
      public void HelpWritesItsTextWhereThereIsNoCTempFolder()
      {
         string help = Path.Combine(Path.GetTempPath(), "SyroRio DLL Help.txt");
         // The old file is removed so the assertion below can only pass on text written during
         // this test.
         File.Delete(help);
         // A new, empty folder with a unique name becomes the current directory for the call to
         // Help.
         string dir = Path.Combine(Path.GetTempPath(), "syrorio" + Guid.NewGuid().ToString("N"));
         Directory.CreateDirectory(dir);
         string was = Environment.CurrentDirectory;
         Environment.CurrentDirectory = dir;
         try
         {
            using (Timer user = new Timer { Interval = 100 })
            {
               user.Tick += (s, e) =>
               {
                  // Any open form is searched, and the '&' mnemonic marker is stripped before
                  // comparing, so "&Yes" also matches.
                  foreach (Form f in Application.OpenForms)
                     foreach (Control c in f.Controls)
                        if (c is Button && c.Text.Replace("&", "") == "Yes") { user.Stop(); ((Button)c).PerformClick(); return; }
               };
               user.Start();
               // Under Mono the text file cannot be handed to a viewer: that part throws.
               try { new SyroRio.Dialog().Help(); } catch (System.ComponentModel.Win32Exception) { }
            }
            // Help is expected to leave its text in the temp folder, starting with "DEFINITION".
            Assert.StartsWith("DEFINITION", File.ReadAllText(help));
         }
         finally
         {
            Environment.CurrentDirectory = was;
         }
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
         // This instance only supplies the answer constants. Each Answer call builds and shows its
         // own Dialog.
         SyroRio.Dialog box = new SyroRio.Dialog();
         Assert.Equal(box.AnsYes, Answer("button1"));
         Assert.Equal(box.AnsNo, Answer("button2"));
         Assert.Equal(box.AnsCancel, Answer("button3"));
      }
   }
}
