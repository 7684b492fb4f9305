/*
 * Shows a full-screen dialog with a GAME OVER label, a "Start new game?" prompt, and OK and Cancel
 * buttons that close it with the matching DialogResult. Three flags decide what is visible. The
 * constructor and ShowControls store them and then call OnResize(null), which goes through
 * Form.OnResize to raise Resize. That runs the OnResize handler wired in InitializeComponent,
 * which sizes the form to the screen, centres the labels and places, shows or hides the controls,
 * so flags only take effect once it runs.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Microsoft.WindowsCE.Forms;

namespace Buttons
{
	namespace Dialogs
	{
		/// <summary>
		/// Full-screen confirm dialog; ShowControls decides which of the OK and Cancel buttons and
		/// the two labels are visible.
		/// </summary>
		public class dlgGameOver : System.Windows.Forms.Form
		{
            /// <summary>
            /// Starts false, so the GAME OVER label stays hidden until ShowControls passes true.
            /// </summary>
            private bool bGameOver             = false;
            
            /// <summary> 
            /// Required designer variable.
            /// </summary>
            private System.ComponentModel.IContainer components;
            public System.Windows.Forms.Label lblGameOver;
            public System.Windows.Forms.Label lblStartNewGame;
            public System.Windows.Forms.Button btCancel;
            public System.Windows.Forms.Button btOK;

            /// <summary>
            /// Passes false, so the default dialog shows only the OK button.
            /// </summary>
            public dlgGameOver() : this(false)
            {
            }

            bool bCancelButton     = true;
            bool bStartNewGame     = true;


            public dlgGameOver(bool show_cancel)
            {
                InitializeComponent();
                bCancelButton = show_cancel;
                // Called directly so the layout is right before the dialog is first shown.
                OnResize(null);
            }

            /// <summary>
            /// The parameters share the field names, so each field must be reached through this.
            /// </summary>
            public void ShowControls(bool bCancelButton, bool bStartNewGame, bool bGameOver)
            {
                this.bCancelButton = bCancelButton;
                this.bStartNewGame = bStartNewGame;
                this.bGameOver = bGameOver;

                // Repeats the layout so the new visibility flags take effect on a dialog that is
                // already built.
                OnResize(null);
            }

		private void OnResize(object sender, System.EventArgs e)
		{
            // The form is always sized to the whole primary screen, whatever size it was given.
            this.Width = Screen.PrimaryScreen.Bounds.Width;
            this.Height = Screen.PrimaryScreen.Bounds.Height;

            // The labels are 100 wide, so on a 240 wide screen both land at 70, the same as their
            // designer positions.
            lblGameOver.Left = (this.Width - lblGameOver.Width)/2;
            lblStartNewGame.Left = (this.Width - lblStartNewGame.Width)/2;

            if(bCancelButton){
                // With two buttons, they sit 15 pixels on either side of the centre line; on a 240
                // wide screen OK starts at 30 and Cancel at 135.
                btOK.Location = new Point(this.Width/2 - 15 - btOK.Width, btOK.Location.Y);
                // Cancel takes OK's Y so both buttons stay on one row.
                btCancel.Location = new Point(this.Width/2 + 15, btOK.Location.Y);
                btCancel.Visible = true; 
            }else{
                // A lone OK is centred, so on a 240 wide screen (240 - 75) / 2 gives 82 with
                // integer division.
                btOK.Location = new Point((this.Width - btOK.Width)/2, btOK.Location.Y);
                btCancel.Visible = false;
            }

            if(bStartNewGame)
                lblStartNewGame.Visible = true; 
            else
                lblStartNewGame.Visible = false;

            if(bGameOver)
                lblGameOver.Visible = true; 
            else
                lblGameOver.Visible = false; 
		}
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if ( components != null ) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.lblGameOver = new System.Windows.Forms.Label();
            this.lblStartNewGame = new System.Windows.Forms.Label();
            this.btCancel = new System.Windows.Forms.Button();
            this.btOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblGameOver
            // 
            this.lblGameOver.ForeColor = System.Drawing.Color.Lime;
            this.lblGameOver.Location = new System.Drawing.Point(70, 36);
            this.lblGameOver.Name = "lblGameOver";
            this.lblGameOver.Size = new System.Drawing.Size(100, 23);
            this.lblGameOver.Text = "GAME OVER";
            this.lblGameOver.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblStartNewGame
            // 
            this.lblStartNewGame.ForeColor = System.Drawing.Color.Lime;
            this.lblStartNewGame.Location = new System.Drawing.Point(70, 77);
            this.lblStartNewGame.Name = "lblStartNewGame";
            this.lblStartNewGame.Size = new System.Drawing.Size(100, 23);
            this.lblStartNewGame.Text = "Start new game?";
            this.lblStartNewGame.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btCancel
            //
            this.btCancel.BackColor = System.Drawing.Color.Black;
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.ForeColor = System.Drawing.Color.Lime;
            this.btCancel.Location = new System.Drawing.Point(36, 132);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.TabIndex = 2;
            this.btCancel.Text = "Cancel";
            // 
            // btOK
            // 
            this.btOK.BackColor = System.Drawing.Color.Black;
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOK.ForeColor = System.Drawing.Color.Lime;
            this.btOK.Location = new System.Drawing.Point(129, 132);
            this.btOK.Name = "btOK";
            this.btOK.Size = new System.Drawing.Size(75, 23);
            this.btOK.TabIndex = 3;
            this.btOK.Text = "OK";
            // 
            // dlgGameOver
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.DimGray;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.btOK);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.lblStartNewGame);
            this.Controls.Add(this.lblGameOver);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Name = "dlgGameOver";
            this.Resize += new System.EventHandler(this.OnResize);
            this.ResumeLayout(false);
        }
        #endregion
	}
}
}
