using System;
using System.Data.OleDb;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace GalsaLia.Tests
{
	// Runs every public static method of the test classes; fails when one fails.
	internal static class Tests
	{
		public static readonly string Folder = Path.GetDirectoryName(Application.ExecutablePath);

		private static int Main()
		{
			int failed = 0;
			foreach (Type t in new Type[] { typeof(DBUpdaterTests), typeof(MainFormTests) })
				foreach (MethodInfo m in t.GetMethods(BindingFlags.Public | BindingFlags.Static))
				{
					try
					{
						Environment.CurrentDirectory = Folder;
						m.Invoke(null, null);
						Console.WriteLine("PASS " + m.Name);
					}
					catch (TargetInvocationException e)
					{
						failed++;
						Console.WriteLine("FAIL " + m.Name + ": " + e.InnerException);
					}
				}
			Console.WriteLine("DBUpdater and GalsaLia: " + failed + " failed");
			return failed == 0 ? 0 : 1;
		}

		// Runs SQL on a data file with its values as @p0, @p1, ... and returns its rows.
		public static OleDbDataReader Query(string file, string sql, params object[] values)
		{
			OleDbConnection cn = new OleDbConnection("Data Source=" + file);
			cn.Open();
			OleDbCommand cmd = new OleDbCommand(sql, cn);
			for (int i = 0; i < values.Length; i++)
				cmd.Parameters.AddWithValue("@p" + i, values[i]);
			OleDbDataReader r = cmd.ExecuteReader();
			cn.Close();
			return r;
		}

		// The column "v" of the first row, or null when there is none.
		public static object Value(string file, string sql, params object[] values)
		{
			OleDbDataReader r = Query(file, sql, values);
			return r.Read() ? r["v"] : null;
		}

		// The blank data file with one user, as the installer makes it.
		public static void NewData(string file)
		{
			File.Copy(Path.Combine(Folder, "data.db.blank"), file, true);
			Query(file, "insert into hdUsers(username) values(@p0)", "tester");
		}

		public static void Check(bool ok, string what)
		{
			if (!ok)
				throw new Exception(what);
		}
	}
}
