using System;
using System.Windows.Forms;

namespace Buttons
{
    /// <summary>
    /// Holds one level's size, target, timer and score, and raises LevelEnded at most once per
    /// Start.
    /// </summary>
    public class ButtonsGameLevel
    {
        private uint level;                 //current level number

        //level matrix properties
        private uint rows;                  //buttons matrix row count
        private uint columns;               //buttons matrix column count
        private uint types_count;           //button types count in a matrix

        //level scoring 
        public uint buttons_to_score;       //number of buttons to be scored to complete the level
        public uint scored_buttons;         //number of buttons hitted in this level
        public uint unused_weapons_bonus;   //unused jokers bonus
        public uint unused_time_bonus;      //unused time bonus
        /// <summary>
        /// Worked example: level 2 with 30.4 s left gives 2 * 500 * 30 = 30000 points.
        /// </summary>
        public uint BONUS_PER_SECOND = 500; //bonus for every unused second of a level time
        public long game_score;             //game score
        public long level_score;            //level score
        /// <summary>
        /// The value doubles after every UpdateScore, so with no reset a long chain grows it fast;
        /// it is cast to uint when scoring.
        /// </summary>
        public double hit_multiplier;       //shape hit score multiplier. Every shape hit after first one doubles the multiplier 1,2,4...

        public double level_time;         //level time in milliseconds
        public double overpast_time;
        private DateTime reference_time;
        private bool submitted;             //level status set when user has enough score to complete the level
                                            //this flag is not set as false if the time in level expires
        private bool time_expired;          //level status set then level time expires before all buttons where scored
        private bool out_of_combinations;   //level states that there are no more shape combinations possble in a matrix
        private bool end_enabled;           //enables raising of the LevelEnded event
        public bool level_ended         = false;    //state that level ended either by submiting, level time elapsing or no more possble combinations

        public event LevelTimeElapsedDelegate LevelTimeElapsed;
        public event LevelEndedDelegate LevelEnded;
        Timer levelTimer = new Timer();
        
        //constructor
        public ButtonsGameLevel()
        {
            levelTimer.Enabled = false;
            levelTimer.Tick += new EventHandler(OnlevelTimer);
        }

        public uint GetShapeButtonScore(HitType hitType)
        {
            //score/points added per button for every hittype 
            switch(hitType){
                case HitType.ThreeInRow:
                case HitType.ThreeInColumn:
                    // The multiplier is cast before multiplying, so the fraction is dropped; a
                    // multiplier of 4 gives 400 per button here.
                    return (uint)hit_multiplier * 100;
                case HitType.FourInRow:
                case HitType.FourInColumn:
                    return (uint)hit_multiplier * 300;
                case HitType.Cross3:
                case HitType.Angle3:
                case HitType.FiveInRow:
                case HitType.FiveInColumn:
                    return (uint)hit_multiplier * 600;
                case HitType.Bomb:
                    return (uint)hit_multiplier * 100;
                default:
                    return 0;
            }
        }

        public uint GetUnusedWeaponsBonus(WeaponType _weapon_type)
        {
            switch(_weapon_type){
                case WeaponType.Swap:
                    return level * 1000;
                case WeaponType.Bomb:
                    return level * 2000;
                case WeaponType.SwapAll:
                    return level * 2000;
                default:
                    return 0;    
            }
        
        }

        public void AddUnusedWeaponsBonus(WeaponType _weapon_type)
        {
            // Adds to both the level and the running game total; the bonus scales with the level
            // number.
            level_score += GetUnusedWeaponsBonus(_weapon_type);
            game_score += GetUnusedWeaponsBonus(_weapon_type);
        }

        public uint GetUnusedTimeBonus()
        {
            // Returns zero once the time is over, which also keeps the uint subtraction below from
            // wrapping.
            if (overpast_time > level_time)
            {
                return 0;
            }
            else
            {
                // Whole seconds only: 1999 ms left counts as 1 second.
                return level * BONUS_PER_SECOND * (uint)((level_time - overpast_time)/1000);
            }
        }

        public void AddUnusedTimeBonus()
        {
            level_score += GetUnusedTimeBonus();
            game_score += GetUnusedTimeBonus();
        }

        public void InitHitMultiplier()
        {
            hit_multiplier = 1;
        }

        private void RaiseLevelTimeElapsed(LevelTimeEventArgs e)
        {
            if(LevelTimeElapsed!=null)
                LevelTimeElapsed(this, e);
        }
    
        private void RaiseLevelEnded(LevelEndedEventArgs.LevelResult result)
        {
            // The lock and flag make sure only the first end reason raises LevelEnded; later calls
            // return at once.
            lock(this){
                if(level_ended)
                    return;

                level_ended = true;
            }
                
            if(LevelEnded!=null)
                LevelEnded(this, new LevelEndedEventArgs(result));
        }
        
        public void Start()
        {
            // Resets the reference time so the pause before Start is not counted as played time.
            reference_time = System.DateTime.Now;
            level_ended = false;
            levelTimer.Enabled = true;
        }

