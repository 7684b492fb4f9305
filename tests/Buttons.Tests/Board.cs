using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Buttons.Tests
{
    /// <summary>
    /// Helpers: a board laid out with no shape and no move, and an answerer for modal dialogs.
    /// </summary>
    static class Board
    {
        /// <summary>
        /// Value (x + 2y) mod 6 everywhere, reserve included: any three cells in a line differ, so
        /// there is no shape and no swap that makes one. Tests draw shapes in colour 9.
        /// </summary>
        public static void Plain(Matrix m)
        {
            for (uint y = 0; y < m.RowsTotal; y++)
                for (uint x = 0; x < m.Columns; x++)
                    m.GetButtonItem(x, y).ButtonValue = (x + 2 * y) % 6;
        }

        /// <summary>
        /// A value of its own in every cell (100 + x + 8y), for boards that no window draws:
        /// drops can be followed cell by cell and never cascade.
        /// </summary>
        public static void Unique(Matrix m)
        {
            for (uint y = 0; y < m.RowsTotal; y++)
                for (uint x = 0; x < m.Columns; x++)
                    m.GetButtonItem(x, y).ButtonValue = 100 + x + 8 * y;
        }

        public static void Set(Matrix m, uint value, params uint[] cells)
        {
            for (int i = 0; i < cells.Length; i += 2)
                m.GetButtonItem(cells[i], cells[i + 1]).ButtonValue = value;
        }

        public static uint At(Matrix m, uint x, uint y)
        {
            return m.GetButtonItem(x, y).ButtonValue;
        }

        public static Matrix NewMatrix(out ButtonsGameLevel level)
        {
            level = new ButtonsGameLevel();
            level.SetNext();
            Matrix m = new Matrix();
            m.SetNewMatrix(level);
            Unique(m);
            return m;
        }

        public static string ScoresFile
        {
            get { return Path.Combine(Path.GetDirectoryName(new Uri(typeof(Matrix).Assembly.CodeBase).LocalPath), "ts.dat"); }
        }

        /// <summary>
        /// Runs action while a timer answers each modal dialog it opens: answer gets the dialog and
        /// returns the result to close it with, or None to look again at the next tick. Returns
        /// the dialogs answered, in order.
        /// </summary>
        public static List<Form> Answering(Func<Form, DialogResult> answer, Action action)
        {
            List<Form> seen = new List<Form>();
            int waits = 0;
            Timer timer = new Timer();
            timer.Interval = 100;
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (f.Modal && f.Visible && !seen.Contains(f))
                    {
                        DialogResult result = answer(f);
                        // A dialog still not ready after five seconds is closed all the same.
                        if (result == DialogResult.None && ++waits < 50)
                            continue;
                        seen.Add(f);
                        f.DialogResult = result;
                    }
                }
            };
            timer.Start();
            try { action(); }
            finally { timer.Stop(); timer.Dispose(); }
            return seen;
        }

        /// <summary>
        /// A tap: the control's own mouse-down handling, as a click on it runs it.
        /// </summary>
        public static void Tap(Control control)
        {
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0) });
        }

        public static void Pump(int milliseconds)
        {
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < end)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
        }
    }
}
