/*
 * Wraps the frmMsg form as a configurable message box. Callers set options through properties, may
 * call ButtonLabels, then call Box. Box packs the message, title, button flags and icon choice
 * into frmMsg's static fields, then creates and shows the form. Because every setting lives in
 * static fields of frmMsg, all Dialog instances share them. The form clears the labels and
 * CloseAfter when it closes and clears Top and Left when it loads, while Box resets ShowNWait
 * after a non-modal box. Box waits either in ShowDialog or in a polling loop, then reads the
 * answer code that the form's buttons left in frmMsg.iAnswer.
 */
using System;
using System.Windows.Forms;
using System.Threading;

// MELSAVIA Message Object - 20100102


namespace SyroRio
{
   public class Dialog
   {
      /// <summary>
      /// Last form created by Box, kept so closeNow can close it from outside Box, for example from
      /// code that runs while the non-modal wait loop pumps events.
      /// </summary>
      private frmMsg f = null;
      
      /// <summary>
      /// Button flags are distinct powers of two added together in Box's btns argument, e.g. vbYes
      /// + vbNo + vbButton2 = 515. Box peels them off from the largest down, so each flag must
      /// appear at most once.
      /// </summary>
      const int vbYes = 0x1;         // Display Yes button.
      const int vbNo = 0x2;             // Display No button.
      const int vbCancel = 0x4;         // Display Cancel button.
      const int vbOK = 0x8;         // Display OK button only.
      const int vbContinue = 0x10;         // Display Continue button 
      const int vbRetry = 0x20;            // Display Retry button.
      const int vbAbort = 0x40;            // Display Abort button.
      const int vbIgnore = 0x80;           // Display Ignore button.
      const int vbButton1 = 0x100;         // First button is the default.
      const int vbButton2 = 0x200;          // Second button is the default.
      const int vbButton3 = 0x400;          // Third button is the default.
      /// <summary>
      /// Icon values form a separate set, passed as Box's iCons argument and matched by exact
      /// value, so they are not meant to be added together.
      /// </summary>
      const int vbInformation = 0x1;      // Display Information Message icon.
      const int vbQuestion = 0x2;         // Display Question icon.
      const int vbExclamation = 0x4;      // Display Warning Message icon.
      const int vbCritical = 0x8;       // Display Critical Message icon.

      public int BtnYes
      {
         get { return vbYes; }
      }

      /// <summary>
      /// Answer codes 11 to 18 are the values that frmMsg's button handlers store in iAnswer, so a
      /// Box result can be compared against these properties.
      /// </summary>
      public int AnsYes
      {
         get { return 11; }
      }

      public int BtnNo
      {
         get { return vbNo; }
      }

      public int AnsNo
      {
         get { return 12; }
      }

      public int BtnCancel
      {
         get { return vbCancel; }
      }

      public int AnsCancel
      {
         get { return 13; }
      }

      public int BtnOK
      {
         get { return vbOK; }
      }

      public int AnsOK
      {
         get { return 14; }
      }

      public int BtnContinue
      {
         get { return vbContinue; }
      }

      public int AnsContinue
      {
         get { return 15; }
      }

      public int BtnRetry
      {
         get { return vbRetry; }
      }

      public int AnsRetry
      {
         get { return 16; }
      }

      public int BtnAbort
      {
         get { return vbAbort; }
      }

      public int AnsAbort
      {
         get { return 17; }
      }

      public int BtnIgnore
      {
         get { return vbIgnore; }
      }

      public int AnsIgnore
      {
         get { return 18; }
      }

      public int DefButton1
      {
         get { return vbButton1; }
      }

      public int DefButton2
      {
         get { return vbButton2; }
      }

      public int DefButton3
      {
         get { return vbButton3; }
      }

      public int IdInformation
      {
         get { return vbInformation; }
      }

      public int IdQuestion
      {
         get { return vbQuestion; }
      }

      public int IdExclamation
      {
         get { return vbExclamation; }
      }

      public int IdCritical
      {
         get { return vbCritical; }
      }

      /// <summary>
      /// Kept in a static field that nothing resets, so a delay set once applies to every later box
      /// from any Dialog instance. frmMsg keeps its buttons disabled for this many seconds.
      /// </summary>
      public int Delay
      {
         set { frmMsg.buttonDelay = value; }
         get { return frmMsg.buttonDelay; }
      }

