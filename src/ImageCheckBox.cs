/*
 * Draws a checkbox as one of three bitmaps chosen by its own enabled flag and checked state, and
 * toggles the checked state on mouse down only while that flag is on.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Buttons 
{   
	public class ImageCheckBox : System.Windows.Forms.Control
	{
        /// <summary>
        /// Separate from the Control.Enabled property; it starts false, so the control first shows
        /// bmpDisabled and ignores clicks.
        /// </summary>
        private bool enabled              = false;
        private bool isChecked            = false;
        private Bitmap bmpChecked         = new Bitmap(10, 10);
        private Bitmap bmpUnchecked       = new Bitmap(10, 10);
        private Bitmap bmpDisabled        = new Bitmap(10, 10);
		
		public ImageCheckBox()
		{
		}

        public Bitmap BmpChecked
        {
            get{return bmpChecked;}
            set{bmpChecked = value;}
        }

        public Bitmap BmpUnchecked
        {
            get{return bmpUnchecked;}
            set{bmpUnchecked = value;}
        }

        public Bitmap BmpDisabled
        {
            get{return bmpDisabled;}
            set{bmpDisabled = value;}
        }

        public bool IsEnabled
        {
            get{return enabled;}
            // Invalidate followed by Update repaints straight away with the new state.
            set{enabled = value; Invalidate(); Update();}
        }

        public bool Checked
        {
            get{return isChecked;}
            set{isChecked = value; Invalidate(); Update();}
        }

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
            base.OnPaint (e);

			Graphics g = e.Graphics;   

            Bitmap temp_bmp;
            //determine which bitmap to use
            if(enabled)//if enabled
                if(isChecked)//if checked
                    temp_bmp = bmpChecked;
                else
                    temp_bmp = bmpUnchecked;
            else
                temp_bmp = bmpDisabled;

            //if bitmap specified show image else draw frame
            if(temp_bmp != null){
                //draw image pointer on curr_brush_bmp
                g.DrawImage(temp_bmp, 0, 0);
            }
            else{
                g.DrawRectangle(new Pen(Color.Gray), ClientRectangle);
            }
		}
    
		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
            if(!enabled){
                base.OnMouseDown (e);
                return;
            }

			// Toggles, then repaints at once so the new image shows before the base mouse-down
			// handling runs.
			isChecked = !isChecked;

            Invalidate();
            Update();

			base.OnMouseDown (e);
		}
	}
}
