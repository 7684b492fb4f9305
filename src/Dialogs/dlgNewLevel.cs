/*
 * A full-screen dialog with a centred label and an OK button that returns DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Buttons.Dialogs
{
    public class DlgNewLevel : Form
    {
        public Label lblStartNewLevel;
        public uint level;
        
        private System.ComponentModel.IContainer components;
        private Button btOK;

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        private void InitializeComponent()
        {
            this.btOK = new System.Windows.Forms.Button();
            this.lblStartNewLevel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
   			// btOK
   			// 
			this.btOK.BackColor = System.Drawing.Color.Black;			
   			this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btOK.ForeColor = System.Drawing.Color.Lime;
   			this.btOK.Location = new System.Drawing.Point( 83, 114 );
   			this.btOK.Name = "btOK";
   			this.btOK.Size = new System.Drawing.Size( 75, 23 );
   			this.btOK.TabIndex = 0;
   			this.btOK.Text = "OK";
   			// 
   			// lblStartNewLevel
   			// 
			this.lblStartNewLevel.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.25F, System.Drawing.FontStyle.Regular);
			this.lblStartNewLevel.ForeColor = System.Drawing.Color.Lime;
   			this.lblStartNewLevel.Location = new System.Drawing.Point( 47, 57 );
   			this.lblStartNewLevel.Name = "lblStartNewLevel";
   			this.lblStartNewLevel.Size = new System.Drawing.Size( 147, 17 );
			this.lblStartNewLevel.Text = "Start level";
   			this.lblStartNewLevel.TextAlign = ContentAlignment.TopCenter;
			// 
			// dlgNewLevel
			//
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.BackColor = System.Drawing.Color.DimGray;
			this.ClientSize = new System.Drawing.Size(240, 294);
			this.Controls.Add(lblStartNewLevel);
			this.Controls.Add(btOK);
			this.Name = "DlgNewLevel";
			this.Text = "Buttons";
			this.Resize += new System.EventHandler(this.OnResize);
   			this.ResumeLayout(false);

        }

        public DlgNewLevel()
        {
			InitializeComponent();
			// Runs the resize handler once by hand, so the form fills the screen and its controls
			// are centred before the form is first shown.
			this.OnResize(null);
      	}

		#region Event Hander
		private void OnResize(object sender, EventArgs e)
		{
			this.Width = Screen.PrimaryScreen.Bounds.Width;
			this.Height = Screen.PrimaryScreen.Bounds.Height;

			// Centres horizontally and keeps the designer's Y. On a 240-pixel screen the 147-wide
			// label lands at x = (240 - 147) / 2 = 46.
			lblStartNewLevel.Location = new Point((this.Width - lblStartNewLevel.Width) / 2, lblStartNewLevel.Location.Y);
			btOK.Location = new Point((this.Width - btOK.Width) / 2, btOK.Location.Y);
		}
		#endregion
	}
}