      /// <summary>
      /// Seconds before the box closes itself. frmMsg sets it back to -1 when the form closes, so
      /// it must be set before each Box call. A non-modal box uses 4 when this is below 1.
      /// </summary>
      public int CloseAfter
      {
         set { frmMsg.autoClose = value; }
      }

      /// <summary>
      /// Setting false makes the next Box show the form non-modally; Box sets it back to true
      /// afterwards.
      /// </summary>
      public bool ShowNWait
      {
         set { frmMsg.wait4me = value; }
      }

      /// <summary>
      /// The form is centred only when both Top and Left are still -1; otherwise both values are
      /// applied. Both revert to -1 once the form loads.
      /// </summary>
      public int Top
      {
         set { frmMsg.formTop = value; }
      }

      public int Left
      {
         set { frmMsg.formLeft = value; }
      }

      /// <summary>
      /// Closes the form most recently created by Box, if there is one. A box closed this way
      /// leaves iAnswer at 0, so Box returns the default-button answer.
      /// </summary>
      public void closeNow()
      {
         if (f != null)
         {
            f.Close();
         }
      }

      /// <summary>
      /// Returns 0 for an empty message without showing anything; otherwise returns one of the Ans
      /// codes. Labels set earlier by ButtonLabels take precedence over the button flags in btns,
      /// but the default-button flags are still honoured.
      /// </summary>
      public int Box(string txtMessage, string newTitle = "MELSAVIA MsgBox", int btns = 0, int iCons = 0)
      {
         // Checked before any label is touched: a non-empty label here is one left from
         // ButtonLabels, because the form clears all three labels when it closes.
         bool bWithButtons = (frmMsg.btn1Label.Length > 0 || frmMsg.btn2Label.Length > 0 || frmMsg.btn3Label.Length > 0);
         // Reference: http://msdn.microsoft.com/en-us/library/y7a08wd4.aspx
         //            Illicet constants

         if (txtMessage.Length == 0)
         {
            return 0;
         }
         // Must assign variables in the form's class - not this class
         frmMsg.txtMsg = txtMessage.Replace("&&", "&");
         // Doubled ampersands collapse to one in both message and title, e.g. "A && B" becomes "A
         // & B".
         frmMsg.txtTitle = newTitle.Replace("&&", "&");

         //
         // Process the components responsible for the button(s)
         if (btns >= vbButton3)
         {
            // Default-button flags are the largest values, so they are removed first and only
            // button flags remain for the block below. With btns = 515, the Button2 test leaves 3
            // and sets defButton to 2.
            btns -= vbButton3;
            frmMsg.defButton = 3;
         }
         if (btns >= vbButton2)
         {
            btns -= vbButton2;
            frmMsg.defButton = 2;
         }
         if (btns >= vbButton1)
         {
            btns -= vbButton1;
            frmMsg.defButton = 1;
         }
         
         if (!bWithButtons)
         {
               // Without custom labels, all three labels start empty and are filled from the
               // flags, largest first; a later flag may overwrite an earlier label in the same
               // slot.
               frmMsg.btn1Label = "";
               frmMsg.btn2Label = "";
               frmMsg.btn3Label = "";

               if (btns >= vbIgnore)
               {
                  btns -= vbIgnore;
                  // Abort + Retry + Ignore (224) produces Retry, Abort and Ignore on buttons 1 to
                  // 3.
                  frmMsg.btn3Label = "Ignore";
               }
               if (btns >= vbAbort)
               {
                  btns -= vbAbort;
                  frmMsg.btn2Label = "Abort";
               }
               if (btns >= vbRetry)
               {
                  btns -= vbRetry;
                  frmMsg.btn1Label = "Retry";
               }
               if (btns >= vbContinue)
               {
                  btns -= vbContinue;
                  frmMsg.btn1Label = "Continue";
               }
               if (btns >= vbOK)
               {
                  btns -= vbOK;
                  frmMsg.btn1Label = "OK";
               }
               if (btns >= vbCancel)
               {
                  btns -= vbCancel;
                  frmMsg.btn2Label = "Cancel";
                  if (frmMsg.defButton == 12)
                     frmMsg.defButton = 14;
               }
               if (btns >= vbNo)
               {
                  btns -= vbNo;
                  // No can move Cancel to the third button. For 7 (Yes + No + Cancel), Cancel
                  // first takes button 2, then No takes button 2 and puts Cancel on button 3, and
                  // Yes takes button 1.
                  if (frmMsg.btn2Label.Length == 0)
                  {
                     frmMsg.btn2Label = "No";
                  }
                  else
                  {
                     frmMsg.btn2Label = "No";
                     frmMsg.btn3Label = "Cancel";
                     if (frmMsg.defButton == 13)
                        frmMsg.defButton = 14;
                  }
               }
               if (btns >= vbYes)
               {
                  btns -= vbYes;
                  frmMsg.btn1Label = "Yes";
               }
         }
               
         //
         // Process the components of icons and set the return values
         switch (iCons)
         {
            // Only an exact single icon value selects an icon. A value of 0, or any sum, falls to
            // boxType 0, for which frmMsg shows no icon.
            case vbInformation:
               frmMsg.boxType = 1;
               break;
            case vbQuestion:
               frmMsg.boxType = 2;
               break;
            case vbExclamation:
               frmMsg.boxType = 3;
               break;
            case vbCritical:
               frmMsg.boxType = 4;
               break;
            default:
               frmMsg.boxType = 0;
               break;
         }

         //
         // Prepare the return settings and show the dialog box
         frmMsg.iAnswer = 0;
         try
         {
            // The new form is also stored in f so closeNow can reach it; the using block disposes
            // the form once Box leaves the block.
            using (frmMsg w = f = new frmMsg())
            {
               //
               // This is so much easier than all of the other models I tried
               //...and I didn't know you could do that, too.
               if (frmMsg.wait4me)
               {
                  ShowNWait = true;
                  // ShowDialog blocks until the form closes; the answer is then read after the
                  // using block.
                  f.ShowDialog();
                  f.Close();
               }
               else
               {
               
                  // Display the form and let it work
                  f.Show();
                  // The caller still waits here until the box closes, but the form is non-modal.
                  // Every 250 ms, DoEvents pumps the message queue so the form and other windows
                  // keep responding and the form's timers keep running.
                  while (f.Visible)
                  {
                     // If the wait4Me value is false, the processing continues after any value is set
                     // however, the while loop will continue until the dialog closes
                     // Wait a moment, try again, just to take a rest from the task
                     Thread.Sleep(250);
                     Application.DoEvents();
                  }
                  frmMsg.wait4me = true; // Necessary to reset the global for any future calls
                  // A box closed by the countdown, by the window's close button or by closeNow
                  // leaves iAnswer at 0. In that case the answer becomes AnsYes when button 1 is
                  // the default and AnsNo otherwise.
                  if (frmMsg.iAnswer == 0)
                  {
                     if (frmMsg.defButton == 1)
                     {
                        frmMsg.iAnswer = AnsYes;
                     }
                     else
                     {
                        frmMsg.iAnswer = AnsNo;
                     }
                  }
                  return frmMsg.iAnswer;
               }
            }
         }
         catch (Exception ex)
         {
            // A failure while creating or showing the form is reported in a warning box. Box then
            // continues to the mapping below, so with iAnswer still 0 it returns 11 or 12
            // depending on the default button.
            MessageBox.Show(ex.Message,
                             "Bad Form",
                             MessageBoxButtons.OK,
                             MessageBoxIcon.Warning);
         }
         // On the modal path, a close without a click maps the default button as the non-modal
         // path does: default button 1 gives AnsYes (11), anything else AnsNo (12).
         if (frmMsg.iAnswer == 0)
         {
            frmMsg.iAnswer = frmMsg.defButton == 1 ? AnsYes : AnsNo;
         }
         return frmMsg.iAnswer;
      }

