/*
 * Records one hit shape on the board as public fields. A shape is either a span from start to end
 * coordinates or an origin with a button value, plus orientation and score fields that no
 * constructor sets.
 */
namespace Buttons
{
	public class MatrixHitShape
	{
		public HitType hitType;
	    public uint startX;
		public uint startY;
		public uint endX;
        public uint endY;
		public uint originX;
		public uint originY;
		public uint shape_score;
		public uint button_score;
		public ShapeOrientation orientation;
		public uint button_value;
		public uint scored_buttons;

		public MatrixHitShape(HitType _hitType, uint _startX, uint _startY, uint _endX, uint _endY)
		{
			hitType = _hitType;
			startX = _startX;
			startY = _startY;
			endX = _endX;
			endY = _endY;
		}

		/// <summary>
		/// Leaves the span fields at 0, just as the span constructor leaves the origin and button
		/// value at 0.
		/// </summary>
		public MatrixHitShape(HitType _hitType, uint _originX, uint _originY, uint _button_value)
		{
			hitType = _hitType;
			originX = _originX;
			originY = _originY;
			button_value = _button_value;
		}

		public MatrixHitShape()
		{
			hitType = HitType.Nothing;
			startX = 0;
			startY = 0;
			endX = 0;
			endY = 0;
			orientation = ShapeOrientation.None;
		}

	}
}
