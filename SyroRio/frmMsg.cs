using System;
using System.Drawing;

using System.Windows.Forms;

// MELSAVIA Message Object - 20100102
namespace SyroRio
{
   public partial class frmMsg : Form
   {
      #region Local Variables
      /// <summary>
      /// All dialog state is static. Dialog writes it before constructing the form and Load reads
      /// it, so only one dialog's settings exist at a time. formTop and formLeft are reset after
      /// Load, and the labels and autoClose in FormClosing.
      /// </summary>
      public static int iAnswer = 0;
      public static int defButton = 0;
      public static int buttonDelay = 0;
      public static int boxType = 1;
      public static string txtMsg = "";
      public static string txtTitle = "MELSAVIA Message";

      public static string btn1Label = "";
      public static string btn2Label = "";
      public static string btn3Label = "";
      public static int formTop = -1;
      public static int formLeft = -1;
      public static int autoClose = -1;
      public static bool wait4me = true;
      #endregion

      #region Form Initialization
      public frmMsg()
      {
         InitializeComponent();
      }
      #endregion

      #region Form Events and processing
      private void frmMsg_Load(object sender, EventArgs e)
      {
         int titleTop = txtBox.Top;

         // Execution steps:
         #region Set form
         //   Hide the icons
         imgInfo.Left = imgCopy.Left;
         // All icons are moved to the copy icon's column, and the switch below shows at most one.
         imgInfo.Visible = false;
         imgQuestion.Left = imgCopy.Left;
         imgQuestion.Visible = false;
         imgExclamation.Left = imgCopy.Left;
         imgExclamation.Visible = false;
         imgCritical.Left = imgCopy.Left;
         imgCritical.Visible = false;

         //   Assign the message (Read-Only)
         txtBox.Text = txtMsg;

         //   Get the form height
         if (txtBox.Height > imgInfo.Height)
         {
            // txtBox.Height already fits the message here, because assigning Text above fires
            // TextChanged, which resizes the box. Moving that assignment below this check would
            // measure the designer height.
            titleTop += txtBox.Height;
         }
         else
         {
            titleTop += imgInfo.Height;
         }
         // Example: with the 19 px designer text box, the 60 px icon is taller, so titleTop = 52 +
         // 60 = 112 and Height = 52 + 112 + 10 = 174.
         Height = txtBox.Top + titleTop + 10;
         #endregion
         #region Handle boxType
         //   Reveal the type of icon to display
         switch (boxType)
         {
            case 1:
               imgInfo.Visible = true;
               break;
            case 2:
               imgQuestion.Visible = true;
               break;
            case 3:
               imgExclamation.Visible = true;
               break;
            case 4:
               imgCritical.Visible = true;
               break;
         }
         #endregion
         #region Reveal the buttons (part 1)
         //   button1 - is required - others may be empty strings
         if (btn1Label.Length > 0)
         {
            // The click handlers compare Text against "&Yes", "&OK" and similar texts, so a label
            // gets a leading & unless it already has one. The & also makes the first letter the
            // access key.
            if (btn1Label.Substring(0,1) == "&")
            {
               button1.Text = btn1Label;
            }
            else
            {
               button1.Text = "&" + btn1Label;
            }
         }
         // An empty label hides its button.
         button1.Visible = (btn1Label != "");

         if (btn2Label.Length > 0)
         {
            if (btn2Label.Substring(0,1) == "&")
            {
               button2.Text = btn2Label;
            }
            else
            {
               button2.Text = "&" + btn2Label;
            }
         }
         button2.Visible = (btn2Label != "");

         if (btn3Label.Length > 0)
         {
            if (btn3Label.Substring(0,1) == "&")
            {
               button3.Text = btn3Label;
            }
            else
            {
               button3.Text = "&" + btn3Label;
            }
         }
         button3.Visible = (btn3Label != "");
         #endregion
         #region Reveal the box title
         // Display the title
         Text = txtTitle;
         #endregion
         #region Dead class and form placement
         // Dead class
         btnDeadFocus.Select();

         // Handle form placement
         if (formTop == -1 && formLeft == -1)
         {
            // Neither Top, nor Left, were set; must be default
            CenterToScreen();
         }
         else
         {
            Top = formTop;
            Left = formLeft;
         }
         // Reset for next processing
         formTop = -1;
         formLeft = -1;
         #endregion
         #region Auto close
         //
         // A non-modal box closes after 4 seconds if no close time
         //   was set
         if (!wait4me)
         {
            // A non-modal box with no CloseAfter value gets a 4-second countdown.
            if (autoClose < 1)
            {
               autoClose = 4;
            }
         }
         if (autoClose > 0)
         {
            // Set it to show only the OK button - if no button has a label
            if (btn1Label.Length == 0)
            {
               button1.Visible = false;
               // The label starts one higher than autoClose. With 4 it reads OK (5), then each
               // 1000 ms tick shows 4, 3, 2 and 1, and the fifth tick closes the form, about 5
               // seconds after Load.
               button2.Text = "OK (" + (autoClose + 1).ToString("#0") + ")";
               button2.Visible = true;
               button3.Visible = false;
            }
            timeStop.Enabled = true;
         }
         #endregion
      }

