namespace SyroRio
{
   partial class frmMsg
   {
      /// <summary>
      /// Required designer variable.
      /// </summary>
      private System.ComponentModel.IContainer components = null;

      /// <summary>
      /// Clean up any resources being used.
      /// </summary>
      /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code

      /// <summary>
      /// Required method for Designer support - do not modify
      /// the contents of this method with the code editor.
      /// </summary>
      private void InitializeComponent()
      {
         this.components = new System.ComponentModel.Container();
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMsg));
         this.txtBox = new System.Windows.Forms.TextBox();
         this.button1 = new System.Windows.Forms.Button();
         this.button2 = new System.Windows.Forms.Button();
         this.button3 = new System.Windows.Forms.Button();
         this.imgExclamation = new System.Windows.Forms.PictureBox();
         this.imgCritical = new System.Windows.Forms.PictureBox();
         this.imgQuestion = new System.Windows.Forms.PictureBox();
         this.imgInfo = new System.Windows.Forms.PictureBox();
         this.imgSave = new System.Windows.Forms.PictureBox();
         this.imgCopy = new System.Windows.Forms.PictureBox();
         this.btnDeadFocus = new System.Windows.Forms.PictureBox();
         this.timeDelay = new System.Windows.Forms.Timer(this.components);
         this.lblCopy = new System.Windows.Forms.Label();
         this.lblSave = new System.Windows.Forms.Label();
         this.timeStop = new System.Windows.Forms.Timer(this.components);
         ((System.ComponentModel.ISupportInitialize)(this.imgExclamation)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgCritical)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgQuestion)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgInfo)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgSave)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgCopy)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.btnDeadFocus)).BeginInit();
         this.SuspendLayout();
         // 
         // txtBox
         // 
         this.txtBox.Location = new System.Drawing.Point(111, 52);
         this.txtBox.Multiline = true;
         this.txtBox.Name = "txtBox";
         this.txtBox.ReadOnly = true;
         this.txtBox.Size = new System.Drawing.Size(405, 19);
         this.txtBox.TabIndex = 6;
         this.txtBox.TextChanged += new System.EventHandler(this.txtBox_TextChanged);
         // 
         // button1
         // 
         this.button1.BackColor = System.Drawing.Color.LightSalmon;
         this.button1.ForeColor = System.Drawing.Color.Black;
         this.button1.Location = new System.Drawing.Point(441, 12);
         this.button1.Name = "button1";
         this.button1.Size = new System.Drawing.Size(75, 26);
         this.button1.TabIndex = 7;
         this.button1.Text = "button1";
         this.button1.UseVisualStyleBackColor = false;
         this.button1.Click += new System.EventHandler(this.button1_Click);
         this.button1.MouseLeave += new System.EventHandler(this.button1_MouseLeave);
         this.button1.MouseHover += new System.EventHandler(this.button1_MouseHover);
         // 
         // button2
         // 
         this.button2.BackColor = System.Drawing.Color.LightGreen;
         this.button2.ForeColor = System.Drawing.Color.Black;
         this.button2.Location = new System.Drawing.Point(360, 12);
         this.button2.Name = "button2";
         this.button2.Size = new System.Drawing.Size(75, 26);
         this.button2.TabIndex = 8;
         this.button2.Text = "button2";
         this.button2.UseVisualStyleBackColor = false;
         this.button2.Click += new System.EventHandler(this.button2_Click);
         this.button2.MouseLeave += new System.EventHandler(this.button2_MouseLeave);
         this.button2.MouseHover += new System.EventHandler(this.button2_MouseHover);
         // 
         // button3
         // 
         this.button3.BackColor = System.Drawing.Color.LightBlue;
         this.button3.ForeColor = System.Drawing.Color.Black;
         this.button3.Location = new System.Drawing.Point(279, 12);
         this.button3.Name = "button3";
         this.button3.Size = new System.Drawing.Size(75, 26);
         this.button3.TabIndex = 9;
         this.button3.Text = "button3";
         this.button3.UseVisualStyleBackColor = false;
         this.button3.Click += new System.EventHandler(this.button3_Click);
         this.button3.MouseLeave += new System.EventHandler(this.button3_MouseLeave);
         this.button3.MouseHover += new System.EventHandler(this.button3_MouseHover);
         // 
         // imgExclamation
         // 
         this.imgExclamation.Image = global::SyroRio.Properties.Resources.warning;
         this.imgExclamation.Location = new System.Drawing.Point(264, 52);
         this.imgExclamation.Name = "imgExclamation";
         this.imgExclamation.Size = new System.Drawing.Size(60, 60);
         this.imgExclamation.TabIndex = 5;
         this.imgExclamation.TabStop = false;
         // 
         // imgCritical
         // 
         this.imgCritical.Image = global::SyroRio.Properties.Resources.stop;
         this.imgCritical.Location = new System.Drawing.Point(187, 52);
         this.imgCritical.Name = "imgCritical";
         this.imgCritical.Size = new System.Drawing.Size(60, 60);
         this.imgCritical.TabIndex = 4;
         this.imgCritical.TabStop = false;
         // 
         // imgQuestion
         // 
         this.imgQuestion.Image = global::SyroRio.Properties.Resources.question;
         this.imgQuestion.Location = new System.Drawing.Point(111, 52);
         this.imgQuestion.Name = "imgQuestion";
         this.imgQuestion.Size = new System.Drawing.Size(60, 60);
         this.imgQuestion.TabIndex = 3;
         this.imgQuestion.TabStop = false;
         // 
         // imgInfo
         // 
         this.imgInfo.Image = global::SyroRio.Properties.Resources.info;
         this.imgInfo.Location = new System.Drawing.Point(31, 52);
         this.imgInfo.Name = "imgInfo";
         this.imgInfo.Size = new System.Drawing.Size(60, 60);
         this.imgInfo.TabIndex = 2;
         this.imgInfo.TabStop = false;
         // 
         // imgSave
         // 
         this.imgSave.Image = global::SyroRio.Properties.Resources.paste;
         this.imgSave.Location = new System.Drawing.Point(60, 12);
         this.imgSave.Name = "imgSave";
         this.imgSave.Size = new System.Drawing.Size(16, 16);
         this.imgSave.TabIndex = 1;
         this.imgSave.TabStop = false;
         this.imgSave.Click += new System.EventHandler(this.imgSave_Click);
         // 
         // imgCopy
         // 
         this.imgCopy.Image = global::SyroRio.Properties.Resources.copy;
         this.imgCopy.Location = new System.Drawing.Point(31, 12);
         this.imgCopy.Name = "imgCopy";
         this.imgCopy.Size = new System.Drawing.Size(16, 16);
         this.imgCopy.TabIndex = 0;
         this.imgCopy.TabStop = false;
         this.imgCopy.Click += new System.EventHandler(this.imgCopy_Click);
         // 
         // btnDeadFocus
         // 
         this.btnDeadFocus.Location = new System.Drawing.Point(90, 12);
         this.btnDeadFocus.Name = "btnDeadFocus";
         this.btnDeadFocus.Size = new System.Drawing.Size(16, 16);
         this.btnDeadFocus.TabIndex = 10;
         this.btnDeadFocus.TabStop = false;
         // 
         // timeDelay
         // 
         this.timeDelay.Tick += new System.EventHandler(this.timeDelay_Tick);
         // 
         // lblCopy
         // 
         this.lblCopy.AutoSize = true;
         this.lblCopy.Location = new System.Drawing.Point(24, 31);
         this.lblCopy.Name = "lblCopy";
         this.lblCopy.Size = new System.Drawing.Size(31, 13);
         this.lblCopy.TabIndex = 11;
         this.lblCopy.Text = "Copy";
         // 
         // lblSave
         // 
         this.lblSave.AutoSize = true;
         this.lblSave.Location = new System.Drawing.Point(52, 31);
         this.lblSave.Name = "lblSave";
         this.lblSave.Size = new System.Drawing.Size(32, 13);
         this.lblSave.TabIndex = 12;
         this.lblSave.Text = "Save";
         // 
         // timeStop
         // 
         this.timeStop.Interval = 1000;
         this.timeStop.Tick += new System.EventHandler(this.timeStop_Tick);
         // 
         // frmMsg
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.BackColor = System.Drawing.Color.White;
         this.ClientSize = new System.Drawing.Size(541, 246);
         this.Controls.Add(this.lblSave);
         this.Controls.Add(this.lblCopy);
         this.Controls.Add(this.btnDeadFocus);
         this.Controls.Add(this.button3);
         this.Controls.Add(this.button2);
         this.Controls.Add(this.button1);
         this.Controls.Add(this.txtBox);
         this.Controls.Add(this.imgExclamation);
         this.Controls.Add(this.imgCritical);
         this.Controls.Add(this.imgQuestion);
         this.Controls.Add(this.imgInfo);
         this.Controls.Add(this.imgSave);
         this.Controls.Add(this.imgCopy);
         this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = "frmMsg";
         this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
         this.Text = "frmMsg";
         this.TopMost = true;
         this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMsg_FormClosing);
         this.Load += new System.EventHandler(this.frmMsg_Load);
         this.Shown += new System.EventHandler(this.frmMsg_Shown);
         ((System.ComponentModel.ISupportInitialize)(this.imgExclamation)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgCritical)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgQuestion)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgInfo)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgSave)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.imgCopy)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.btnDeadFocus)).EndInit();
         this.ResumeLayout(false);
         this.PerformLayout();

      }

      #endregion

      private System.Windows.Forms.PictureBox imgCopy;
      private System.Windows.Forms.PictureBox imgSave;
      private System.Windows.Forms.PictureBox imgInfo;
      private System.Windows.Forms.PictureBox imgQuestion;
      private System.Windows.Forms.PictureBox imgCritical;
      private System.Windows.Forms.PictureBox imgExclamation;
      private System.Windows.Forms.TextBox txtBox;
      private System.Windows.Forms.Button button1;
      private System.Windows.Forms.Button button2;
      private System.Windows.Forms.Button button3;
      private System.Windows.Forms.PictureBox btnDeadFocus;
      private System.Windows.Forms.Timer timeDelay;
      private System.Windows.Forms.Label lblCopy;
      private System.Windows.Forms.Label lblSave;
      private System.Windows.Forms.Timer timeStop;
   }
}
