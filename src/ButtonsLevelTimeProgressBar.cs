/*
 * Draws a time bar that shows a background bitmap stretched to the control and covers it with a
 * black strip growing leftward from the right edge. The strip's width is the fraction (Value -
 * Minimum) / (Maximum - Minimum) of the client width. Resizing, or assigning BmpLevelTime,
 * rebuilds a scaled copy of the background, which OnPaint draws first. Setting Value repaints only
 * the strip of width that changed between the old and new value.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Buttons
{
    public class ButtonsLevelTimeProgressBar : UserControl
    {
        private int min = 0;
        private int val = 0;
        private int max = 100;
        private System.Drawing.Color BarColor1 = Color.Red;
        private System.Drawing.Color BarColor2 = Color.Yellow;
        private System.Drawing.Color BarColor3 = Color.Green;

        /// <summary>
        /// Source image as assigned; it is never drawn directly, only through the scaled copy
        /// below.
        /// </summary>
        private Bitmap bmpLevelTime                      = new Bitmap(10, 10);
        /// <summary>
        /// Copy of bmpLevelTime stretched to the current client size, rebuilt by OnResize and drawn
        /// by OnPaint.
        /// </summary>
        private Bitmap bmpLevelTimeTemp                  = new Bitmap(10, 10);

        public ButtonsLevelTimeProgressBar()
        {
        }

        public Bitmap BmpLevelTime
        {
            get{return bmpLevelTime;}
            // Rebuilds the scaled copy at once so a new image shows without waiting for a resize.
            set{bmpLevelTime = value; OnResize(null);}
        }

        /// <summary>
        /// Stretches the whole source bitmap onto a fresh client-sized bitmap, disposing the
        /// previous copy first so only one scaled copy is held.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            Rectangle SrcRect = new Rectangle(0, 0, bmpLevelTime.Width, bmpLevelTime.Height);
            bmpLevelTimeTemp.Dispose();
            bmpLevelTimeTemp = new Bitmap( 
                this.ClientRectangle.Width, 
                this.ClientRectangle.Height);
            Graphics g = Graphics.FromImage(bmpLevelTimeTemp);

            g.DrawImage(bmpLevelTime, this.ClientRectangle, SrcRect, GraphicsUnit.Pixel);
            g.Dispose();

            this.Invalidate();
            base.OnResize(e);
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            
            //draw background
            if(bmpLevelTimeTemp != null){
                g.DrawImage(bmpLevelTimeTemp, 0, 0);
            }
            else{
                g.DrawRectangle(new Pen(Color.Gray), this.ClientRectangle);
            }

            // Share of the range covered; for min 0, max 100 and val 25 this gives 0.25.
            float Percent = (float)(val -min)/(float)(max-min);
            Rectangle r = new Rectangle();
            Brush b;

            r.Height = this.ClientRectangle.Height;
            r.Width = (int)(this.ClientRectangle.Width *Percent);
            // Anchors the strip to the right edge: a width of 200 and 0.25 give a 50 px strip
            // starting at x 150.
            r.X = this.ClientRectangle.Width - r.Width;

            b = new SolidBrush(Color.Black);            
            g.FillRectangle( b  , r);

            b.Dispose();
        }

        public int Minimum{
            get{return min;}
            set{
                // A negative value gives 0; a value above max raises max with it.
                if(value<0){
                    value=0;
                    }

                if(value>max){
                    max=value;
                }
                min=value;

                if(val<min){
                    val = min;
                }

                this.Invalidate();
            }
        }

        public int Maximum{
            get{
                return max;
            }
            set{
                // A value below min pulls min down with it, so min stays at or below max.
                if(value<min){
                    min=value;
                }
                max=value;
                if(val >max){
                    val = max;
                }
                this.Invalidate();
            }
        }

        public int Value{
            get{
                return val;
            }
            set{
                int oldValue = val;
                float percent;

                //Make sure that the Value property is in the legal range.
                if(value<min){
                    val = min;
                }else if(value > max){
                    val = max;
                }
                else{
                    val = value;
                }
                // Calculate the invalidated region and repaint it
                
                Rectangle newValueRect = this.ClientRectangle;
                Rectangle oldValueRect = this.ClientRectangle;

                //calculate sizes of new and old value
                percent = (float)(val- min)/(float)(max-min);
                // Pixel widths of the strip for the new and the old value, used to repaint only
                // their difference.
                newValueRect.Width = (int)(newValueRect.Width * percent);
                
                percent = (float)(oldValue- min)/(float)(max-min);
                oldValueRect.Width = (int)(oldValueRect.Width * percent);

                //determine which rect do paint
                Rectangle invalidRect = new Rectangle();
                // With width 100, range 0..100, old value 30 and new value 50, the strip grows
                // from 30 to 50 px, so the region starts at x 50 and is 20 px wide.
                if(newValueRect.Width > oldValueRect.Width){
                    invalidRect.X = this.Width - newValueRect.Width;
                    invalidRect.Width = newValueRect.Width - oldValueRect.Width;
                }else{
                    invalidRect.X = this.Width - oldValueRect.Width;
                    invalidRect.Width = oldValueRect.Width - newValueRect.Width;                    
                }

                invalidRect.Height = this.Height;

                this.Invalidate(invalidRect);
                // Forces the invalidated strip to repaint now rather than on the next message loop
                // pass.
                this.Update();
            }
        }

        public System.Drawing.Color ProgressBarColor1{
            get{return BarColor1;}
            set{BarColor1 = value; this.Invalidate();}
        }

        public System.Drawing.Color ProgressBarColor2{
            get{return BarColor2;}
            set{BarColor2 = value; this.Invalidate();}
        }

        public System.Drawing.Color ProgressBarColor3{
            get{return BarColor3;}
            set{BarColor3 = value; this.Invalidate();}
        }

        private void Draw3DBorder(Graphics g)
        {
        }
    }
}
