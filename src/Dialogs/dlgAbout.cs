/*
 * Shows an About window whose help text is built once into a StringBuilder when the form is
 * constructed. The designer setup gives the text box placeholder text; the form's Resize handler
 * sizes the box to the client area and then copies the built text into it.
 */
#define TRACE

using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Text;

namespace Buttons
{
	namespace Dialogs
	{
		public class dlgAbout : System.Windows.Forms.Form
		{
      	    /// <summary>
      	    /// Help text, filled by the constructor and read on every resize.
      	    /// </summary>
      	    StringBuilder strInfo   = new StringBuilder();

			/// <summary>
			/// Required designer variable.
			/// </summary>
			private System.ComponentModel.IContainer components;
            private System.Windows.Forms.TextBox     txtInfo;

			public dlgAbout()
			{
				// The writer appends straight into strInfo, so each WriteLine adds a line to the
				// text shown later.
				StringWriter sw = new StringWriter(strInfo);

				sw.WriteLine();
				sw.WriteLine("  Swap two buttons to form a hit shape. Hit shape can be one of the following:");
				sw.WriteLine("  - three buttons in the same row or column");
				sw.WriteLine("  - four buttons in the same row or column. Hitting this shape you will get \"free swap\" joker");
				sw.WriteLine("  - five buttons in the same row or column. Hitting this shape you will get \"bomb\" joker");
				sw.WriteLine("  - three buttons in a row connecting three buttons in a column and forming \"L\" shape . Hitting this shape you will get \"swap all\" joker");
                sw.WriteLine("  - three buttons in a row crossing three buttons in a column and forming \"+\" shape . Hitting this shape you will get \"swap all\" joker");
				sw.WriteLine();
				sw.WriteLine("  \"Free swap\" joker enables you to swap any two buttons in buttons matrix. To use it tap this joker image and then select two buttons you wish to swap.");
				sw.WriteLine("\"Bomb\" joker enables you to eliminate all buttons of the same color. To use it tap bomb joker image and then select any button of color you wish to eliminate");
				sw.WriteLine("\"Swap all\" joker enables you to replace the whole buttons matrix. To use it tap joker image and then tap anywhere in the buttons matrix.");
				sw.WriteLine();
				sw.WriteLine("  To pass a level you have to score certain number of buttons. Every next level this number is incresed hence forcing you to hit more shapes. Higher levels also introduces more colors in buttons matrix and therefore makes finding hit shapes more difficult");
				sw.WriteLine();
				sw.WriteLine("  Every shape you hit brings some points to final score. Extra bonus points are added for unused jokers and unused level time. If you form a situation in which you hit more then one shape, for every subsequent shape you will get extra score points");
				sw.WriteLine();
				sw.WriteLine("Enjoy the game!");
                sw.WriteLine();
                sw.WriteLine();
                sw.WriteLine("*******************************");
                sw.WriteLine("Please send your comments to:");
                sw.WriteLine("feedback@games.example");
                sw.WriteLine();

				// Closing the writer leaves strInfo's contents in place for OnResize to read.
				sw.Close();

				// Runs after the text is built; the text box keeps its placeholder text until the
				// Resize handler runs.
				InitializeComponent();
			}

			/// <summary>
			/// Clean up any resources being used.
			/// </summary>
			protected override void Dispose( bool disposing )
			{
				// Only the designer container is disposed here, and only on an explicit dispose,
				// not from a finalizer.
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
            this.txtInfo = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // txtInfo
            // 
            this.txtInfo.BackColor = System.Drawing.Color.DimGray;
            this.txtInfo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtInfo.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.txtInfo.ForeColor = System.Drawing.Color.Lime;
            this.txtInfo.Location = new System.Drawing.Point(0, 0);
            this.txtInfo.Multiline = true;
            this.txtInfo.Name = "txtInfo";
            this.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtInfo.Size = new System.Drawing.Size(177, 126);
            this.txtInfo.TabIndex = 1;
            this.txtInfo.Text = "textBox1";
            this.txtInfo.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtInfo_OnKeyDown);
            this.txtInfo.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtInfo_OnKeyUp);
            this.txtInfo.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtInfo_OnKeyPress);
            // 
            // dlgAbout
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.DimGray;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.txtInfo);
            this.KeyPreview = true;
            this.Name = "dlgAbout";
            this.Text = "About";
            this.Resize += new System.EventHandler(this.OnResize);
            this.ResumeLayout(false);

		}
		#endregion

        /// <summary>
        /// Places the text box 3 px in from the left at the top and sizes it to the form's client
        /// area.
        /// </summary>
        private void OnResize(object sender, System.EventArgs e)
        {
            txtInfo.Left = 3;
            txtInfo.Top = 0;

            txtInfo.ClientSize = this.ClientSize;

            // Trims the width by the 3 px left offset so the box's right edge lines up with the
            // form's.
            txtInfo.Width -= 3;

            // Copies the help text into the box, replacing the designer's placeholder.
            txtInfo.Text = strInfo.ToString();
        }

        private void txtInfo_OnKeyDown(object sender, KeyEventArgs e)
        {
            
        }

        private void txtInfo_OnKeyPress(object sender, KeyPressEventArgs e)
        {
            
        }

        private void txtInfo_OnKeyUp(object sender, KeyEventArgs e)
        {
            
        }
	}
}
}