        public void Stop()
        {
            levelTimer.Enabled = false;    
        }

        public void Resume()
        {
            // Moves the reference time to now so the time spent stopped is not counted.
            reference_time = System.DateTime.Now;
            levelTimer.Enabled = true;
        }

        //public methods

        public void SetNext()
        {
            // The level starts at 0, so the first call gives level 1 and clears the game score.
            level++;

            if(level == 1)
                game_score = 0;

            rows = ButtonsGame.ROWS_DEFAULT; 
            columns = ButtonsGame.COLUMNS_DEFAULT;
            // One extra colour every 5 levels: levels 1-4 use 6, levels 5-9 use 7.
            types_count = 6 + level/5;

            // Levels 1-3 need 60, 65, 70 buttons; after that 3 more each level, so level 4 needs
            // 73.
            if(level <= 3)
                buttons_to_score = 55 + level*5;
            else
                buttons_to_score = 70 + (level-3)*3;

            scored_buttons = 0;
            level_score = 0;         

            hit_multiplier = 1;//doubles for every shape hitted

            //time
            overpast_time = 0;
            end_enabled = true;//is set to false after oen of end events occurs

            //level status
            time_expired = false;//was level ended due to time expiration
            submitted = false;//was level ended due to successfull submision
            out_of_combinations = false;//was level ended due to no more possible combinations

            level_time = 90000;//90s
            
            // The timer ticks every 200 ms, so the time bar and the expiry check move in 0.2 s
            // steps.
            levelTimer.Interval = 200;
        }

        public void UpdateScore(MatrixHitShape hitShape)
        {
            //update total scored buttons in this level 
            scored_buttons += hitShape.scored_buttons;

            hitShape.button_score = GetShapeButtonScore(hitShape.hitType);
            // The button score is taken with the current multiplier before it doubles, so the
            // first shape scores at x1 and the next at x2.
            hitShape.shape_score = hitShape.button_score * hitShape.scored_buttons;

            level_score += hitShape.shape_score;
            game_score += hitShape.shape_score;
            hit_multiplier *=2;
        }

        //property functions

        public uint Level
        {
            get{return level;}
            set{level = value;}
        }

        public uint Rows
        {
            get{return rows;}
        }

        public uint Columns
        {
            get{return columns;}
        }

        public uint TypesCount
        {
            get{return types_count;}
        }

        public bool TimeExpired
        {
            get{return time_expired;}
        }

        public double OverpastTime
        {
            get{
                // Reading this property adds the time since the last reading, so each read moves
                // the clock forward and must not run while the level is stopped.
                System.DateTime curr = System.DateTime.Now;
                System.TimeSpan diff = curr - reference_time;
                overpast_time += diff.TotalMilliseconds;
                reference_time = curr;

                return overpast_time;
            }
        }

        public double LevelTime
        {
            get{return level_time;}
        }

        public bool IsSubmitted
        {
            get{return submitted;}
        }

        public bool EndEnabled
        {
            get{
                lock(this){
                    return end_enabled;
                }
            }

            // Setting this to true checks the end reasons in order: submitted, time expired, out
            // of combinations; only the first to fire raises LevelEnded.
            set{
                lock(this){
                    end_enabled = value;

                    if(!end_enabled)
                        return;

                    if(scored_buttons >= buttons_to_score)
                        submitted = true;

                    if(submitted){
                        levelTimer.Enabled = false;
                        RaiseLevelEnded(LevelEndedEventArgs.LevelResult.Submitted);
                    }

                    if(time_expired){
                        levelTimer.Enabled = false;
                        RaiseLevelEnded(LevelEndedEventArgs.LevelResult.TimeExpired);
                    }

                    if(out_of_combinations){
                        levelTimer.Enabled = false;
                        RaiseLevelEnded(LevelEndedEventArgs.LevelResult.OutOfCombinations);
                    }                    
                }
            }
        }

        public bool OutOfCombinations
        {
            get{
                return out_of_combinations;
            }
            set{
                lock(this){
                    out_of_combinations = value;
                }
            }
        }

        //event handlers

        private void OnlevelTimer(object source, System.EventArgs e)
        {
            //compute elapsed time
            DateTime curr = System.DateTime.Now;
            // Time is summed in steps from the last tick, so a late tick still counts its real
            // elapsed time.
            TimeSpan diff = curr - reference_time;
            overpast_time += diff.TotalMilliseconds;

            if(overpast_time <= level_time){
                reference_time = curr;
                RaiseLevelTimeElapsed(new LevelTimeEventArgs(overpast_time, level_time));
            }
            else{//level time elapsed - raise LevelEnded event
                time_expired = true;
                levelTimer.Enabled = false;
                // While ending is held off, time_expired stays set and the EndEnabled setter
                // raises the event later.
                if(this.EndEnabled)
                    RaiseLevelEnded(LevelEndedEventArgs.LevelResult.TimeExpired);
            }
        }
    
    }


}
