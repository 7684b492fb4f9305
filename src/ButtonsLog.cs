/*
 * Appends a plain-text log to a log folder beside the executable, with one file per calendar day
 * shared across runs. Logging is off by default, so Enabled must be set true before Open. Every
 * write method silently returns unless logging is enabled and a stream is open.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

namespace Buttons
{
	public class ButtonsLog
	{
		private string dir_name;
		private string	log_file_name;
		private StreamWriter	log_file=null;
		private bool	enabled=false;

		public ButtonsLog()
		{
			// The log folder sits beside the executable; the assembly code base is a file: URI,
			// so its local path gives the folder.
			string exe_path=Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath);
			dir_name=exe_path+@"\log";
			// Month and day are not zero-padded, so all runs on one day append to the same file.
			log_file_name = System.DateTime.Now.Year.ToString()+"_"+
					System.DateTime.Now.Month.ToString()+"_"+
					System.DateTime.Now.Day+"__buttons.txt";
		}

		public void Open()
		{
			if(!enabled)
			{
				return;
			}

			// If the folder or file can't be created, a message box is shown and log_file stays
			// null, so later writes are skipped.
			try
			{
				if(!Directory.Exists(dir_name))
				{
					Directory.CreateDirectory(dir_name);
				}
				log_file=File.AppendText(dir_name+"\\"+log_file_name);
				log_file.WriteLine("\n\n--------------------------------------------------------\n\n");
				log_file.WriteLine(System.DateTime.Now.ToString());
				log_file.WriteLine("\n\n--------------------------------------------------------\n\n");
				log_file.Flush();
			}
			catch(Exception)
			{
				MessageBox.Show("Can't write to log file", "Log");
			}
		}

		public void Close()
		{
			if(log_file==null || !enabled) return;
			
			log_file.Flush();
			log_file.Close();
		}

		/// <summary>
		/// Writes the ButtonValue of the lowest rows rows as a table, with column numbers along the
		/// top and row numbers on the left. Rows print from the highest down, so rows=3 prints rows
		/// 2, 1, 0 with row 0 at the bottom. A rows value above RowsTotal writes nothing.
		/// </summary>
		public void DumpMatrix(Matrix matrix,uint rows)
		{
			if(log_file==null || !enabled) return;

			if(rows>matrix.RowsTotal) return;

			uint x=0;
			int y;
			log_file.WriteLine();
			log_file.Write("    ");
			for(x=0;x<matrix.Columns;x++)
			{
				log_file.Write("{0,6:d}",x);
			}
			log_file.WriteLine();
			log_file.WriteLine("----------------------------------------------------------------");
			for(y=(int)rows-1;y>=0;y--)
			{
				// Row labels are left-aligned in four characters to match the four-space header
				// indent; values are right-aligned in six-character columns.
				log_file.Write("{0,-4:d}",y);
				for(x=0;x<matrix.Columns;x++)
				{
					log_file.Write("{0,6:d}",matrix.GetButtonItem(x,(uint)y).ButtonValue.ToString());
				}
				log_file.WriteLine();
			}
			log_file.Flush();
		}

		public void AddString(string _string)
		{
			if(log_file==null || !enabled) return;

			log_file.WriteLine(_string);
			log_file.Flush();
		}

		public bool Enabled
		{
			get{return this.enabled;}
			set{this.enabled=value;}
		}
	}
}
