/*
 * Draws a grid of colored button images from a Matrix onto a WinForms control, and animates what
 * happens when matched shapes are removed. The constructor subscribes to the matrix's switch,
 * selection and shape-hit events. Mouse presses are hit-tested against rectMatrix and passed to
 * matrix.SelectButton, and drawing is done by the handlers of those events. Every resize rebuilds
 * the cell rectangles and the per-value bitmaps together, with row 0 at the bottom of the client
 * area and rows rising upward. Shape-hit animations draw straight to the screen in timed loops on
 * the UI thread, pumping messages with Application.DoEvents while animation_in_progress blocks
 * input. The level-end flags set by OnLevelEnded change both painting and what the next click
 * does.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Threading;
using System.Drawing.Text;
using System.Windows.Forms;

namespace Buttons
{
	/// <summary>
	/// picture Box control for matrix
	/// </summary>
	internal class PictureBoxMatrix : Control
	{
		#region constants							

		/// <summary>
		/// Pen width of the selection outline. The outline rectangle is also shrunk by this amount
		/// so its right and bottom strokes stay inside the cell.
		/// </summary>
		private const int SEL_REC_WIDTH = 1;

		#endregion

		#region public members

		/// <summary>
		/// Owner that receives SubmitGame after a level has ended. It must be assigned before a
		/// click arrives in either end state, because the click handler uses it without a check.
		/// </summary>
		public Buttons form;

		#endregion

		#region private members

		private Matrix matrix;
		/// <summary>
		/// Edge length in pixels of one square cell. The 10x10 start value only sizes the bitmaps
		/// built in the constructor until the first layout replaces it.
		/// </summary>
		private Size cellSize = new Size(10,10);
        /// <summary>
        /// One pre-scaled image per button value, indexed by the ButtonItem.Buttons value cast to
        /// int, so ButtonValue must stay within 0..15. SetBitmaps regenerates these whenever
        /// cellSize changes.
        /// </summary>
        private Bitmap[] bmpButtons = new Bitmap[16];
		/// <summary>
		/// Screen rectangle of each cell, indexed [column, row]. PrepareLevel reallocates it and
		/// picMatrixResize fills it.
		/// </summary>
		private Rectangle[,] rectMatrix;
		/// <summary>
		/// Bottom-left corner of the grid in client coordinates; rows are laid out upward from
		/// here.
		/// </summary>
		private Point picBoxOrigin = new Point();
		/// <summary>
		/// Set through SetPause. While true, OnPaint shows only the pause screen and clicks select
		/// nothing.
		/// </summary>
		private bool pause;
		/// <summary>
		/// Set by OnLevelEnded or SetLevelEnded. While true, clicks no longer select buttons.
		/// </summary>
		private bool level_ended;
		/// <summary>
		/// Set when the level ends with OutOfCombinations. Paint then adds a message, and the next
		/// click submits that result.
		/// </summary>
		private bool out_of_combinations;
		/// <summary>
		/// Set when the level ends with TimeExpired. Paint then outlines a still-possible
		/// combination, and the next click submits TimeExpired.
		/// </summary>
		private bool unsubmitted;
		/// <summary>
		/// True while OnShapeHit runs an animation, so presses dispatched by Application.DoEvents
		/// during the animation are ignored.
		/// </summary>
		private bool animation_in_progress;
		/// <summary>
		/// Milliseconds per cell of fall. Animation durations are this value times the number of
		/// cells dropped, e.g. 3 cells take 600 ms.
		/// </summary>
		private uint drop_speed = 200;
		/// <summary>
		/// Font for the score labels drawn by DrawScore; SetScoreFont disposes it and replaces it
		/// on every shape hit.
		/// </summary>
		private Font scoreFont = new Font(FontFamily.GenericSerif, 16, FontStyle.Regular);	
		private Size scoreSize = new Size();

		#endregion

		/// <summary>
		/// Subscribes to the matrix events before building bitmaps and laying out, so every later
		/// switch, selection or hit is drawn. The layout done through PrepareLevel only takes
		/// effect if the matrix already reports IsSet.
		/// </summary>
		public PictureBoxMatrix( Matrix matrix) 			
		{
			this.matrix = matrix;
			
			matrix.SwitchButtonsEvent += new MatrixSwitchButtonsDelegate(this.OnSwitchButtons);
			matrix.ItemsSelected += new MatrixItemsSelectedDelegate(this.OnDrawSelection);
			matrix.ShapeHit += new MatrixShapeHitDelegate(this.OnShapeHit);
			
			Resize += new EventHandler(this.picMatrixResize);
			MouseDown += new MouseEventHandler(this.picMatrixOnMouseClick);

			SetBitmaps();
			PrepareLevel();
		}

		/// <summary>
		/// Disposes any previous bitmaps before replacing them, because this runs again on every
		/// resize. Each color fills the array slot of its enum value.
		/// </summary>
		private void SetBitmaps()
		{
			foreach (Bitmap bmpOld in bmpButtons)
				if (bmpOld != null)
					bmpOld.Dispose();
			bmpButtons[(int)ButtonItem.Buttons.Magenta] = GetBitmap(Color.Magenta ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Yellow] = GetBitmap( Color.Yellow,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Red] = GetBitmap(Color.Red ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Cyan] = GetBitmap(Color.Cyan ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Blue] = GetBitmap( Color.Blue,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Green] = GetBitmap(Color.Green ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Snow] = GetBitmap(Color.Snow ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Aquamarine] = GetBitmap(Color.Aquamarine ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Brown] = GetBitmap( Color.Brown,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Pink] = GetBitmap(Color.Pink ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Gray] = GetBitmap(Color.Gray ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Orange] = GetBitmap(Color.Orange ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.GreenYellow] = GetBitmap( Color.GreenYellow,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.DarkSlateBlue] = GetBitmap(Color.DarkSlateBlue ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Firebrick] = GetBitmap(Color.Firebrick ,cellSize);
			bmpButtons[(int)ButtonItem.Buttons.Olive] = GetBitmap(Color.Olive ,cellSize);		
		}

		/// <summary>
		/// Clears both end-of-level overlays, sizes rectMatrix to the current Columns x Rows and
		/// lays it out. level_ended is left unchanged here. The method returns true in every case.
		/// </summary>
		public bool PrepareLevel()
		{
			out_of_combinations = false;
			unsubmitted = false;

			rectMatrix = new Rectangle[matrix.Columns , matrix.Rows];

			picMatrixResize(this, null);

			return true;
		}
		
		/// <summary>
		/// Setter for the owner; OnPaint and the click handler read the flag.
		/// </summary>
		public void SetPause( bool _pause)
		{
			pause = _pause;
		}
		/// <summary>
		/// Apart from OnLevelEnded, this is the only way to change level_ended; PrepareLevel does
		/// not reset it.
		/// </summary>
		public void SetLevelEnded( bool _level_ended)
		{
			level_ended = _level_ended;
		}

		#region event handlers
		/// <summary>
		/// The end-state checks come before the pause/level/animation guard. Otherwise level_ended,
		/// which is also set at that point, would swallow the click that submits the result.
		/// </summary>
		private void picMatrixOnMouseClick(object sender, MouseEventArgs e)
		{
			if (unsubmitted)
			{
				form.SubmitGame(LevelEndedEventArgs.LevelResult.TimeExpired);
				return;
			}
			if (out_of_combinations)
			{
				form.SubmitGame(LevelEndedEventArgs.LevelResult.OutOfCombinations);
				return;
			}
			
			if (pause || level_ended || animation_in_progress)
				return;
			
			// Hit test over every cell. The bounds are inclusive, so a press exactly on an edge
			// shared by two cells selects the one visited first: the lower column, or the lower
			// row, which is the one below the line on screen.
			for (uint Y = 0; Y < matrix.Rows; Y++)
			{
				for (uint X = 0; X < matrix.Columns; X++)
				{
					ButtonItem button = matrix.GetButtonItem(  X,Y);

					Point point = new Point(rectMatrix[X,Y].Left,rectMatrix[X,Y].Top);
					if (
						(e.X >= point.X && e.X <= point.X + cellSize.Width ) &&
						(e.Y >= point.Y && e.Y <= point.Y + cellSize.Height ) )
					{
						// Only the first matching cell is passed on. This handler draws nothing
						// itself; any redraw comes from the matrix events subscribed in the
						// constructor.
						matrix.SelectButton( X,Y);
						return ;
					}
				}
			}
		}
		/// <summary>
		/// Redraws only the two swapped cells, each with the value its ButtonItem now holds, on a
		/// temporary Graphics instead of through a full repaint.
		/// </summary>
		private void OnSwitchButtons(object sender, MatrixSwitchButtonsEventArgs e)
		{
			GameSoundPlayer.Play(GameSoundPlayer.Sounds.Swap);
			
			ButtonItem first = e.first;
			ButtonItem second = e.second;

			Graphics g = this.CreateGraphics();

			// draw the switched buttons
			g.DrawImage( GetBitmap(first.ButtonValue),rectMatrix[first.X, first.Y].Left,rectMatrix[first.X, first.Y].Top);
			// Each swapped cell is painted with its full image, which also covers any selection
			// outline inside it.
			g.DrawImage( GetBitmap(second.ButtonValue),rectMatrix[second.X, second.Y].Left,rectMatrix[second.X, second.Y].Top);

			//unselect
			first.Selected = false;
			// Clearing both flags keeps a later OnPaint from drawing the outlines back.
			second.Selected = false;

			g.Dispose();
		}
		/// <summary>
		/// Redraws the single cell whose selection changed instead of repainting the grid.
		/// </summary>
		private void  OnDrawSelection(object sender, MatrixItemsSelectedEventArgs e)
		{
			DrawSelection(e.button);
		}
		#endregion

		#region drawing utils
		/// <summary>
		/// Draws a selected cell's outline, or repaints an unselected cell's image to erase an
		/// earlier outline. It creates its own Graphics, so it draws on screen even when called
		/// from OnPaint.
		/// </summary>
		private void DrawSelection( ButtonItem button)
		{		
			bool selected = button.Selected;
			Graphics g = CreateGraphics();
			if (g == null)
				return;

			Rectangle rect = rectMatrix[button.X,button.Y];
			if (selected)
			{
				// Subtracting SEL_REC_WIDTH keeps the strokes inside the cell. A 40-pixel cell
				// gets a 39x39 rectangle whose strokes cover pixels 0..39.
				g.DrawRectangle(new Pen(Color.GreenYellow, SEL_REC_WIDTH), rect.Left, rect.Top, rect.Width-SEL_REC_WIDTH, rect.Height-SEL_REC_WIDTH);
				g.Dispose();
				return;
			}
			g.DrawImage(GetBitmap(button.ButtonValue), rectMatrix[button.X,button.Y].Left,rectMatrix[button.X,button.Y].Top);
			g.Dispose();
		}
				
		/// <summary>
		/// Fills the whole client area black and centers the lime text, replacing the grid while
		/// paused.
		/// </summary>
		private void DrawPause(Graphics g)
		{			
			StringFormat format = new StringFormat ();
			
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;

			// fill whole rect with black
			g.FillRectangle(new SolidBrush(Color.Black), this.ClientRectangle);
			
			Font fontPause = new Font(FontFamily.GenericSansSerif ,14, FontStyle.Bold);
			Brush brushPause = new SolidBrush(Color.Lime);
			g.DrawString("PAUSED...", fontPause, brushPause,this.ClientRectangle, format);
			brushPause.Dispose();
			fontPause.Dispose();
		}

		/// <summary>
		/// Returns bitmap for button value
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		private Bitmap GetBitmap(uint value)
		{
			// Indexes the cached images directly; a value outside 0..15 throws
			// IndexOutOfRangeException.
			return bmpButtons[value];
		}

		/// <summary>
		/// Recomputes the layout. Until the matrix IsSet it returns at once, leaving rectMatrix and
		/// the bitmaps as they were.
		/// </summary>
		private void picMatrixResize(object sender, EventArgs e)
		{
			if (!matrix.IsSet)
				return;

			//calculate cell size
			long size;

			// Square cells are sized by the tighter dimension. A 400x250 client with 8 columns and
			// 6 rows gives 50 and 41, so cells are 41 pixels.
			long widthBased = this.ClientSize.Width/matrix.Columns;
			long heightBased =  this.ClientSize.Height/matrix.Rows;
            
			size = widthBased < heightBased ? widthBased : heightBased;
			// Clamped to 1, so a client area smaller than the grid still yields nonzero bitmaps
			// and rectangles.
			size = size > 0 ? size : 1;

			cellSize = new Size( (int)size,(int)size);
			//set score size
			scoreSize = new Size(cellSize.Width,cellSize.Height);

			picBoxOrigin.X = 0;
			// The origin sits on the bottom edge, so row i's top is Height - (i+1)*size. With
			// Height 250 and size 41, row 0 starts at y=209 and row 5 at y=4.
			picBoxOrigin.Y = ClientSize.Height;
			//set matrix
			for (uint i = 0; i < matrix.Rows; i++)
			{
				for (uint j = 0; j < matrix.Columns; j++)
				{
					// j is the column and i the row, stored as [column, row] like every other
					// rectMatrix access.
					Point point = new Point( (int)(picBoxOrigin.X + (long)j*cellSize.Width),(int)(picBoxOrigin.Y - (long)(i+1)*cellSize.Height));
					rectMatrix[j,i] = new Rectangle( point.X , point.Y, cellSize.Width , cellSize.Height);
				}
			}

			// Bitmaps are regenerated at the new cell size, and the whole control is queued for
			// repaint.
			SetBitmaps();
			Invalidate();
		}

		/// <summary>
		/// Builds a new bitmap of the given size by scaling the embedded ButtonsPics image that
		/// matches the color. SetBitmaps stores the result and disposes it on the next rebuild.
		/// </summary>
		private Bitmap GetBitmap( Color color , Size cellSize)
		{
			Bitmap bmpVal = new Bitmap( cellSize.Width, cellSize.Height);
			Graphics g = Graphics.FromImage(bmpVal);
			Bitmap bmpSource = new Bitmap( cellSize.Width, cellSize.Height);

			if (color == Color.Magenta)
				bmpSource = ButtonsPics.Magenta ;
			else if ( color == Color.Yellow)
				bmpSource = ButtonsPics.Yellow;
			else if (color == Color.Red)
				bmpSource = ButtonsPics.Red;
			else if (color == Color.Cyan)
				bmpSource = ButtonsPics.Cyan;
			else if (color == Color.Blue)
				bmpSource = ButtonsPics.Blue;
			else if (color == Color.Green)
				bmpSource = ButtonsPics.Green;
			else if (color == Color.Pink)
				bmpSource = ButtonsPics.Pink;
			else if (color == Color.Olive)
				bmpSource = ButtonsPics.Olive;
			else if (color == Color.Gray)
				bmpSource = ButtonsPics.Gray;
			else if (color == Color.GreenYellow)
				bmpSource = ButtonsPics.GreenYellow;
			else if (color == Color.Orange)
				bmpSource = ButtonsPics.Orange;
			else if (color == Color.Aquamarine)
				bmpSource = ButtonsPics.Aquamarine;
			else if (color == Color.DarkSlateBlue)
				bmpSource = ButtonsPics.DarkSlateBlue;
			else if (color == Color.Brown)
				bmpSource = ButtonsPics.Brown;
			else if (color == Color.Firebrick)
				bmpSource = ButtonsPics.Firebrick;
			else if (color == Color.Snow)
				bmpSource = ButtonsPics.Snow;

			// The source is the whole picture and the destination the whole cell, so a picture of
			// any size is stretched to fit the cell.
			g.DrawImage(bmpSource,new Rectangle(0,0,bmpVal.Width,bmpVal.Height),new Rectangle(0,0, bmpSource.Width, bmpSource.Height),GraphicsUnit.Pixel);
			g.Dispose();
			return bmpVal;
		}

		/// <summary>
		/// When paused, only the pause screen is drawn. Otherwise every cell is repainted from the
		/// model, then selections are outlined, then whichever end-of-level overlay is flagged is
		/// drawn on top.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			// if paused - draw pause
			if (pause)
			{
				DrawPause(e.Graphics);
				return;
			}
			Graphics g = e.Graphics;
			// fill whole rect with black
			g.FillRectangle(new SolidBrush(Color.Black), 0,0, this.ClientSize.Width, this.ClientSize.Height);

			uint X, Y ;
			// draw whole matrix 
			ButtonItem buttonItem;
			for (Y = 0; Y < matrix.Rows; Y++)
			{
				for (X = 0; X < matrix.Columns; X++)
				{
					// Cells are drawn from the model on each paint, so the next full repaint
					// replaces anything the animations drew directly.
					buttonItem = matrix.GetButtonItem(  X,Y);
					g.DrawImage(GetBitmap(buttonItem.ButtonValue),rectMatrix[X,Y].Left,rectMatrix[X,Y].Top);

					//draw selection
					if (buttonItem.Selected)
						DrawSelection(buttonItem);
				}
			}

			// The overlays come last so they sit above the cells.
			if (out_of_combinations)
			{
				DrawOutOfCombinations(g);
			}
			if (unsubmitted)
			{
				DrawPossibleCombination(g);
			}
		}

		/// <summary>
		/// Marks the level ended. For OutOfCombinations and TimeExpired it also sets the matching
		/// overlay flag, then calls Invalidate and Update, which repaints synchronously before
		/// returning. Any other result only sets level_ended.
		/// </summary>
		public void OnLevelEnded(Object source, LevelEndedEventArgs e)
		{
			level_ended = true;

			switch (e.result)
			{
				case LevelEndedEventArgs.LevelResult.OutOfCombinations:
					out_of_combinations = true;
					Invalidate();
					Update();
				break;

				case LevelEndedEventArgs.LevelResult.TimeExpired:
					unsubmitted = true;
					Invalidate();
					Update();
				break;
			}
		}

		/// <summary>
		/// Centered white message drawn after the cells, so it stays on top.
		/// </summary>
		private void DrawOutOfCombinations( Graphics g)
		{
			Font font = new Font(FontFamily.GenericSansSerif ,12, FontStyle.Regular);
			Brush brush = new SolidBrush(Color.White);
			Rectangle rect= this.ClientRectangle;
			StringFormat format = new StringFormat ();
			
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;

			g.DrawString("NO MORE COMBINATIONS", font, brush ,rect, format);
			brush.Dispose();
			font.Dispose();
		}

		private void DrawPossibleCombination( Graphics g)
		{
			// Outlines are drawn only if the list is non-empty and its first entry is a
			// ButtonItem; the foreach then casts every entry to ButtonItem.
			ArrayList matchList = matrix.GetPossibleCombination();
			if ( matchList.Count > 0 && matchList[0] is ButtonItem)
			{
				foreach (ButtonItem button in matchList)
				{
					Rectangle rect = rectMatrix[button.X,button.Y];;
					g.DrawRectangle(new Pen(Color.GreenYellow, SEL_REC_WIDTH), rect.Left, rect.Top, rect.Width-SEL_REC_WIDTH, rect.Height-SEL_REC_WIDTH);
				}
			}
		}

		/// <summary>
		/// Plays the hit sound, picks an animation by hit type and keeps animation_in_progress set
		/// for its whole run. Each animation method returns only after its last frame.
		/// </summary>
		private void OnShapeHit(object sender, MatrixShapeHitEventArgs e)
		{
			GameSoundPlayer.Play(GameSoundPlayer.Sounds.ShapeHit);
			animation_in_progress = true;
			
			MatrixHitShape shape = e.shape;

			Graphics g = CreateGraphics();
			// Installs the score font before any animation draws labels with it.
			SetScoreFont(g,e.shape.button_score);
			g.Dispose();
		
			//update matrix data
			switch (shape.hitType)
			{
				case HitType.ThreeInRow:
				case HitType.ThreeInColumn:
				case HitType.FourInRow:
				case HitType.FourInColumn:
				case HitType.FiveInRow:
				case HitType.FiveInColumn:
				{
					DrawRectangleDrop( shape.startX, shape.endX, shape.startY, shape.endY,e.shape.button_score, e);
					break;
				}

				case HitType.Cross3:
				{
					DrawCross3Drop(shape.startX, shape.endX, shape.startY, shape.endY, e.shape.button_score, e);
					break;
				}

				case HitType.Angle3:
				{
					DrawAngle3Drop( shape.startX, shape.endX, shape.startY, shape.endY,e.shape.button_score, e);
					break;
				}
				case HitType.Bomb:
				{
					DrawBombDrop(e);
					break;
				}
				default:
				{
					// Other hit types get no animation. Update flushes pending paint, then
					// Invalidate queues a full repaint for the next pass of the message loop.
					this.Update();
					this.Invalidate();
					break;
				}
			}//switch

			animation_in_progress = false;
		}

		/// <summary>
		/// Animates a straight run of removed cells in one row or one column. The column strip
		/// above the run is rendered into an off-screen bitmap, and the run is blanked on screen
		/// and labeled with the score. The strip then slides down onto the hole over (run height x
		/// drop_speed) milliseconds.
		/// </summary>
		private void DrawRectangleDrop( uint startX , uint endX , uint startY , uint endY, uint score, MatrixShapeHitEventArgs e)
		{
			// Pumps pending messages before the long synchronous drawing; presses handled here are
			// ignored because animation_in_progress is set.
			Application.DoEvents();
			Bitmap bitmap;
			Graphics g;
			uint nWidth , nHeight, rows;
			bool bHorizontal = (startY == endY);

			nWidth = (uint)((endX - startX + 1)*cellSize.Width);
			// top line and dropped elements
			rows = matrix.Rows -(endY+1) + (endY-startY+1);
			nHeight = (uint)(rows*cellSize.Height);

			// create bitmap to double buffering
			bitmap = new Bitmap( (int)nWidth , (int)nHeight);
			g = Graphics.FromImage(bitmap);
			g.FillRectangle(new SolidBrush(Color.Black),0,0,(int)nWidth,(int)nHeight);
			Rectangle bitmapRect;
			//draw top line and dropped items
			int j;
			uint k;
			uint i = 0;
			uint endPosY = endY+1;
			// Bitmap row i, counted up from its bottom, holds matrix row endY+1+i. The top rows
			// therefore come from beyond matrix.Rows, so GetButtonItem must accept rows up to Rows
			// + (endY - startY).
			for (; i < rows ; i++)
			{			
				j = 0;
				for (k = startX; k <= endX; k++)
				{
					bitmapRect = new Rectangle(j*cellSize.Width,(int)((long)nHeight - (i+1)*(long)cellSize.Height),cellSize.Width,cellSize.Height);
					g.DrawImage(GetBitmap(matrix.GetButtonItem(k,endPosY).ButtonValue),bitmapRect.Left,bitmapRect.Top);
					j++;
				}
				endPosY++;//next line
			}
			Application.DoEvents();

			//done with drawing bitmap, now start drawing and animation actual hit rect
			Graphics drawGraphics = this.CreateGraphics();
			//Draw hole
			if (bHorizontal)//horizontal rect hit
			{
				// A horizontal hole starts at the run's first cell and spans its columns, one cell
				// high.
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[startX,startY].Left,rectMatrix[startX,startY].Top,(int)(endX-startX+1)*cellSize.Width,cellSize.Height);			
			}
			else //vertical rect hit
			{
				// A vertical hole is anchored at row endY, because higher rows sit nearer the top
				// of the screen, so the run's top-left corner belongs to endY.
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[startX,endY].Left,rectMatrix[startX,endY].Top,cellSize.Width,(int)(endY-startY+1)*cellSize.Height);			
			}
			//draw score
			uint x,y;
			if (bHorizontal)
			{
				for ( x = startX ; x <= endX;x++)
					DrawScore(drawGraphics, score , rectMatrix[x,startY]);
			}
			else
			{
				for (y = startY ;y <= endY;y++ )
					DrawScore(drawGraphics, score , rectMatrix[startX,y]);
			}
			Application.DoEvents();
		   // Keeps the blanked cells and their labels on screen for 250 ms, pumping messages
		   // before and after.
		   Thread.Sleep(250);			
			Application.DoEvents();

			//-------------- now - dropping --------------------

			int endRectHeight = (int)(endY-startY+1)*cellSize.Height;
			int dY;

			Rectangle endBitmapRect = new Rectangle(0,0,(int)nWidth,(int)nHeight);
			// startRect covers the screen from the top row down to just above the run. endRect is
			// the same height at the bottom of the bitmap, which holds those same rows, so the
			// first draw changes nothing visible.
			Rectangle startRect = new Rectangle(rectMatrix[startX,matrix.Rows-1].Left,
				rectMatrix[startX,matrix.Rows-1].Top,(int)(endX-startX+1)*cellSize.Width,(int)(matrix.Rows - endY-1)*cellSize.Height);			
			int startRectHeight = startRect.Height;
			Rectangle endRect = new Rectangle(0,endBitmapRect.Height - startRect.Height,startRect.Width,startRect.Height);

			//first step
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
			// start dropping
			uint duration = (endY - startY+1)*drop_speed;			
			// Frame loop. Both rectangles grow by dY, the screen one downward and the bitmap one
			// upward, so the strip appears shifted down by dY with new rows entering at the top.
			// dY rises linearly to the run height: a 3-cell vertical run with 40-pixel cells falls
			// 120 pixels in 600 ms.
			int start = System.Environment.TickCount;
			double time = 0;
			while (time < duration)
			{
				Application.DoEvents();
								
				dY = (int)(time/duration*endRectHeight);

				startRect.Height = startRectHeight + dY;
				endRect.Height = startRect.Height;
				endRect.Y = endBitmapRect.Height - endRect.Height;
				
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				// Elapsed milliseconds from Environment.TickCount; the loop ends on the first
				// check past duration.
				time = System.Environment.TickCount - start;
			}
			// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
			startRect.Height = (int)(matrix.Rows - startY)*cellSize.Height;
			endRect.Height = startRect.Height;
			endRect.Y = endBitmapRect.Height - endRect.Height;
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);

			g.Dispose();
			bitmap.Dispose();
			drawGraphics.Dispose();
		}

		/// <summary>
		/// Animates an L-shaped hit: a row arm at originY and a column arm at originX, inside
		/// startX..endX and startY..endY. The hard-coded offsets 0 and 2 and the three-step loops
		/// assume a shape three cells wide and three tall.
		/// </summary>
		private void DrawAngle3Drop( uint startX , uint endX , uint startY , uint endY, uint score, MatrixShapeHitEventArgs e)
		{
			Application.DoEvents();
			Bitmap bitmap;
			Graphics g;
			uint nWidth , nHeight, rows;
			
			nWidth = (uint)((endX - startX + 1)*cellSize.Width);
			// top line and dropped elements
			rows = matrix.Rows - startY + (endY-startY+1);
			nHeight = (uint)(rows*cellSize.Height);

			// create bitmap to double buffering
			bitmap = new Bitmap( (int)nWidth , (int)nHeight);
			g = Graphics.FromImage(bitmap);
			g.FillRectangle(new SolidBrush(Color.Black),0,0,(int)nWidth,(int)nHeight);
			Rectangle bitmapRect;

			//draw top line and dropped items
			int j;
			uint k;
			uint i = 0;
			uint endPosY = startY;
			for (; i < rows ; i++)
			{			
				j = 0;
				for (k = startX; k <= endX; k++)
				{
					bitmapRect = new Rectangle(j*cellSize.Width,(int)((long)nHeight - (i+1)*(long)cellSize.Height),cellSize.Width,cellSize.Height);
					g.DrawImage(GetBitmap(matrix.GetButtonItem(k,endPosY).ButtonValue),bitmapRect.Left,bitmapRect.Top);
					j++;
				}
				endPosY++;
			}
			
			//done with drawing bitmap, now start drawing and animation actual hit rect
			Graphics drawGraphics = this.CreateGraphics();
			//Draw hole
			for (uint x = startX ; x <= endX;x++)
			{
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[x,e.shape.originY].Left,rectMatrix[x,e.shape.originY].Top,cellSize.Width,cellSize.Height);			
				//draw score
				DrawScore(drawGraphics, score , rectMatrix[x,e.shape.originY]);
			}

			// The column arm also covers the origin cell, which the row arm already blanked, so
			// that cell is drawn twice with the same result.
			for (uint y = startY ;y <= endY;y++)
			{
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[e.shape.originX,y].Left,rectMatrix[e.shape.originX,y].Top,cellSize.Width,cellSize.Height);			
				//draw score
				DrawScore(drawGraphics, score , rectMatrix[e.shape.originX,y]);
			}

			//unvisible:
			int unvisibleY = e.shape.originY == startY ? 0 : 2;
			// The same hit cells are blanked and labeled inside the bitmap too, so slices copied
			// from it during the drop show labels instead of removed buttons. unvisibleY is 0 when
			// the row arm is the bottom of the shape and 2 when it is the top.
			Rectangle unvisibleRect;
			for( int vis = 0; vis <= 2; vis++)
			{
				unvisibleRect = new Rectangle((vis)*cellSize.Width, (int)nHeight - (unvisibleY+1)*cellSize.Height, cellSize.Width, cellSize.Height);
				g.FillRectangle( new SolidBrush(Color.Black), unvisibleRect);
				//draw score
				DrawScore(g, score , unvisibleRect);
			}

			// unvisibleX picks bitmap column 0 or 2 for the column arm in the same way; the later
			// column drops copy from that bitmap column.
			int unvisibleX = e.shape.originX == startX ? 0 : 2;
			Rectangle unvisibleRect2;
			for( int vis = 0; vis <= 2; vis++)
			{
				unvisibleRect2 = new Rectangle(unvisibleX*cellSize.Width, (int)nHeight - (vis+1)*cellSize.Height, cellSize.Width, cellSize.Height);
				g.FillRectangle( new SolidBrush(Color.Black), unvisibleRect2);

				//draw score
				DrawScore(g, score , unvisibleRect2);

			}		

			//-------------- now - dropping --------------------
			Application.DoEvents();
		   Thread.Sleep(250);
			Application.DoEvents();
			int dY ;

			Rectangle endBitmapRect = new Rectangle(0,0,(int)nWidth,(int)nHeight);
			Rectangle startRect;
			Rectangle endRect;
			int startRectHeight = 0;
			uint duration = 0;
			int beginTime = 0;
			//1)left top corner
			if ( e.shape.orientation == ShapeOrientation.TopLeft || e.shape.orientation == ShapeOrientation.TopRight)
			{
				// Top orientations: first the whole three-column strip above the shape slides down
				// one cell into the row arm. Then only the origin column slides down the remaining
				// two cells of the column arm. Bitmap Y = 3 cells is the top of the screen's top
				// row, because the bitmap extends three rows past it.
				startRect = new Rectangle(rectMatrix[startX,matrix.Rows-1].Left,
					rectMatrix[startX,matrix.Rows-1].Top,(int)(endX-startX+1)*cellSize.Width,(int)(matrix.Rows - endY-1)*cellSize.Height);			
				startRectHeight = startRect.Height;
				endRect = new Rectangle(0,3*cellSize.Height,startRect.Width,startRect.Height);

				//first step
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				int rectHeight = cellSize.Height;// take account that this is only 3*cellSize rect

				// start dropping
				duration = drop_speed;			
				beginTime = System.Environment.TickCount;
				double time = 0;
				while (time < duration)
				{
					Application.DoEvents();

					dY = (int)(time/duration*rectHeight);

					startRect.Height = startRectHeight + dY;
					endRect.Height = startRect.Height;
					endRect.Y = 3*cellSize.Height - dY;
					
					drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
					
					time = System.Environment.TickCount - beginTime;
				}
				// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
				startRect.Height = (int)(matrix.Rows - endY)*cellSize.Height;
				endRect.Height = startRect.Height;
				// The final source offset works out to (endY - startY) cells, i.e. two, one cell
				// above the starting three, matching the one-cell fall.
				endRect.Y = endBitmapRect.Height - 3*cellSize.Height - endRect.Height;
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				//2) right top corner

				startRect = new Rectangle(rectMatrix[e.shape.originX,matrix.Rows-1].Left,
					rectMatrix[e.shape.originX,matrix.Rows-1].Top,cellSize.Width,(int)(matrix.Rows - endY)*cellSize.Height);			
				startRectHeight = startRect.Height;
				// The second pass reads the unvisibleX column of the bitmap and moves twice as far
				// over twice the time. It ends with its source at Y 0, the top of the bitmap.
				endRect = new Rectangle(unvisibleX*cellSize.Width,2*cellSize.Height,startRect.Width,startRect.Height);
				rectHeight = 2*cellSize.Height;// take account that this is only 2*cellSize rect

				// start dropping
				duration = 2*drop_speed;			
				beginTime = System.Environment.TickCount;
				time = 0;
				while (time < duration)
				{
					Application.DoEvents();

					dY = (int)(time/duration*rectHeight);

					startRect.Height = startRectHeight + dY;
					endRect.Height = startRect.Height;
					endRect.Y = endBitmapRect.Height - 3*cellSize.Height - endRect.Height;
					
					drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
					
					time = System.Environment.TickCount - beginTime;
				}
				// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
				startRect.Height = (int)(matrix.Rows - startY)*cellSize.Height;
				endRect.Height = startRect.Height;
				endRect.Y = 0;
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
			}
			else if ( e.shape.orientation == ShapeOrientation.BottomLeft || e.shape.orientation == ShapeOrientation.BottomRight)
			{
				//3) right bottom corner
				startRect = new Rectangle(rectMatrix[e.shape.originX,matrix.Rows-1].Left,
					rectMatrix[e.shape.originX,matrix.Rows-1].Top,cellSize.Width,(int)(matrix.Rows - endY-1)*cellSize.Height);			
				// Bottom orientations reverse the order: the origin column first falls two cells
				// through the column arm, then the strip falls one cell into the row arm.
				startRectHeight = startRect.Height;
				endRect = new Rectangle(unvisibleX*cellSize.Width,3*cellSize.Height,startRect.Width,startRect.Height);
				int rectHeight = 2*cellSize.Height;// take account that this is only 2*cellSize rect
				
				// start dropping
				duration = 2*drop_speed;			
				beginTime = System.Environment.TickCount;
				double time = 0;
				while (time < duration)
				{
					Application.DoEvents();

					dY = (int)(time/duration*rectHeight);

					startRect.Height = startRectHeight + dY;
					endRect.Height = startRect.Height;
					endRect.Y = endBitmapRect.Height - 3*cellSize.Height - endRect.Height;
					
					drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
					
					time = System.Environment.TickCount - beginTime;
				}
				// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
				startRect.Height = ((int)(matrix.Rows - startY)-1)*cellSize.Height;
				endRect.Height = startRect.Height;
				endRect.Y = cellSize.Height;

				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				//4) left bottom corner
				
				// first move right-side to graphics
				Rectangle dropRect;
				Rectangle moveRect;
				// get part of copied graphics:
				dropRect = new Rectangle(unvisibleX*cellSize.Width,2*cellSize.Height,cellSize.Width,(int)nHeight-2*cellSize.Height);
				// moveRect is the column taken from the bitmap top, and dropRect is the same
				// column two cells lower.
				moveRect = new Rectangle(unvisibleX*cellSize.Width,0,cellSize.Width,(int)nHeight-2*cellSize.Height);
				// Before the strip pass, the bitmap's unvisibleX column is shifted down two cells,
				// so the strip copies that column as it already fell. The copy reads from a
				// snapshot so the move does not read pixels it has just overwritten.
				Bitmap newBitmap = new Bitmap(bitmap);

				// and move it:
				g.DrawImage(newBitmap,dropRect,moveRect,GraphicsUnit.Pixel);
				newBitmap.Dispose();
				// then draw 
				startRect = new Rectangle(rectMatrix[startX,matrix.Rows-1].Left,
					rectMatrix[startX,matrix.Rows-1].Top,(int)(endX-startX+1)*cellSize.Width,(int)(matrix.Rows - startY-1)*cellSize.Height);			
				startRectHeight = startRect.Height;
				endRect = new Rectangle(0,3*cellSize.Height,startRect.Width,startRect.Height);
				rectHeight = cellSize.Height;// take account that this is only 3*cellSize rect

				// start dropping
				duration = drop_speed;			
				beginTime = System.Environment.TickCount;
				time = 0;
				while (time < duration)
				{
					Application.DoEvents();

					dY = (int)(time/duration*rectHeight);

					startRect.Height = startRectHeight + dY;
					endRect.Height = startRect.Height;
					endRect.Y = 3*cellSize.Height - dY;
					
					drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
					
					time = System.Environment.TickCount - beginTime;
				}
				// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
				startRect.Height = (int)(matrix.Rows - startY)*cellSize.Height;
				endRect.Height = startRect.Height;
				endRect.Y = 2*cellSize.Height;
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
			}
			
			g.Dispose();
			bitmap.Dispose();
			drawGraphics.Dispose();
		}
		/// <summary>
		/// Animates a plus-shaped hit: a row arm at originY and a column arm at originX crossing at
		/// the origin. The shape is treated as three by three with the origin in the middle, since
		/// bitmap row 1 and column 1 are hard-coded. In three passes the middle column ends three
		/// cells lower and the side columns one cell lower.
		/// </summary>
		private void DrawCross3Drop( uint startX , uint endX , uint startY , uint endY, uint score, MatrixShapeHitEventArgs e)
		{
			Application.DoEvents();
			Bitmap bitmap;
			Graphics g;
			uint nWidth , nHeight, rows;
			
			nWidth = (uint)((endX - startX + 1)*cellSize.Width);
			// top line and dropped elements
			rows = matrix.Rows - startY + (endY-startY+1);
			nHeight = (uint)(rows*cellSize.Height);

			// create bitmap to double buffering
			bitmap = new Bitmap( (int)nWidth , (int)nHeight);
			g = Graphics.FromImage(bitmap);
			g.FillRectangle(new SolidBrush(Color.Black),0,0,(int)nWidth,(int)nHeight);
			Rectangle bitmapRect;

			//draw top line and dropped items
			int j;
			uint k;
			uint i = 0;
			uint endPosY = startY;
			for (; i < rows ; i++)
			{			
				j = 0;
				for (k = startX; k <= endX; k++)
				{
					bitmapRect = new Rectangle(j*cellSize.Width,(int)((long)nHeight - (i+1)*(long)cellSize.Height),cellSize.Width,cellSize.Height);
					g.DrawImage(GetBitmap(matrix.GetButtonItem(k,endPosY).ButtonValue),bitmapRect.Left,bitmapRect.Top);
					j++;
				}
				endPosY++;
			}
			
			//done with drawing bitmap, now start drawing and animation actual hit rect
			Graphics drawGraphics = this.CreateGraphics();
			//Draw hole
			for (uint x = startX ; x <= endX;x++)
			{
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[x,e.shape.originY].Left,rectMatrix[x,e.shape.originY].Top,cellSize.Width,cellSize.Height);			
				//draw score
				DrawScore(drawGraphics, score , rectMatrix[x,e.shape.originY]);

			}

			for (uint y = startY ;y <= endY;y++)
			{
				drawGraphics.FillRectangle( new SolidBrush(Color.Black),rectMatrix[e.shape.originX,y].Left,rectMatrix[e.shape.originX,y].Top,cellSize.Width,cellSize.Height);			
				//draw score
				DrawScore(drawGraphics, score , rectMatrix[e.shape.originX,y]);

			}
			
			//unvisible:
			Rectangle unvisibleRect;
			// Blanks the middle row and then the middle column inside the bitmap as well, so
			// copied slices show labels where the shape was.
			for( int vis = 0; vis <= 2; vis++)
			{
				unvisibleRect = new Rectangle(vis*cellSize.Width,(int)nHeight-(2)*cellSize.Height,cellSize.Width,cellSize.Height);
				g.FillRectangle( new SolidBrush(Color.Black),unvisibleRect);
				//draw score
				DrawScore(g, score, unvisibleRect);
			}
			Rectangle unvisibleRect2;
			for( int vis = 0; vis <= 2; vis++)
			{
				unvisibleRect2 = new Rectangle(1*cellSize.Width,(int)nHeight-(vis+1)*cellSize.Height,cellSize.Width,cellSize.Height);
				g.FillRectangle( new SolidBrush(Color.Black),unvisibleRect2);
				//draw score
				DrawScore(g, score , unvisibleRect2);
			}		

			//-------------- now - dropping --------------------
			Application.DoEvents();
		   Thread.Sleep(250);
			Application.DoEvents();
			int dY ;

			Rectangle endBitmapRect = new Rectangle(0,0,(int)nWidth,(int)nHeight);
			Rectangle startRect, endRect;
			
			int startRectHeight = 0;
			uint duration = 0;
			int beginTime = 0;
			int rectHeight = 0;
			//3) column
			startRect = new Rectangle(rectMatrix[e.shape.originX,matrix.Rows-1].Left,
				rectMatrix[e.shape.originX,matrix.Rows-1].Top,cellSize.Width,(int)(matrix.Rows - endY-1)*cellSize.Height);			
			// Pass one: the origin column above the shape falls one cell into the top arm cell.
			startRectHeight = startRect.Height;
			endRect = new Rectangle(1*cellSize.Width,endBitmapRect.Height-3*cellSize.Height-startRect.Height,startRect.Width,startRect.Height);
			rectHeight = 1*cellSize.Height;// take account that this is only cellSize rect

			// start dropping
			duration = drop_speed;			
			beginTime = System.Environment.TickCount;
			double time = 0;
			while (time < duration)
			{
				Application.DoEvents();

				dY = (int)(time/duration*rectHeight);

				startRect.Height = startRectHeight + dY;
				endRect.Height = startRect.Height;
				endRect.Y = endBitmapRect.Height- 3*cellSize.Height - endRect.Height;
				
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				time = System.Environment.TickCount - beginTime;
			}//while
			// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
			startRect.Height = (int)(matrix.Rows - endY)*cellSize.Height;
			endRect.Height = startRect.Height;
			endRect.Y = endBitmapRect.Height- 3*cellSize.Height - endRect.Height;
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
			//1) vertical top
			
			// first move right-side to graphics
			Rectangle dropRect;
			Rectangle moveRect;
			// get part of copied graphics:
			dropRect = new Rectangle(cellSize.Width,cellSize.Height,cellSize.Width,(int)nHeight-cellSize.Height);
			moveRect = new Rectangle(cellSize.Width,0,cellSize.Width,(int)nHeight-cellSize.Height);
			// Pass two: the bitmap's middle column is first shifted down one cell from a snapshot.
			// Then the whole three-column strip falls one cell into the row arm, carrying the
			// already lowered middle column.
			Bitmap newBitmap = new Bitmap(bitmap);

			// and move it:
			g.DrawImage(newBitmap,dropRect,moveRect,GraphicsUnit.Pixel);
			newBitmap.Dispose();
			// then draw 			
			startRect = new Rectangle(rectMatrix[startX,matrix.Rows-1].Left,
				rectMatrix[startX,matrix.Rows-1].Top,(int)(endX-startX+1)*cellSize.Width,(int)(matrix.Rows - endY)*cellSize.Height);			
			startRectHeight = startRect.Height;
			endRect = new Rectangle(0,3*cellSize.Height,startRect.Width,startRect.Height);
			//first step
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
			rectHeight = 1*cellSize.Height;// take account that this is only cellSize rect

			// start dropping
			duration = drop_speed;			
			beginTime = System.Environment.TickCount;
			time = 0;
			while (time < duration)
			{
				Application.DoEvents();

				dY = (int)(time/duration*rectHeight);

				startRect.Height = startRectHeight + dY;
				endRect.Height = startRect.Height;
				endRect.Y = 3*cellSize.Height - dY;
				
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				time = System.Environment.TickCount - beginTime;
			}//while
			// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
			startRect.Height = (int)(matrix.Rows - startY-1)*cellSize.Height;
			endRect.Height = startRect.Height;
			endRect.Y = 2*cellSize.Height;
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);

			
			//2) vertical bottom
			startRect = new Rectangle(rectMatrix[e.shape.originX,matrix.Rows-1].Left,
				rectMatrix[e.shape.originX,matrix.Rows-1].Top,cellSize.Width,(int)(matrix.Rows - startY-1)*cellSize.Height);			
			// Pass three: the origin column falls one more cell into the bottom arm cell, ending
			// with its source one cell below the bitmap top.
			startRectHeight = startRect.Height;
			endRect = new Rectangle(1*cellSize.Width,endBitmapRect.Height-cellSize.Height-startRect.Height,startRect.Width,startRect.Height);
			rectHeight = 1*cellSize.Height;// take account that this is only cellSize rect

			// start dropping
			duration = drop_speed;			
			beginTime = System.Environment.TickCount;
			time = 0;
			while (time < duration)
			{
				Application.DoEvents();

				dY = (int)(time/duration*rectHeight);

				startRect.Height = startRectHeight + dY;
				endRect.Height = startRect.Height;
				endRect.Y = 2*cellSize.Height - dY;
				
				drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
				
				time = System.Environment.TickCount - beginTime;
			}//while
			// last step was some time skipped and whole matrix wasn't dropped - dropping remaining
			startRect.Height = (int)(matrix.Rows - startY)*cellSize.Height;
			endRect.Height = startRect.Height;
			endRect.Y = 1*cellSize.Height;
			drawGraphics.DrawImage(bitmap,startRect,endRect,GraphicsUnit.Pixel);
		
			g.Dispose();
			bitmap.Dispose();
			drawGraphics.Dispose();
		}
		/// <summary>
		/// Animates removal of every visible button whose value equals the shape's button_value.
		/// Each removed cell shows a score label, and every other button in its column falls by the
		/// number of removed cells below it. This includes rows above the screen, up to RowsTotal.
		/// </summary>
		private void DrawBombDrop( MatrixShapeHitEventArgs e)
		{
			Application.DoEvents();
			Bitmap bitmap;
			Graphics g;
			uint nWidth , nHeight;
			
			uint maxHeight = 0;
			uint columnValue = e.shape.button_value;
			Rectangle srcRect = new Rectangle(0,0,cellSize.Width,cellSize.Height);
			
			Graphics drawGraphics = this.CreateGraphics();

			// rows and columns
			nWidth = matrix.Columns*(uint)cellSize.Width;
			nHeight = matrix.Rows*(uint)cellSize.Height;
			// Places the whole-grid bitmap so its bottom meets the client bottom, matching the
			// rectMatrix layout.
			Point point = new Point(0,this.ClientSize.Height - (int)nHeight);
			
			//create bitmaps
			bitmap = new Bitmap( (int)nWidth , (int)nHeight);
			g = Graphics.FromImage(bitmap);
            g.FillRectangle(new SolidBrush(Color.Black),0,0,(int)nWidth,(int)nHeight);
			
			// initialize data
			Rectangle startRect;
			uint x , y;
			// One DropButton per cell for all RowsTotal rows of every column. Rows at or above
			// Rows start above the bitmap, at negative Y, and fall into view.
			DropButton[,] _dropButton = new DropButton[matrix.Columns, matrix.RowsTotal];

			for ( x = 0; x < matrix.Columns; x++)
			{
				// lenScore counts the removed cells met so far in this column, from the bottom up.
				// maxHeight keeps the largest such count over all columns and sets the overall
				// duration.
				uint lenScore = 0;
				for ( y = 0; y < matrix.RowsTotal; y++)			
				{
					_dropButton[x,y] = new DropButton();
					startRect = new Rectangle(
						(int)x*cellSize.Width,
						(int)((long)nHeight - ((long)y+1)*cellSize.Height),
						cellSize.Width,
						cellSize.Height
						);
					
					//set start rects
					_dropButton[x,y].Startrect = startRect;					
					//if is matrix element and is score remember it and its rect
					//this is end rect too
					if ( y < matrix.Rows && matrix.GetButtonItem(x,y).ButtonValue == columnValue)
					{						
						lenScore++;
						//take scores from matrix
						if (y < matrix.Rows && lenScore > maxHeight)
							maxHeight = lenScore;

						_dropButton[x,y].IsScore = true;
						_dropButton[x,y].EndRect = startRect;
						//and leave it
					}
					//if is not score then it's drop
					else
					{
						//for non scores calculate number of fallen elements above them
						uint aboveScores = lenScore;
						// aboveScores is the number of removed cells below this one in its column,
						// and is how many cells it falls. Bottom up A B A C with A removed: B
						// falls 1 cell to row 0 over 200 ms, C falls 2 cells to row 1 over 400 ms,
						// and maxHeight becomes 2.
						_dropButton[x,y].IsScore = false;

						Rectangle endRect = new Rectangle(
							(int)x*cellSize.Width,
							(int)((long)nHeight - ((long)y+1-aboveScores)*cellSize.Height),
							cellSize.Width,
							cellSize.Height
							);
						_dropButton[x,y].EndRect = endRect;
						// An end rectangle above the bitmap top means the button never reaches the
						// screen, so the final frame skips it.
						if (endRect.Y < 0)
							_dropButton[x,y].IsDropped = true;
						

						//also calculate duration time
						_dropButton[x,y].SetDurations( 0,this.drop_speed*lenScore);
					}//else
				}//for
			}//for

			//ok - data is ready , now start updating and dropping

			// get rid of scores
			for ( x = 0; x < matrix.Columns; x++)
			{
				// Initial frame: labels on the removed cells and every visible remaining button in
				// place, shown for 250 ms.
				for ( y = 0; y < matrix.Rows; y++)			
				{
					if (_dropButton[x,y].IsScore)
						DrawScore(g, e.shape.button_score, _dropButton[x,y].GetRect(0));
					else
						g.DrawImage( GetBitmap(matrix.GetButtonItem(x,y).ButtonValue),_dropButton[x,y].Startrect,srcRect,GraphicsUnit.Pixel);
				}
			}
			
			drawGraphics.DrawImage(bitmap,point.X,point.Y);			
			Application.DoEvents();
		   Thread.Sleep(250);						  
			Application.DoEvents();

			//---------------------------DROPPING-------------------------

			Bitmap bitmapWithOnlyScores = new Bitmap( (int)nWidth , (int)nHeight);
			// Background of black plus the score labels only. It is drawn first in each frame, so
			// moving buttons leave no trails.
			Graphics gOnlyScores = Graphics.FromImage(bitmapWithOnlyScores);
			
			// draw scores
			gOnlyScores.FillRectangle(new SolidBrush(Color.Black),0,0,(int)nWidth,(int)nHeight);
			for ( x = 0; x < matrix.Columns; x++)
			{
				for ( y = 0; y < matrix.Rows; y++)			
				{
					if (_dropButton[x,y].IsScore)
						DrawScore(gOnlyScores, e.shape.button_score , _dropButton[x,y].GetRect(0));
				}
			}

			// dropping
			uint duration = maxHeight*drop_speed;			
			// The loop runs for the longest fall, maxHeight x drop_speed. In each frame every
			// non-removed button is drawn at the rectangle its DropButton's GetRect reports for
			// the elapsed time.
			int beginTime = System.Environment.TickCount;
			double time = 0;

			while (time < duration)
			{
				Application.DoEvents();
				// first draw scores
				g.DrawImage(bitmapWithOnlyScores,0,0);
				// then draw  other buttons 
				for ( x = 0; x < matrix.Columns; x++)
				{
					for ( y = 0; y < matrix.RowsTotal; y++)			
					{
						//not score and drop them
						if (!_dropButton[x,y].IsScore)
						{
							g.DrawImage( GetBitmap(matrix.GetButtonItem(x,y).ButtonValue),_dropButton[x,y].GetRect(time),srcRect,GraphicsUnit.Pixel);
						}
					}
				}//for
				
				drawGraphics.DrawImage(bitmap,point.X,point.Y);
				
				//calculate current time
				time = System.Environment.TickCount - beginTime;
			}//while

			// then draw all remaining buttons at their end positions
			for ( x = 0; x < matrix.Columns; x++)
			{
				// The loop's last frame came before duration was reached, so a final frame draws
				// every remaining on-screen button at its end rectangle.
				for ( y = 0; y < matrix.RowsTotal; y++)			
				{
					//not score and not dropped from screen
					if (!_dropButton[x,y].IsScore && !_dropButton[x,y].IsDropped)
					{
						g.DrawImage( GetBitmap(matrix.GetButtonItem(x,y).ButtonValue),_dropButton[x,y].EndRect,srcRect,GraphicsUnit.Pixel);
					}
				}
			}//for
			
			drawGraphics.DrawImage(bitmap,point.X,point.Y);

			gOnlyScores.Dispose();
			bitmapWithOnlyScores.Dispose();
			g.Dispose();
			bitmap.Dispose();
			drawGraphics.Dispose();
		}
		
		/// <summary>
		/// Replaces scoreFont with a 7-point sans-serif font and disposes the old one. The returned
		/// font is the same object now held in scoreFont.
		/// </summary>
		private Font SetScoreFont( Graphics g, uint score)
		{
			float size = 7;
			Font newFont = new Font(FontFamily.GenericSansSerif,size,FontStyle.Regular);
			scoreFont.Dispose();
			scoreFont = newFont;
			return newFont;
		}
		/// <summary>
		/// Centers the score text in lime inside the given cell rectangle, using the current
		/// scoreFont.
		/// </summary>
		private void DrawScore(Graphics g, uint score, Rectangle rect)
		{
			StringFormat format = new StringFormat ();
			
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;
			g.DrawString(score.ToString(),scoreFont, new SolidBrush(Color.Lime),rect, format);
		}
		
		#endregion 
	}
}