      // To duplicate with the Winforms way of text display, maek text box multilines
      //   and set wordwrap otion to true. Unfortunelty, Winforms DOES NOT handle the
      //   vertical scroll bar well; a text message may be cut off, with no visible
      //   scroll bar present for accessing the rest of the text.
      private void txtBox_TextChanged(object sender, EventArgs e)
      {
         // Lines are counted from the last character's line index. The box is then sized to that
         // many font lines plus 3 px and its border. With a 13 px font, 3 lines and 4 px of
         // border, Height = 39 + 3 + 4 = 46.
         int count = txtBox.GetLineFromCharIndex(txtBox.TextLength) + 1;
         int originHeight = (txtBox.Height - txtBox.ClientSize.Height);

         txtBox.Height = (txtBox.Font.Height * count) + 3 + originHeight;
      }

      /// <summary>
      /// Clearing the labels lets the next Box call build buttons from its flags, since Box uses
      /// the flags only when all labels are empty.
      /// </summary>
      private void frmMsg_FormClosing(object sender, FormClosingEventArgs e)
      {
         // Reset the labels
         btn1Label = "";
         btn2Label = "";
         btn3Label = "";

         autoClose = -1;
      }

      /// <summary>
      /// Each button maps its text back to an answer code that matches Dialog's Ans properties. A
      /// custom label falls back to 11 on button1, 12 on button2 and 13 on button3.
      /// </summary>
      private void button1_Click(object sender, EventArgs e)
      {
         string sText = Plain(button1);
         if (sText == "&Yes")
         {
            iAnswer = 11;
         }
         else if (sText == "&OK")
         {
            iAnswer = 14;
         }
         else if (sText == "&Continue")
         {
            iAnswer = 15;
         }
         else if (sText == "&Abort")
         {
            iAnswer = 17;
         }
         else if (sText == "&Retry")
         {
            iAnswer = 16;
         }
         else
         {
            iAnswer = 11;
         }
         Close();
      }

      private void button3_Click(object sender, EventArgs e)
      {
         string sText = Plain(button3);
         if (sText == "&Cancel")
         {
            iAnswer = 13;
         }
         else if (sText == "&Ignore")
         {
            iAnswer = 18;
         }
         else
         {
            iAnswer = 13;
         }
         Close();
      }

      private void button2_Click(object sender, EventArgs e)
      {
         string sText = Plain(button2);
         if (sText == "&No")
         {
            iAnswer = 12;
         }
         else if (sText == "OK")
         {
            // The countdown's OK button of a box with no labels
            iAnswer = 14;
         }
         else if (sText == "&Cancel")
         {
            iAnswer = 13;
         }
         else if (sText == "&Retry")
         {
            iAnswer = 16;
         }
         else
         {
            iAnswer = 12;
         }
         Close();
      }

      /// <summary>
      /// The button's text without the " (n)" that the countdown adds to it.
      /// </summary>
      private static string Plain(Button button)
      {
         int iPos = button.Text.IndexOf(" (");
         return iPos < 0 ? button.Text : button.Text.Substring(0, iPos);
      }

