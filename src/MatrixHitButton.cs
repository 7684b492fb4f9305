using System;

namespace Buttons
{
    /// <summary>
    /// Links a button to the shape that scored it; the sort order is set by CompareTo.
    /// </summary>
    class MatrixHitButton : IComparable
    {
        public ButtonItem button;
        public MatrixHitShape hitShape;

        public MatrixHitButton(ButtonItem button, MatrixHitShape hitShape)
        {
            this.button = button;
            this.hitShape = hitShape;
        }

        /// <summary>
        /// Sorts by hit type ascending, and within one type by startY then startX descending, so
        /// the lower and further-right shapes come first. Buttons of one shape are ordered the same
        /// way by their own Y and X, so only a button compared with itself gives 0.
        /// </summary>
        int IComparable.CompareTo(Object obj)
        {
            MatrixHitButton temp = (MatrixHitButton)obj;
            //if hit type is same compare xPos and yPos buttons
            if(this.hitShape.hitType == temp.hitShape.hitType)
                if(this.hitShape.startY == temp.hitShape.startY)
                    if(this.hitShape.startX == temp.hitShape.startX)//same shape: order by the buttons' own places
                        return this.button.Y == temp.button.Y ? temp.button.X.CompareTo(this.button.X) : temp.button.Y.CompareTo(this.button.Y);
                    else if(this.hitShape.startX > temp.hitShape.startX)//if xPos is grater they are situated downwards and rigthwards
                        return -1;
                    else
                        return 1;
                else
                    if(this.hitShape.startY > temp.hitShape.startY)//if yPos is grater they are situated downwards
                        return -1;
                    else
                        return 1;

            //else compare by hit type
            else
                if(this.hitShape.hitType < temp.hitShape.hitType)
                    return -1;
                else
                    return 1;
        }
    }
}
