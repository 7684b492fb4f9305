/*
 * Runs the match-three board: a grid of button values, the player's selections, the swaps they
 * trigger, and the matched shapes that are scored and then collapsed. A selection enters through
 * SelectButton and goes to ParseNewSelection, which uses any activated weapon or swaps two
 * adjacent buttons. Each swap that forms a shape adds an entry to hitButtons. ParseHit then drains
 * hitButtons: it awards weapons, scores through the level, raises ShapeHit, drops new values into
 * the grid with UpdateMatrix and rechecks the rows it touched. Listeners follow every change
 * through the five events. SetNewMatrix must run before any other grid call, because it sets the
 * size and allocates the grid.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Diagnostics;
using Microsoft.WindowsCE.Forms;

namespace Buttons
{
	/// <summary>
	/// Carries a matched shape together with the level it was scored in, for ShapeHit listeners.
	/// </summary>
	public class MatrixShapeHitEventArgs : EventArgs
	{		
		public MatrixHitShape shape;
		public ButtonsGameLevel level;
		public MatrixShapeHitEventArgs(MatrixHitShape shape, ButtonsGameLevel level)
		{
			this.shape = shape;
			this.level = level;
		}
	}

	/// <summary>
	/// Carries the single button whose Selected flag just changed, on either selection or
	/// deselection.
	/// </summary>
	public class MatrixItemsSelectedEventArgs : EventArgs
	{		
		public ButtonItem button;			
		public MatrixItemsSelectedEventArgs(ButtonItem button)
		{
			this.button = button;			
		}
	}

	/// <summary>
	/// Names the weapon kind that was added to or deleted from the weapons list.
	/// </summary>
	public class MatrixWeaponEventArgs : EventArgs
	{
		public WeaponType weapon_type;
		public MatrixWeaponEventArgs(WeaponType _weapon_type)
		{
			weapon_type = _weapon_type;
		}
	}

	public class MatrixOutOfCombinationsEventArgs : EventArgs
	{
		public MatrixOutOfCombinationsEventArgs()
		{
		}
	}

	/// <summary>
	/// Grid cells are indexed [column, row]. Row 0 is the bottom, and Rows is the visible height.
	/// Rows Rows to RowsTotal-1 are a hidden buffer: collapses copy values down out of it, and new
	/// random values enter at its top.
	/// </summary>
	public class Matrix
	{
		private ButtonsGameLevel level;

		private uint rows;
		/// <summary>
		/// Always rows * 2 once SetNewMatrix has run. The upper half is the refill buffer.
		/// </summary>
		private uint rowsTotal;
		private uint columns;		
		/// <summary>
		/// Number of distinct button values. Values are drawn from 0 to types_count-1.
		/// </summary>
		private uint types_count;

		private ButtonItem[,] ButtonItems;
		
		public List<ButtonsWeapon> weapons = new List<ButtonsWeapon>();
		/// <summary>
		/// Buttons in the order they were selected. ParseNewSelection treats the last entry as the
		/// newest selection.
		/// </summary>
		private ArrayList selectedButtons = new ArrayList(5);
		/// <summary>
		/// Keys are MatrixHitButton objects and values are the ButtonItem they were found at.
		/// ParseHit drains from the end of the key order, and adding a key that is already present
		/// throws.
		/// </summary>
		private SortedList hitButtons = new SortedList();

		private bool is_set = false;
			
		/// <summary>
		/// Each event below adds and removes its handler under lock(this), so concurrent
		/// subscribers do not lose updates to the delegate field.
		/// </summary>
		private MatrixSwitchButtonsDelegate switchButtonsEvent;
		private MatrixItemsSelectedDelegate itemsSelected;
		private MatrixShapeHitDelegate shapeHit;
		private MatrixWeaponAddedDelegate weaponAdded;
		private MatrixWeaponDeletedDelegate weaponDeleted;

		public ButtonsLog log;

		

		public event MatrixSwitchButtonsDelegate SwitchButtonsEvent
		{
			add{
				lock(this){
					switchButtonsEvent += value; 
				}
			}
			remove{
				lock(this){
					switchButtonsEvent -= value; 
				}
			}
		}

		public event MatrixItemsSelectedDelegate ItemsSelected
		{
			add{
				lock(this){
					itemsSelected += value; 
				}
			}
			remove{
				lock(this){
					itemsSelected -= value; 
				}
			}
		}

		public event MatrixShapeHitDelegate ShapeHit
		{
			add{
				lock(this){
					shapeHit += value; 
				}
			}
			remove{
				lock(this){
					shapeHit -= value; 
				}
			}
		}

		public event MatrixWeaponAddedDelegate WeaponAdded
		{
			add{
				lock(this){
					weaponAdded += value; 
				}
			}
			remove{
				lock(this){
					weaponAdded -= value; 
				}
			}
		}

		public event MatrixWeaponDeletedDelegate WeaponDeleted
		{
			add{
				lock(this){
					weaponDeleted += value; 
				}
			}
			remove{
				lock(this){
					weaponDeleted -= value; 
				}
			}
		}

	

		private void UpdateScore(MatrixHitShape hitShape)
		{
			level.UpdateScore(hitShape);
		}

		/// <summary>
		/// Sets how many buttons a shape removes. Lines count 3, 4 or 5. Cross3, Angle3 and the
		/// capped five-runs count 5. A Bomb counts every visible button sharing its value, so it
		/// must run before UpdateMatrix changes the grid.
		/// </summary>
		private void UpdateScoredButtons(MatrixHitShape hitShape)
		{
			switch(hitShape.hitType)
			{
				case HitType.ThreeInRow: case HitType.ThreeInColumn:
				{
					hitShape.scored_buttons = 3;
					break;
				}
				case HitType.FourInRow: case HitType.FourInColumn:
				{
					hitShape.scored_buttons = 4;
					break;
				}
				case HitType.Cross3: case HitType.Angle3:case HitType.FiveInRow: case HitType.FiveInColumn:
				{
					hitShape.scored_buttons = 5;
					break;
				}
				case HitType.Bomb:
				{
					uint i, j;
					uint count = 0;

					// Only visible rows (below Rows) are counted. For example, 7 visible buttons
					// of value 2 give scored_buttons = 7.
					for(i=0; i<Columns; i++)
					{
						for(j=0; j<Rows; j++)
						{
							if(GetButtonItem(i, j).ButtonValue == hitShape.button_value)
								count++;
						}
					}

					hitShape.scored_buttons = count;
					break;
				}
			}
		}	
	
		/// <summary>
		/// Flips the first weapon of this type whose state differs from status. Returns false when
		/// there is no such weapon, either because none is owned or because all are already in that
		/// state.
		/// </summary>
		public bool ActivateWeapon(WeaponType weapon_type, bool status)
		{
			foreach(ButtonsWeapon weapon in weapons)
			{
				if(weapon.weaponType == weapon_type && weapon.activated != status)
				{
					weapon.activated = status;
					return true;
				}
			}
			return false;
		}

		private void InitWeapons()
		{
		}

		/// <summary>
		/// Rewards a shape with a new weapon. Four in a line gives Swap, five gives Bomb, and a
		/// cross or angle gives SwapAll. Three in a line and weapon shapes give nothing.
		/// </summary>
		private void UpdateAddWeapons(MatrixHitShape hitShape)
		{
			ButtonsWeapon weapon = null;
			switch(hitShape.hitType)
			{
				case HitType.FourInRow: case HitType.FourInColumn:
				{
					weapon = new ButtonsWeapon(WeaponType.Swap);
					break;
				}
				case HitType.FiveInRow: case HitType.FiveInColumn:
				{
					weapon = new ButtonsWeapon(WeaponType.Bomb);
					break;
				}
				case HitType.Cross3: case HitType.Angle3: 
				{
					weapon = new ButtonsWeapon(WeaponType.SwapAll);
					break;
				}
			}

			if(weapon != null)
			{
				weapons.Add(weapon);
				RaiseWeaponAdded(weapon.weaponType);
			}
		}

		private void UpdateRemoveWeapons()
		{
			ButtonsWeapon weapon;

			do{			
				weapon = weapons.Find(FindActivated);
				if(weapon != null)
				{
					RaiseWeaponDeleted(weapon.weaponType);
					weapons.Remove(weapon);
				}
			} while(weapon != null);
		}

		/// <summary>
		/// Removes only the first activated weapon of the given kind. The break is required because
		/// removing from the list during foreach would make the next iteration throw.
		/// </summary>
		private void UpdateRemoveWeapon(WeaponType _weaponType)
		{
			foreach(ButtonsWeapon weapon in weapons)
			{
				if(weapon.weaponType == _weaponType && weapon.activated == true)
				{
					RaiseWeaponDeleted(weapon.weaponType);
					weapons.Remove(weapon);
					break;
				}
			}
		}

		private bool IsWeaponActivated(WeaponType weapon_type)
		{
			foreach(ButtonsWeapon weapon in weapons)
			{
				if(weapon.weaponType == weapon_type && weapon.activated == true)
				{
					return true;
				}
			}
			return false;
		}

		
		private static bool FindActivated(ButtonsWeapon weapon)
        {
			if (weapon.activated == true)
			{
				return true;
			};

			return false;
        }

		
 
		/// <summary>
		/// Each Raise method copies the delegate to a local first. This way a handler removed on
		/// another thread between the null check and the call cannot cause a null invocation.
		/// </summary>
		private void RaiseShapeHit(MatrixHitShape shape)
		{
			MatrixShapeHitDelegate del = shapeHit;
			if (del != null)
			{
				del(this, new MatrixShapeHitEventArgs(shape, level));
			}
		}

		private void RaiseSwitchButtons(ButtonItem first, ButtonItem second)
		{
			MatrixSwitchButtonsDelegate del = switchButtonsEvent;
			if (del != null)
			{
				del(this, new MatrixSwitchButtonsEventArgs(first, second));
			}
		}

		private void RaiseItemsSelected(ButtonItem button)
		{
			MatrixItemsSelectedDelegate del = itemsSelected;
			if (del != null)
			{
				del(this, new MatrixItemsSelectedEventArgs(button));
			}
		}

		public void RaiseWeaponAdded(WeaponType _weapon_type)
		{
			MatrixWeaponAddedDelegate del = weaponAdded;
			if (del != null)
			{
				del(this, new MatrixWeaponEventArgs(_weapon_type));
			}
		}

		private void RaiseWeaponDeleted(WeaponType _weapon_type)
		{
			MatrixWeaponDeletedDelegate del = weaponDeleted;
			if (del != null)
			{
				del(this, new MatrixWeaponEventArgs(_weapon_type));
			}
		}

		/// <summary>
		/// The log starts disabled, so its AddString and DumpMatrix calls elsewhere record nothing
		/// until it is enabled.
		/// </summary>
		public Matrix()
		{			
		 
			log = new ButtonsLog();
			log.Enabled = false;			
			log.Open();
		}

		/// <summary>
		/// Must be called before any other grid method. It rebuilds the grid for the level, fills
		/// it with random values, breaks up any ready-made matches and discards the weapons from
		/// the previous level.
		/// </summary>
		public void SetNewMatrix(ButtonsGameLevel _level)
		{
			level = _level;
			columns = level.Columns;
			rows = level.Rows;
			rowsTotal = rows * 2;
			types_count = level.TypesCount;

			ButtonItems = new ButtonItem[Columns, RowsTotal];

			uint i, j;
			for(i=0; i<RowsTotal; i++)
			{
				for(j=0; j<Columns; j++)
				{
					ButtonItems[j, i] = new ButtonItem();
					// Each cell stores its own coordinates, because HitCheck and ParseNewSelection
					// locate neighbors from the button alone.
					ButtonItems[j, i].X = j;
					ButtonItems[j, i].Y = i;
				}
			}

			Random rnd = new Random(); 
			for(i=0; i<RowsTotal; i++)
			{
				for(j=0; j<Columns; j++)
				{
					// Random.Next excludes its upper bound, so with types_count = 5 the values are
					// 0 to 4.
					ButtonItems[j, i].ButtonValue = (uint)rnd.Next(0, (int)types_count);
				}
			}

			// Random filling can produce lines already in place, and SetNoHit removes them before
			// play starts.
			SetNoHit();
			is_set = true;

			weapons.Clear();

			log.AddString(String.Format("new matrix: level {0} --------", _level.Level));
			log.DumpMatrix(this, Rows);
		}

		/// <summary>
		/// Re-randomizes every cell, buffer included, then removes any ready-made matches as
		/// SetNewMatrix does.
		/// </summary>
		private void UseSwapAllWeapon()
		{
			uint i, j;

			Random rnd = new Random(); 
			for(i=0; i<RowsTotal; i++)
			{
				for(j=0; j<Columns; j++)
				{
					ButtonItems[j, i].ButtonValue = (uint)rnd.Next(0, (int)types_count);
				}
			}

			SetNoHit();
		}

		/// <summary>
		/// Returns null outside the grid, including for rows in the buffer beyond RowsTotal.
		/// Callers in this class dereference the result directly and rely on their own bounds.
		/// </summary>
		public ButtonItem GetButtonItem(uint column, uint row)
		{
			//be careful about out of range indeces
			if(row >= RowsTotal || column >= Columns)
				return null;

			return ButtonItems[column, row];
		}

		public bool GetButtonItem(uint column, uint row, ref ButtonItem tmp)
		{
			//be careful about out of range indeces
			if(row >= RowsTotal || column >= Columns)
			{
				tmp = null;
				return false;
			}

			tmp = ButtonItems[column, row];
			return true;
		}

		/// <summary>
		/// Toggles a button. Deselecting returns false and does nothing else. Selecting returns
		/// true after ParseNewSelection has acted on the new selection, which may already have
		/// cleared it again.
		/// </summary>
		public bool SelectButton(uint column, uint row)
		{
			ButtonItem button = GetButtonItem(column, row);
			Debug.Assert(button != null, "SelectButton -> ButtonItem == null\n");

			if(button.Selected == true)
			{
				//deselect button
				button.Selected = false;
				selectedButtons.Remove(button);
				RaiseItemsSelected(button);
				return false;
			}
			{
				button.Selected = true;
				selectedButtons.Add(button);
				RaiseItemsSelected(button);

				ParseNewSelection();
			}
			return true;
		}
	
		
		/// <summary>
		/// Exchanges only the values. The ButtonItem objects keep their X and Y, so the grid
		/// positions stay fixed.
		/// </summary>
		private void SwitchButtons(ButtonItem first, ButtonItem second)
		{
			uint tmp = first.ButtonValue;
			first.ButtonValue = second.ButtonValue;
			second.ButtonValue = tmp;
		}	

		/// <summary>
		/// Handles the newest selection in this order: Bomb, then SwapAll, then a two-button swap.
		/// Each of the first two consumes its weapon and the selection it used.
		/// </summary>
		private void ParseNewSelection()
		{
			//to prevent to end the game during parcing new selection
			level.EndEnabled = false;
			
			//do search for bombs if BOMB weapon exists
			if(IsWeaponActivated(WeaponType.Bomb))
			{
				UpdateRemoveWeapon(WeaponType.Bomb);
				
				// The bomb targets the button just selected, and its value decides which buttons
				// are removed.
				ButtonItem button = (ButtonItem)selectedButtons[selectedButtons.Count - 1];
				
				MatrixHitShape hitShape = new MatrixHitShape((HitType.Bomb), button.X, button.Y, button.ButtonValue);
				MatrixHitButton hitButton = new MatrixHitButton(button, hitShape);

				// Added straight to hitButtons rather than found by HitCheck, so ParseHit
				// processes the bomb like any other shape.
				hitButtons.Add(hitButton, button);

				log.AddString(String.Format("WeaponType.Bomb: [{0},{1}]", button.X, button.Y));

				ParseHit();

				button.Selected = false;
				RaiseItemsSelected(button);
				selectedButtons.RemoveAt(selectedButtons.Count - 1);


			}

			//do swapall
			if(IsWeaponActivated(WeaponType.SwapAll))
			{
				UpdateRemoveWeapon(WeaponType.SwapAll);

				ButtonItem button = (ButtonItem)selectedButtons[selectedButtons.Count - 1];

				// This shape is used only to notify listeners. It is never scored, because
				// hitButtons is cleared and ParseHit is not called.
				MatrixHitShape hitShape = new MatrixHitShape((HitType.SwapAll), button.X, button.Y, button.ButtonValue);				

				hitButtons.Clear();
				UseSwapAllWeapon();
			
				RaiseShapeHit(hitShape);
				log.DumpMatrix(this, Rows);

				// Clears every selection, since the values under all selected buttons have
				// changed.
				while(selectedButtons.Count > 0)
				{
					button = (ButtonItem)selectedButtons[selectedButtons.Count - 1];
					button.Selected = false;
					RaiseItemsSelected(button);
					selectedButtons.RemoveAt(selectedButtons.Count - 1);
				}
			}

			//do search for hit combinations
			if(selectedButtons.Count == 2)
			{
				ButtonItem first = (ButtonItem)selectedButtons[0];
				ButtonItem second = (ButtonItem)selectedButtons[1];

				// An activated Swap weapon lets any two buttons trade values, not only neighbors.
				// Both are deselected whether or not a shape forms.
				bool bSwapWeapon = IsWeaponActivated(WeaponType.Swap);
				
				if(bSwapWeapon)
				{
					UpdateRemoveWeapon(WeaponType.Swap);
					SwitchButtons(first, second);
					MatrixHitShape hitFirst = HitCheck(first);
					MatrixHitShape hitSecond = HitCheck(second);
					if(hitFirst.hitType != HitType.Nothing || hitSecond.hitType != HitType.Nothing)
					{
						UpdateHitButtons(first, hitFirst);
						UpdateHitButtons(second, hitSecond);

						RaiseSwitchButtons(first, second);
						log.AddString(String.Format("WeaponType.Swap: [{0},{1}] - [{2},{3}]", first.X, first.Y, second.X, second.Y));
						
						ParseHit();
					}

					
					((ButtonItem)selectedButtons[1]).Selected = false;
					RaiseItemsSelected((ButtonItem)selectedButtons[1]);
					selectedButtons.RemoveAt(1);
					
					((ButtonItem)selectedButtons[0]).Selected = false;
					RaiseItemsSelected((ButtonItem)selectedButtons[0]);
					selectedButtons.RemoveAt(0);
					

					// Set here because this branch returns before the final reset at the end of
					// the method.
					level.EndEnabled = true;
					return;
				}

				bool bNeighbors = false;
				// Neighbors differ by exactly 1 in one coordinate and are equal in the other.
				// Diagonal pairs such as (2,3) and (3,4) do not count.
				if(Math.Abs((int)first.X - (int)second.X) == 1 && first.Y == second.Y ||
					Math.Abs((int)first.Y - (int)second.Y) == 1 && first.X == second.X)
				{
					bNeighbors = true;
				}
				
				if(bNeighbors)
				{
					SwitchButtons(first, second);
					MatrixHitShape hitFirst = HitCheck(first);
					MatrixHitShape hitSecond = HitCheck(second);
					if(hitFirst.hitType != HitType.Nothing || hitSecond.hitType != HitType.Nothing)
					{
						// The selection is emptied before ParseHit, so the list is clean when the
						// grid begins to change.
						first.Selected = false;
						RaiseItemsSelected(first);
						second.Selected = false;
						RaiseItemsSelected(second);
						selectedButtons.RemoveAt(1);
						selectedButtons.RemoveAt(0);			
						
						UpdateHitButtons(first, hitFirst);
						UpdateHitButtons(second, hitSecond);

						RaiseSwitchButtons(first, second);
						log.AddString(String.Format("neighbors: [{0},{1}] - [{2},{3}]", first.X, first.Y, second.X, second.Y));
						
						ParseHit();
					}
					else
					{
						// No shape formed, so the values are switched back. The second button
						// stays selected as the start of a new pair, and the first is dropped.
						SwitchButtons(first, second);
						((ButtonItem)selectedButtons[1]).Selected = true;
						RaiseItemsSelected((ButtonItem)selectedButtons[1]);
						((ButtonItem)selectedButtons[0]).Selected = false;
						RaiseItemsSelected((ButtonItem)selectedButtons[0]);
						selectedButtons.RemoveAt(0);
					}
				}

				// For buttons that are not adjacent, the newer selection also replaces the older
				// one.
				if(!bNeighbors && !bSwapWeapon)
				{
					((ButtonItem)selectedButtons[1]).Selected = true;
					RaiseItemsSelected((ButtonItem)selectedButtons[1]);
					((ButtonItem)selectedButtons[0]).Selected = false;
					RaiseItemsSelected((ButtonItem)selectedButtons[0]);
					selectedButtons.RemoveAt(0);
				}
			}

			level.EndEnabled = true;
		}

	
		/// <summary>
		/// Handles one entry per pass, always taking the last key in sort order. Each pass can add
		/// new entries when values dropping into rechecked rows form new shapes, so chain reactions
		/// are handled in the same loop.
		/// </summary>
		private void ParseHit()
		{		
			while(hitButtons.Count > 0)
			{
				// The key, not the value, carries the shape. The value is the ButtonItem and is
				// used only to find entries by button.
				MatrixHitButton button = (MatrixHitButton) (hitButtons.GetKey(hitButtons.Count - 1));
				

				MatrixHitShape hitShape = button.hitShape;


				//update AddWeapons
				UpdateAddWeapons(hitShape);
			
				//update scored_buttons
				UpdateScoredButtons(hitShape);

				//update score
				UpdateScore(hitShape);
				
				//notify Form about hit
				RaiseShapeHit(hitShape);

				//update matrix
				UpdateMatrix(hitShape);
			
				//update hit buttons
				UpdateHitButtons(hitShape);
			
				log.DumpMatrix(this, Rows);
				log.AddString(String.Format("Score: {0}/{1}", level.scored_buttons, level.buttons_to_score));

				// After every pass where the level is still running, the board is checked for a
				// remaining move. An empty result means there is neither a move nor a weapon.
				if(level.level_ended == false)
				{
					if(GetPossibleCombination().Count == 0) //check for possible combination of buttons
						level.OutOfCombinations = true;
				}
			}	

			// Runs once after the whole chain has been handled, so the level's multiplier can grow
			// across the chain's passes before it is reset.
			level.InitHitMultiplier();
		}

		//get number of rows
		public uint Rows
		{
			get
			{			
				return rows;
			}
		}
	
		//get number of columns
		public uint Columns
		{
			get
			{
				return columns;
			}
		}
		//get number of rows * 2
		public uint RowsTotal
		{
			get
			{
				return rowsTotal;
			}
		}

		/// <summary>
		/// Returns the highest-ranked shape this button belongs to, comparing candidates with the
		/// HitType enum order. It checks horizontal and vertical lines, then a cross centered on
		/// the button, then an L whose corner is the button. A candidate replaces the current
		/// result only if it ranks higher.
		/// </summary>
		public MatrixHitShape HitCheck(ButtonItem button)
		{
			MatrixHitShape hitShape = new MatrixHitShape();						

			//check horizontaly
			{
				uint first, last;
				first = last = button.X;
				
				// Walks left and then right while values match. last - first is the run length
				// minus one, so 2 means three in a row.
				int i = (int)button.X;
				while(i >= 0 && GetButtonItem((uint)i, button.Y).ButtonValue == button.ButtonValue)
				{
					first = (uint)i;
					i--;
				}

				i = (int)button.X;
				while(i <= Columns - 1 && GetButtonItem((uint)i, button.Y).ButtonValue == button.ButtonValue)
				{
					last = (uint)i;
					i++;
				}

				if(last - first >= 2)
				{
					HitType hitType = HitType.Nothing;
					switch(last - first)
					{
						case 2: hitType = HitType.ThreeInRow; break;
						case 3: hitType = HitType.FourInRow; break;
						default: /*>= 5*/ hitType = HitType.FiveInRow; break;
					}

					if(hitType > hitShape.hitType)
					{
						hitShape.hitType = hitType;						
						hitShape.startX = first;
						// A longer run removes only its leftmost five cells. For a run from x = 1
						// to x = 7, last - first = 6 and endX = 5.
						if(last - first > 4)
						{
							hitShape.endX = first + 4;
						}
						else
						{
							hitShape.endX = last;
						}
						hitShape.startY = hitShape.endY = button.Y;
					}
				}
			}
			
			//check vertcaly
			{
				uint first, last;
				first = last = button.Y;

				// The vertical scan stops at Rows-1, so buffer cells never extend a column match
				// upward.
				int i = (int)button.Y;
				while(i >= 0 && GetButtonItem(button.X, (uint)i).ButtonValue == button.ButtonValue)
				{
					first = (uint)i;
					i--;
				}
				
				i = (int)button.Y;
				while(i <= Rows - 1 && GetButtonItem(button.X, (uint)i).ButtonValue == button.ButtonValue)
				{
					last= (uint)i;
					i++;
				}

				if(last - first >= 2)
				{
					HitType hitType = HitType.Nothing;
					switch(last - first)
					{
						case 2: hitType = HitType.ThreeInColumn; break;
						case 3: hitType = HitType.FourInColumn; break;
						default: /*>= 5*/ hitType = HitType.FiveInColumn; break;
					}

					if(hitType > hitShape.hitType)
					{
						hitShape.hitType = hitType;
						
						hitShape.startY = first;
						
						if(last - first > 4)
						{
							hitShape.endY = first + 4;
						}
						else
						{
							hitShape.endY = last;
						}

						hitShape.startX = hitShape.endX = button.X;

					}
				}
			}

			//cross 3
			{
				int i = (int)button.X;
				int j = (int)button.Y;
				uint value = button.ButtonValue;
				
				// The button must have a neighbor on all four sides inside the visible area. The
				// shape's box is the 3x3 square around it, with the origin at its center.
				if(i - 1 >= 0 && i + 1 <= Columns - 1 && j - 1 >= 0 && j + 1 <= Rows - 1)
				{	
					if(GetButtonItem((uint)i - 1,(uint)j).ButtonValue == value &&
						GetButtonItem((uint)i + 1, (uint)j).ButtonValue == value &&
						GetButtonItem((uint)i, (uint)j - 1).ButtonValue == value &&
						GetButtonItem((uint)i, (uint)j + 1).ButtonValue == value	)
					{
						HitType hitType = HitType.Cross3;
						if(hitType > hitShape.hitType)
						{
							hitShape.hitType = hitType;

							hitShape.startX = (uint)i - 1;
							hitShape.startY = (uint)j - 1;
							hitShape.endX = (uint)i + 1;
							hitShape.endY = (uint)j + 1;

							hitShape.originX = button.X;
							hitShape.originY = button.Y;
						}
					}
				}
			}

			//angle 3
			{
				bool bHorizontal = false;
				bool bVertical = false;

				uint first_x, last_x;
				first_x = last_x = button.X;
				
				int i = (int)button.X;
				while(i >= 0 && GetButtonItem((uint)i, button.Y).ButtonValue == button.ButtonValue)
				{
					first_x = (uint)i;
					i--;
				}

				i = (int)button.X;
				while(i <= Columns - 1 && GetButtonItem((uint)i, button.Y).ButtonValue == button.ButtonValue)
				{
					last_x = (uint)i;
					i++;
				}

				// Each arm must be exactly three long and end at the button, so the button is the
				// corner of the L.
				if(last_x - first_x == 2 )
				{
					if(first_x == button.X || last_x == button.X)
						bHorizontal = true;
				}

				uint first_y, last_y;
				first_y = last_y = button.Y;
				
				i = (int)button.Y;
				while(i >= 0 && GetButtonItem(button.X, (uint)i).ButtonValue == button.ButtonValue)
				{
					first_y = (uint)i;
					i--;
				}
				
				i = (int)button.Y;
				while(i <= Rows - 1 && GetButtonItem(button.X, (uint)i).ButtonValue == button.ButtonValue)
				{
					last_y= (uint)i;
					i++;
				}

				if(last_y - first_y == 2 )
				{
					if(first_y == button.Y || last_y == button.Y )
						bVertical = true;
				}

				if(bHorizontal && bVertical)
				{
					HitType hitType = HitType.Angle3;
					if(hitType > hitShape.hitType)
					{
						hitShape.hitType = hitType;
						
						hitShape.startX = first_x;
						hitShape.endX = last_x;

						hitShape.startY = first_y;		
						hitShape.endY = last_y;

						hitShape.originX = button.X;
						hitShape.originY = button.Y;

						// Lower Y is the bottom. A corner at (first_x, first_y) has arms going
						// right and up. For example, a button at (2,4) with x from 2 to 4 and y
						// from 4 to 6 is BottomLeft.
						if(button.X == first_x && button.Y == first_y)
						{
							hitShape.orientation = ShapeOrientation.BottomLeft;
						}
						else if(button.X == first_x && button.Y == last_y)
						{
							hitShape.orientation = ShapeOrientation.TopLeft;
						}
						else if(button.X == last_x && button.Y == first_y)
						{
							hitShape.orientation = ShapeOrientation.BottomRight;
						}
						else if(button.X == last_x && button.Y == last_y)
						{
							hitShape.orientation = ShapeOrientation.TopRight;
						}
					}
				}
			}

			return hitShape;
		}

		/// <summary>
		/// Removes a shape's cells by copying values down from higher rows in the affected columns.
		/// Fresh random values then fill the top of the buffer. Only rows at or above the shape's
		/// startY change.
		/// </summary>
		private void UpdateMatrix(MatrixHitShape shape)
		{
			Random rnd = new Random(); 
			switch(shape.hitType)
			{
				case HitType.ThreeInRow: case HitType.FourInRow: case HitType.FiveInRow:
				{
					uint i = 0, j = 0;
						
					// One cell goes from each column startX to endX at row startY. Everything
					// above drops by one, and the top row is refilled.
					for(j=shape.startY; j<RowsTotal - 1; j++)
					{
						for(i=shape.startX; i<=shape.endX; i++)
						{
							GetButtonItem(i, j).ButtonValue = GetButtonItem(i, j + 1).ButtonValue;
						}
					}
			
					for(i=shape.startX; i<=shape.endX; i++)
					{
						GetButtonItem(i, RowsTotal - 1).ButtonValue = (uint)rnd.Next(0, (int)types_count);	
					}
					break;
				}
				case HitType.ThreeInColumn: case HitType.FourInColumn: case HitType.FiveInColumn:
				{
					uint j;
					uint x;
					uint Count;

					x = shape.startX;

					// A vertical line of Count cells drops the column by Count. For startY = 2 and
					// endY = 4, Count = 3, and cell j takes the value from j + 3.
					Count = shape.endY - shape.startY + 1;
					for(j=shape.startY; j<RowsTotal - Count; j++)
					{
						GetButtonItem(x, j).ButtonValue = GetButtonItem(x, j + Count).ButtonValue;
					}

					for(j=RowsTotal - Count; j<RowsTotal; j++)
					{
						GetButtonItem(x, j).ButtonValue = (uint)rnd.Next(0, (int)types_count);	
					}
					break;
				}
				case HitType.Cross3:
				{
					uint i;
					// The side columns lose only their middle cell at startY + 1 and drop by one.
					// The center column loses all three cells and drops by three.
					for(i=shape.startY + 1; i<RowsTotal - 1; i++)
					{
						GetButtonItem(shape.startX, i).ButtonValue = GetButtonItem(shape.startX, i + 1).ButtonValue;
						GetButtonItem(shape.endX, i).ButtonValue = GetButtonItem(shape.endX, i + 1).ButtonValue;
					}

					GetButtonItem(shape.startX, RowsTotal - 1).ButtonValue = (uint)rnd.Next(0, (int)types_count);
					GetButtonItem(shape.endX, RowsTotal - 1).ButtonValue = (uint)rnd.Next(0, (int)types_count);

					uint col;
					uint count;

					col = shape.startX + 1;
					count = shape.endY - shape.startY + 1;
					for(i=shape.startY; i<RowsTotal - count; i++)
					{
						GetButtonItem(col, i).ButtonValue = GetButtonItem(col, i + count).ButtonValue;
					}

					for(i=RowsTotal - count; i<RowsTotal; i++)
					{
						GetButtonItem(col, i).ButtonValue = (uint)rnd.Next(0, (int)types_count);	
					}

					break;
				}
				case HitType.Angle3:
				{
					// The vertical arm lies in the origin column, which drops by its height. The
					// two other cells of the horizontal arm sit at row originY in the adjacent
					// columns, which each drop by one.
					uint tmpX = shape.originX;
					uint tmpSize = shape.endY - shape.startY + 1;

					uint i;
					for(i=shape.startY; i<RowsTotal - tmpSize; i++)
					{
						GetButtonItem(tmpX, i).ButtonValue = GetButtonItem(tmpX, i + tmpSize).ButtonValue;
					}

					for(i=RowsTotal - tmpSize; i<RowsTotal; i++)
					{
						GetButtonItem(tmpX, i).ButtonValue = (uint)rnd.Next(0, (int)types_count);	
					}

					// If the corner is at the left end, the other cells are startX+1 and startX+2.
					// Otherwise the corner is at endX and they are startX and startX+1.
					if(shape.originX == shape.startX)
						tmpX = shape.startX + 1;
					else
						tmpX = shape.startX;

					for(i=shape.originY; i<RowsTotal - 1; i++)
					{
						GetButtonItem(tmpX, i).ButtonValue = GetButtonItem(tmpX, i + 1).ButtonValue;
						GetButtonItem(tmpX + 1, i).ButtonValue = GetButtonItem(tmpX + 1, i + 1).ButtonValue;
					}

					GetButtonItem(tmpX, RowsTotal - 1).ButtonValue = (uint)rnd.Next(0, (int)types_count);
					GetButtonItem(tmpX + 1, RowsTotal - 1).ButtonValue = (uint)rnd.Next(0, (int)types_count);
                    
					break;
				}
				case HitType.Bomb:
				{
					// The value is read from the grid before any cell moves, so every visible
					// match of the original value is removed.
					uint value = GetButtonItem(shape.originX, shape.originY).ButtonValue;

					for(uint j=0; j<Columns; j++)
					{
						uint i = 0, count = 0;
						// i does not advance after a removal, so the value that dropped into i is
						// checked too. The bound shrinks by count because the original visible
						// cells have sunk by count. For column values v, a, v with Rows = 3, two
						// cells are removed and two top cells are refilled.
						while(i < Rows - count)
						{
							if(GetButtonItem(j, i).ButtonValue != value)
							{
								i++;
								continue;
							}

							for(uint h=i; h<RowsTotal - count - 1; h++)
							{
								GetButtonItem(j, h).ButtonValue = GetButtonItem(j, h + 1).ButtonValue;
							}

							count++;
						}

						for(uint h=RowsTotal - count; h<RowsTotal; h++)
						{
							GetButtonItem(j, h).ButtonValue = (uint)rnd.Next(0, (int)types_count);
						}

					}
					break;
				}
			}
		}

		/// <summary>
		/// Scans every cell from row 0 upward, buffer included. While a cell forms a shape, its
		/// value steps to the next one, wrapping to 0: with types_count = 4, the value 3 becomes 0.
		/// Earlier cells can be checked again by later ones, but their values are not changed
		/// again.
		/// </summary>
		public void SetNoHit()
		{
			Random rnd = new Random();
			uint i, j;
			for(i=0; i<RowsTotal; i++)
			{
				for(j=0; j<Columns; j++)
				{
					ButtonItem button = GetButtonItem(j, i);
					MatrixHitShape hitShape = HitCheck(button);
					while(hitShape.hitType != HitType.Nothing)
					{
						uint tmp = button.ButtonValue;
						button.ButtonValue = (tmp >= types_count - 1)? 0: tmp + 1;
						hitShape = HitCheck(button);
					}
				}
			}
		}

		/// <summary>
		/// Tests each visible cell against its right and upper neighbor by swapping, checking both
		/// cells and swapping back, so the grid is unchanged on return. It returns the first
		/// matching pair. Otherwise it returns the first owned weapon, or an empty list.
		/// </summary>
		public ArrayList GetPossibleCombination()
		{
			ArrayList possibleCombination = new ArrayList();

			uint i, j;
			for(i=0; i<Rows; i++)
			{
				for(j=0; j<Columns; j++)
				{
					if(j < Columns - 1)
					{
						ButtonItem first = GetButtonItem(j, i);
						ButtonItem second = GetButtonItem(j + 1, i);

						SwitchButtons(first, second);
						MatrixHitShape hitShapeFirst = HitCheck(first);
						MatrixHitShape hitShapeSecond = HitCheck(second);
						if(hitShapeFirst.hitType != HitType.Nothing ||
							hitShapeSecond.hitType != HitType.Nothing)
						{
							possibleCombination.Add(first);
							possibleCombination.Add(second);
							SwitchButtons(first, second);
							return possibleCombination;
						}
						
						SwitchButtons(first, second);
					}
					
					if(i < Rows - 1)
					{
						ButtonItem first = GetButtonItem(j, i);
						ButtonItem second = GetButtonItem(j, i + 1);
						SwitchButtons(first, second);
						MatrixHitShape hitShapeFirst = HitCheck(first);
						MatrixHitShape hitShapeSecond = HitCheck(second);
						if(hitShapeFirst.hitType != HitType.Nothing ||
							hitShapeSecond.hitType != HitType.Nothing)
						{
							possibleCombination.Add(first);
							possibleCombination.Add(second);
							SwitchButtons(first, second);
							return possibleCombination;
						}
	
						SwitchButtons(first, second);
					}

				}
			}

			//check for out of combination
			//a weapon counts as a possible combination
			if(weapons.Count > 0)
			{
				possibleCombination.Add(weapons[0]);
			}
			
			return possibleCombination;
		}

		/// <summary>
		/// Replaces the entry for this button found by IndexOfValue with its current shape, or just
		/// drops it when the button no longer forms a shape.
		/// </summary>
		private void UpdateHitButtons(ButtonItem button, MatrixHitShape hitShape)
		{
			int index = hitButtons.IndexOfValue(button);
			if(index !=  -1)
			{
				hitButtons.RemoveAt(index);
			}

			if(hitShape.hitType != HitType.Nothing)
			{
				hitButtons.Add(new MatrixHitButton(button, hitShape), button);
			}
		}

		private void UpdateHitButtons(ButtonItem button)
		{			
			UpdateHitButtons(button, HitCheck(button));
		}


		/// <summary>
		/// Rechecks the visible cells that a collapse could have changed. A Bomb touches every
		/// column from row 0, so it rechecks everything. Other shapes recheck only from startY up
		/// to Rows-1.
		/// </summary>
		private void UpdateHitButtons(MatrixHitShape removedShape)
		{
			if(removedShape.hitType == HitType.Bomb)
			{
				uint i, j;
				for(i=0; i<Rows; i++)
				{
					for(j=0; j<Columns; j++)
					{
						UpdateHitButtons(GetButtonItem(j, i));
					}
				}
			}
			else
			{
				uint i, j;
				for(i=removedShape.startY; i<Rows; i++)
				{
					for(j=0; j<Columns; j++)
					{
						UpdateHitButtons(GetButtonItem(j, i));
					}
				}
			}
		}

		/// <summary>
		/// True once SetNewMatrix has run at least once.
		/// </summary>
		public bool IsSet
		{
			get
			{
				return is_set;
			}
		}
	}
}
