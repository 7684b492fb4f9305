/*
 * Moves a button rectangle vertically from a start position to an end position over a time window
 * given in the same units as the elapsed time passed to GetRect. Only Y is interpolated, so X and
 * size come from the start rectangle.
 */
using System.Drawing;

namespace Buttons
{   
    public class DropButton
    {
        private Rectangle start_rect = new Rectangle();
        private Rectangle end_rect = new Rectangle();
        private Rectangle curr_rect = new Rectangle();

        private uint start_dur;
        private uint end_dur;
        private bool is_dropped;
        private bool is_score;

        public void SetDurations(uint _start_dur, uint _end_dur)
        {
            start_dur = _start_dur;
            end_dur = _end_dur;
        }

        /// <summary>
        /// Before start_dur the rectangle stays at the start and from end_dur on it sits at the
        /// end; scoring buttons never move. With start_dur 100, end_dur 300, start Y 0 and end Y
        /// 40, time 200 gives Y 20.
        /// </summary>
        public Rectangle GetRect(double _current_dur)
        {
            if(IsScore)
                curr_rect = start_rect;
            else
            if(_current_dur < start_dur)
                curr_rect = start_rect;
            else
            if(_current_dur >= end_dur){
                curr_rect = end_rect;
                is_dropped = true;
            }
            else{
                curr_rect.Y = start_rect.Y + (int)((_current_dur - start_dur)/(end_dur - start_dur)*(end_rect.Y - start_rect.Y));
                // Snaps to the end and marks the drop finished if rounding reaches or passes the
                // target Y.
                if(curr_rect.Y >= end_rect.Y){//above target
                    curr_rect.Y = end_rect.Y;
                    is_dropped = true;
                }
            }
            
            return curr_rect;
        }

        public Rectangle Startrect
        {
            get{return start_rect;}
            // Also resets the current rectangle, so X and size for later frames come from the
            // start rectangle.
            set{start_rect = value; curr_rect = value;}
        }
            
        public Rectangle EndRect
        {
            get{return end_rect;}
            set{end_rect = value;}
        }

        public bool IsDropped
        {
            get{return is_dropped;}
            set{is_dropped = value;}
        }

        public bool IsScore
        {
            get{return is_score;}
            set{is_score = value;}

        }
    }
}