      /// <summary>
      /// Focus is set here rather than in Load because a control can take focus only once the form
      /// is visible.
      /// </summary>
      private void frmMsg_Shown(object sender, EventArgs e)
      {
         // With a Delay the buttons stay off until timeDelay_Tick turns them on.
         if (buttonDelay > 0)
         {
            button1.Enabled = false;
            button2.Enabled = false;
            button3.Enabled = false;
            timeDelay.Interval = buttonDelay * 1000;
            timeDelay.Enabled = true;
            return;
         }
         // IF set, this will set the default button, then
         //   the focus will be where it is determined to be.
         button1.Enabled = true;
         button2.Enabled = true;
         button3.Enabled = true;

         switch(defButton)
         {
            case 1:
               button1.Focus();
               break;
            case 2:
               button2.Focus();
               break;
            case 3:
               button3.Focus();
               break;
         }
      }

      private void imgCopy_Click(object sender, EventArgs e)
      {
         // txtBox is never empty here, since Box returns before showing the form for an empty
         // message. Clipboard.SetText rejects an empty string.
         Clipboard.SetText(txtBox.Text);
         MessageBox.Show("Text copied to the Clipboard",
                          "MELSAVIA MsgBox",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Asterisk);
      }

      private void imgSave_Click(object sender, EventArgs e)
      {
         using (SaveFileDialog saveFileDialog1 = new SaveFileDialog())
         {
            // Set filter options and filter index.
            saveFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*";
            saveFileDialog1.FilterIndex = 1;
            saveFileDialog1.RestoreDirectory = true;
            // A cancelled dialog or a blank name writes nothing. WriteAllText overwrites an
            // existing file.
            if (saveFileDialog1.ShowDialog() == DialogResult.OK && saveFileDialog1.FileName != "")
            {
               System.IO.File.WriteAllText(saveFileDialog1.FileName, txtBox.Text);
            }
         }
      }

      /// <summary>
      /// Disabling the timer first makes this handler run only once.
      /// </summary>
      private void timeDelay_Tick(object sender, EventArgs e)
      {
         // After a period, this enables the buttons
         timeDelay.Enabled = false;
         button1.Enabled = true;
         button2.Enabled = true;
         button3.Enabled = true;

         switch (defButton)
         {
            case 1:
               button1.Focus();
               break;
            case 2:
               button2.Focus();
               break;
            case 3:
               button3.Focus();
               break;
         }
      }
      private void button1_MouseHover(object sender, EventArgs e)
      {
         button1.BackColor = Color.Moccasin;
      }

      private void button2_MouseHover(object sender, EventArgs e)
      {
         button2.BackColor = Color.Moccasin;
      }

      private void button3_MouseHover(object sender, EventArgs e)
      {
         button3.BackColor = Color.Moccasin;
      }

      private void button1_MouseLeave(object sender, EventArgs e)
      {
         button1.BackColor = Color.LightCoral;
      }

      private void button2_MouseLeave(object sender, EventArgs e)
      {
         button2.BackColor = Color.LightGreen;
      }

      private void button3_MouseLeave(object sender, EventArgs e)
      {
         button3.BackColor = Color.LightBlue;
      }

      #region Countdown
      /// <summary>
      /// This runs every 1000 ms. The count goes on button1 when it is the default, otherwise on
      /// button2. At zero the form closes with iAnswer 0, so Dialog picks the answer from the
      /// default button.
      /// </summary>
      private void timeStop_Tick(object sender, EventArgs e)
      {
         if (autoClose > 0)
         {
            // Update the button that is set with the OK label
            if (btn1Label.Length == 0)
            {
               button2.Text = "OK (" + autoClose.ToString("#0") + ")";
            }
            else
            {
               if (defButton == 1)
               {
                  button1.Text = Plain(button1) + " (" + autoClose.ToString("#0") + ")";
               }
               else
               {
                  button2.Text = Plain(button2) + " (" + autoClose.ToString("#0") + ")";
               }
            }
            autoClose -= 1;
            Application.DoEvents();
         }
         else
         {
            autoClose = -1;
            iAnswer = 0;
            Close();
         }
      }

      #endregion

      #endregion

   }
}