      /// <summary>
      /// Always returns true, and a null or empty first argument changes nothing. Named presets are
      /// matched without regard to case, and any other text becomes the first label. Non-empty
      /// second and third arguments then replace labels 2 and 3, so ButtonLabels("yesno", "Skip")
      /// gives Yes and Skip. Labels are only assigned here, never cleared.
      /// </summary>
      public bool ButtonLabels(string setBtn1 = "OKONLY", string setBtn2 = "", string setBtn3 = "")
      {
         if (String.IsNullOrEmpty(setBtn1))
         {
            return true;
         }
         switch (setBtn1.ToUpper())
         {
            #region switch
            case "OKONLY":
               frmMsg.btn1Label = "OK";
               break;
            case "OKCANCEL":
               frmMsg.btn1Label = "OK";
               frmMsg.btn2Label = "Cancel";
               break;
            case "YESNO":
               frmMsg.btn1Label = "Yes";
               frmMsg.btn2Label = "No";
               break;
            case "YESNOCANCEL":
               frmMsg.btn1Label = "Yes";
               frmMsg.btn2Label = "No";
               frmMsg.btn3Label = "Cancel";
               break;
            case "CONTINUE":
               frmMsg.btn1Label = "Continue";
               break;
            case "CONTINUECANCEL":
               frmMsg.btn1Label = "Continue";
               frmMsg.btn2Label = "Cancel";
               break;
            case "RETRYCANCEL":
               frmMsg.btn1Label = "Retry";
               frmMsg.btn2Label = "Cancel";
               break;
            case "ABORTRETRYIGNORE":
               // This preset orders Abort, Retry, Ignore, whereas Box builds Retry, Abort, Ignore
               // from the flags.
               frmMsg.btn1Label = "Abort";
               frmMsg.btn2Label = "Retry";
               frmMsg.btn3Label = "Ignore";
               break;
            default:
               // Custom text is stored as given; frmMsg adds a leading & when one is missing,
               // which makes the first letter the access key.
               frmMsg.btn1Label = setBtn1;
               if (String.IsNullOrEmpty(setBtn2))
               {
                  return true;
               }
               else if (setBtn2.Length > 0) frmMsg.btn2Label = setBtn2;
               if (String.IsNullOrEmpty(setBtn3))
               {
                  return true;
               }
               else if (setBtn3.Length > 0) frmMsg.btn3Label = setBtn3;
               break;
            #endregion
         }
         // For presets, this is where the optional second and third labels override the preset's
         // labels; the default branch arrives here with both already applied.
         if (String.IsNullOrEmpty(setBtn2))
         {
            return true;
         }
         if (setBtn2.Length > 0)
         {
            frmMsg.btn2Label = setBtn2;
         }
         if (String.IsNullOrEmpty(setBtn3))
         {
            return true;
         }
         if (setBtn3.Length > 0)
         {
            frmMsg.btn3Label = setBtn3;
         }
         return true;
      }

