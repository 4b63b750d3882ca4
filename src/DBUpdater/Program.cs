/*
 * Command-line tool that takes a switch and a data-file path. With /update it copies the file to a
 * timestamped backup, renames it to path + ".update", and has DatabaseUpdater add missing tables
 * and a column and retype doctor fields in that renamed file. With /restore it deletes the file at
 * the path and moves the ".update" file back, or the ".blank" file when no ".update" file exists.
 * DatabaseUpdater keeps one open connection from construction until Run closes it, so Run is meant
 * to be called once per instance.
 */
using System;
using System.Data.OleDb;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace DBUpdater
{
	/// <summary>
	/// Update utility for GalsaLia!
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static int Main(string[] args)
		{
			// Exactly two arguments are required; any other count, or an unrecognised switch, does
			// nothing and returns 0.
			if (args.GetLength(0) == 2)
			{
				// Lower-casing lets "/UPDATE" and "/Update" match too.
				switch (args[0].ToLower())
				{
					case "/update":
						// A missing data file is skipped without a message and still returns 0.
						if (File.Exists(args[1]))
						{
							string tempname = args[1] + ".update";
							try
							{
								// The suffix is year, then month, day, hour, minute and second
								// each padded to two digits, so month 3 becomes "03". Overwrite is
								// true, so a second run within the same second replaces the
								// earlier backup.
								File.Copy(args[1], args[1] + ".backup." + DateTime.Now.Year + DateTime.Now.Month.ToString().PadLeft(2,'0') + DateTime.Now.Day.ToString().PadLeft(2,'0') + DateTime.Now.Hour.ToString().PadLeft(2,'0') + DateTime.Now.Minute.ToString().PadLeft(2,'0') + DateTime.Now.Second.ToString().PadLeft(2,'0'),true);

								// swap database files
								if (File.Exists(tempname) == true)
								{
									// File.Move throws when the destination exists, so a leftover
									// ".update" file from an earlier run is removed first.
									File.Delete(tempname);
								}
								File.Move(args[1], tempname);
							}
							catch
							{
								// Reached if either the copy or the rename fails. If only the
								// rename failed, the backup copy stays on disk. This is the only
								// path that returns 1.
								MessageBox.Show("I'm sorry, I was not able to backup your existing data file. Please make sure both GalsaLia™ and SelviTixer are not running and try again.", "GalsaLia™ Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
								return 1;
							}

							try
							{
								// The updater works on the renamed file, not on the original path,
								// which no longer exists after the move.
								DatabaseUpdater dbu = new DatabaseUpdater(args[1] + ".update");
								dbu.Run();
								Thread.Sleep(3000);
							}
							catch
							{
								// A failed update is reported but the program still returns 0.
								MessageBox.Show("I'm sorry, I was not able to update your current data to work with the updated software. Please make sure both GalsaLia™ and SelviTixer are not running and try installing again.", "GalsaLia™ Updater", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							}
						}
						break;

					case "/restore":
						// delete new one that was installed (broken, if this is being called)
						if (File.Exists(args[1]) == true)
						{
							File.Delete(args[1]);
						}

						// restore backup copy that we made earlier (user's database file)
						if (File.Exists(args[1] + ".update") == true)
						{
							// Puts the file renamed during /update back under the original name.
							File.Move(args[1] + ".update", args[1]);
						}
						else
						{
							// File.Move throws here if the ".blank" file is also absent, and
							// nothing catches it.
							File.Move(args[1] + ".blank", args[1]);
						}
						break;
				}
			}

			return 0;
		}
	}

	/// <summary>
	/// Opens a Jet database and brings its schema forward with statements sent over one shared
	/// connection.
	/// </summary>
	public class DatabaseUpdater
	{
		private OleDbConnection db;
		private string result;

		public DatabaseUpdater(string dbname)
		{
			try
			{
				// Uses the Jet 4.0 OLE DB provider, which is available only to 32-bit processes.
				db = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + dbname + ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;");
				db.Open();
			}
			catch
			{
				// If opening fails, the connection stays closed, so the commands in Run throw and
				// Main's second catch reports the failure.
				MessageBox.Show("Could not open the database file. A new database file will be installed.", "GalsaLia!™", MessageBoxButtons.OK, MessageBoxIcon.Error);
				Application.Exit();
			}
		}

		~DatabaseUpdater()
		{
			try
			{
				db.Close();
			}
			catch(Exception err)
			{
				result = err.Message;
			}
		}

		/// <summary>
		/// Tables are checked and created first, then the hdPain column, then the eight hdDoctor
		/// columns. The results of CreateTable, CreateField and AlterFields are ignored, so a
		/// failed step does not stop the steps after it.
		/// </summary>
		public void Run()
		{
			if (TableExists("hdNutrientInfo") == false)
			{
				CreateTable("hdNutrientInfo");
			}
			if (TableExists("hdEstrogen") == false)
			{
				CreateTable("hdEstrogen");
			}
			if (TableExists("hdDiscussion") == false)
			{
				CreateTable("hdDiscussion");
			}
			if (TableExists("hdFatigue") == false)
			{
				CreateTable("hdFatigue");
			}
			if (FieldExists("hdPain", "resolution") == false)
			{
				CreateField("hdPain", "resolution");
			}
			AlterFields("hdDoctor", "firstname", "text(255)");
			AlterFields("hdDoctor", "middle", "text(255)");
			AlterFields("hdDoctor", "lastname", "text(255)");
			AlterFields("hdDoctor", "phone", "text(255)");
			AlterFields("hdDoctor", "practice", "text(255)");
			AlterFields("hdDoctor", "title", "text(255)");
			AlterFields("hdDoctor", "creds", "text(255)");
			AlterFields("hdDoctor", "doctype", "text(255)");
			db.Close();
		}

		private bool FieldExists(string tablename, string fieldname)
		{
			bool exists = true;

			try
			{
				// Existence is probed by running a select on the column; any exception, whether
				// from a missing table, a missing column or anything else, counts as absent.
				OleDbCommand cmd = new OleDbCommand("select " + fieldname + " from " + tablename,db);
				cmd.ExecuteNonQuery();
			}
			catch(Exception err)
			{
				exists = false;
				result = err.Message;
			}

			return exists;
		}

		private bool TableExists(string tablename)
		{
			bool exists = true;

			try
			{
				OleDbCommand cmd = new OleDbCommand("select * from " + tablename,db);
				cmd.ExecuteNonQuery();
			}
			catch(Exception err)
			{
				exists = false;
				result = err.Message;
			}

			return exists;
		}

		private bool CreateField(string tablename, string fieldname)
		{
			OleDbCommand dbq = new OleDbCommand();

			dbq.Connection = db;
			bool exists = false;
			string sql;

			// Every added column is text(255); the return value is true only when the alter
			// statement succeeds.
			sql = "alter table " + tablename + " add column " + fieldname + " text(255)";
			dbq.CommandText = sql;
			try
			{
				dbq.ExecuteNonQuery();
				exists = true;
			}
			catch
			{
				exists = false;
			}

			return exists;
		}

		private bool AlterFields(string tablename, string fieldname, string fieldsize)
		{
			OleDbCommand dbq = new OleDbCommand();

			dbq.Connection = db;
			bool exists = false;
			string sql;

			// fieldsize is appended as the full column type, so callers pass text such as
			// "text(255)".
			sql = "alter table " + tablename + " alter column " + fieldname + " " + fieldsize;
			dbq.CommandText = sql;
			try
			{
				dbq.ExecuteNonQuery();
				exists = true;
			}
			catch
			{
				exists = false;
			}

			return exists;
		}

		private bool CreateTable(string tablename)
		{
			OleDbCommand dbq = new OleDbCommand();
			OleDbDataReader dbr;
			System.Collections.ArrayList alSQL = new System.Collections.ArrayList();

			dbq.Connection = db;
			bool exists = false;

			// Builds a list of statements for the named table and runs them afterwards. An unknown
			// name queues nothing and returns false.
			switch (tablename)
			{
				case "hdNutrientInfo":
					dbq.CommandText = "create table hdNutrientInfo ([NDB_No] text(255) constraint pk_ndb_no primary key, [Long_Desc] text(200), [Shrt_Desc] text(255), [water] double, [energ_Kcal] int, [Protein] double, [Lipid_Tot] double, [Ash] double, [Carbohydrt] double, [Fiber_TD] double, [Sugar_Tot] double, [Calcium] int, [Iron] double, [Magnesium] double, [Phosphorus] double, [Potassium] double, [Sodium] int, [Zinc] double, [Copper] double, [Manganese] double, [Selenium] double, [Vit_C] double, [Thiamin] double, [Riboflavin] double, [Niacin] double, [Panto_Acid] double, [Vit_B6] double, [Folate_Tot] double, [Folic_acid] double, [Food_Folate] double, [Folate_DFE] double, [Choline, tot] double, [Vit_B12] double, [Vit_A_IU] int, [Vit_A_RAE] double, [Retinol] double, [Vit_E] double, [Vit_K] double, [Alpha_Carot] double, [Beta_Carot] double, [Beta_Crypt] double, [Lycopene] double, [Lut+Zea] double, [FA_Sat] double, [FA_Mono] double, [FA_Poly] double, [Cholestrl] int, [GmWt_1] double, [GmWt_Desc1] text(255), [GmWt_2] int, [Gmwt_Desc2] text(255), [refuse_Pct] int)";
					// This create runs outside any try, so its failure propagates through Run to
					// Main's catch.
					dbq.ExecuteNonQuery();
					// Copies every row from the same-named table in the data.db.blank file, using
					// Jet's bracketed external-database syntax.
					alSQL.Add("insert into hdNutrientInfo select * from [MS Access;Database=data.db.blank;pwd=DB_PASSWORD_PLACEHOLDER].[hdNutrientInfo];");
					break;

				case "hdEstrogen":
					alSQL.Add("create table hdEstrogen ([id] counter constraint pk_id primary key, [userid] int, [level] int, [datestamp] datetime)");

					dbq.CommandText = "select userid from hdUsers";
					// Queues five hdConfig rows for each user, so three users give one create plus
					// fifteen inserts.
					dbr = dbq.ExecuteReader();
					while (dbr.Read())
					{
						alSQL.Add("insert into hdConfig(userid, [option], val_int) values(" + dbr["userid"].ToString() + ", 'minestrogen', 0)");
						alSQL.Add("insert into hdConfig(userid, [option], val_int) values(" + dbr["userid"].ToString() + ", 'maxestrogen', 500)");
						alSQL.Add("insert into hdConfig(userid, [option], val_int) values(" + dbr["userid"].ToString() + ", 'estrogensections', 10)");
						alSQL.Add("insert into hdConfig(userid, [option], val_int) values(" + dbr["userid"].ToString() + ", 'goalestrogen', 0)");
						alSQL.Add("insert into hdConfig(userid, [option], val_int) values(" + dbr["userid"].ToString() + ", 'barestrogen', 0)");
					}
					// The reader is closed before the queued statements run, because the
					// connection cannot run another command while a reader is still open on it.
					dbr.Close();
					break;

				case "hdDiscussion":
					alSQL.Add("create table hdDiscussion ([pointid] counter constraint pk_id primary key, [userid] int, [apptid] int, [point] text(255), [notes] memo)");
					break;

				case "hdFatigue":
					alSQL.Add("create table hdFatigue ([id] counter constraint pk_id primary key, [userid] int, [fatiguelevel] int, [datestamp] datetime)");
					break;

				default:
					dbq.CommandText = "";
					break;
			}

			// Each statement runs in its own try, so one failure does not stop the rest. The
			// returned value reflects only the last statement.
			foreach (string sSQL in alSQL)
			{
				dbq.CommandText = sSQL;
				try
				{
					dbq.ExecuteNonQuery();
					exists = true;
				}
				catch
				{
					exists = false;
				}
			}

			return exists;
		}
	}
}