      /// <summary>
      /// Shows a usage summary. If the user answers Yes, writes it to a text file in the temp
      /// folder and opens that file. Always returns true.
      /// </summary>
      public bool Help()
      {
         string txtHelp;

         string newline = Environment.NewLine;

         // Build the message list
         txtHelp = "DEFINITION" + newline +
            "VB.Net" + newline +
               "Imports SyroRio" + newline +
               "Private newBox As SyroRio.Dialog" + newline +
               "newBox = New SyroRio.Dialog" + newline + newline +
            "C#" + newline +
               "using SyroRio;" + newline +
               "Dialog msgBox = new SyroRio.Dialog();" + newline + newline +
            "DISPLAY THIS HELP FILE" + newline +
            "VB.Net" + newline +
               "newBox.Help()" + newline + newline +
            "DIALOG BOX POSTION" + newline +
               "msgBox.Top = yy;" + newline +
               "msgBox.Left = xx;" + newline + newline +
            "CUSTOM LABELS" + newline +
               "msgBox.ButtonLabels(\"button1\",\"button2\",\"button3\");" + newline + newline +
            "DELAY BEFORE BUTTONS ARE ACTIVE" + newline +
               "msgBox.Delay = dd;" + newline + newline +
            "AUTO CLOSE AFTER n SECONDS" + newline +
               "msgBox.CloseAfter = n;" + newline + newline +
            "DISPLAY THE MESSAGE IN A NON-MODAL FORM" + newline +
               "msgBox.ShowNWait = false;" + newline + newline +
            "SHOW THE DIALOG BOX" + newline +
               "int ans;" + newline +
               "ans = msgBox.Box(\"your text\", \"your title\", msgBox.btn? + msgBox.defButtonN, msgBox.id?)" + newline +
               "if ans = msgBox.ans?" + newline + newline
            + "BUTTONS" + newline +
               "Button1, Button2, Button3" + newline +
               "&Yes, __ &No, ___ &Cancel" + newline +
               "&OK ____ &Cancel" + newline +
               "&Cont __ &Cancel" + newline +
               "&Abort _ &Retry _ &Ignore";
         if (MessageBox.Show(txtHelp + newline + newline + "Show in NotePad?", "Help Text", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
         {
            string sLogFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "SyroRio DLL Help.txt");
            if (System.IO.File.Exists(sLogFile))
            {
               System.IO.File.Delete(sLogFile);
            }
            System.IO.File.WriteAllText(sLogFile, txtHelp);
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            // With UseShellExecute, starting the file name opens it in whatever program the shell
            // associates with .txt files.
            p.StartInfo = new System.Diagnostics.ProcessStartInfo() { UseShellExecute = true, FileName = sLogFile };
            p.Start();
         }
         return true;
      }
   }
}
