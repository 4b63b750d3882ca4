/*
 * Runs the DBUpdater program through its entry point on throwaway folders, each made by OldData
 * under the temp directory so the test program's own data.db is untouched. Run changes the
 * process's current directory, which Tests.Main sets back before each test. Run returns its
 * folder, so an /update and a /restore can be chained. Results are read back with Value, which
 * returns null when a query yields no row.
 */
using System;
using System.IO;
using static GalsaLia.Tests.Tests;

namespace GalsaLia.Tests
{
	// DBUpdater's /update and /restore, run through its Main in a folder of their own.
	public static class DBUpdaterTests
	{
		private static string Run(string folder, params string[] args)
		{
			Environment.CurrentDirectory = folder;
			// Invoking the entry point runs Main inside this process, and a nonzero exit code
			// fails the test.
			Check((int) typeof(DBUpdater.DatabaseUpdater).Assembly.EntryPoint.Invoke(null, new object[] { args }) == 0, "exit code 0");
			return folder;
		}

		// An old data file with two users and no hdNutrientInfo, beside a blank file with one food.
		private static string OldData()
		{
			string folder = Path.Combine(Path.GetTempPath(), "dbupdater-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			// The folder holds exactly these two files, which UpdateOfAMissingFileDoesNothing
			// counts on.
			string data = Path.Combine(folder, "data.db"), blank = data + ".blank";
			NewData(data);
			Query(data, "insert into hdUsers(username) values(@p0)", "second");
			Query(data, "insert into hdDoctor(userid, firstname) values(1, @p0)", "Ann");
			Query(data, "drop table hdNutrientInfo");
			File.Copy(Path.Combine(Folder, "data.db.blank"), blank);
			Query(blank, "insert into hdNutrientInfo(NDB_No, Long_Desc, energ_Kcal) values(@p0, @p1, @p2)", "01001", "Butter", 717);
			return folder;
		}

		public static void UpdateBacksUpAndBringsTheFileUpToDate()
		{
			string folder = Run(OldData(), "/update", "data.db");
			string update = Path.Combine(folder, "data.db.update");
			Check(Directory.GetFiles(folder, "data.db.backup.*").Length == 1 && !File.Exists(Path.Combine(folder, "data.db")), "backed up and moved to .update");
			Check((string) Value(update, "select Long_Desc as v from hdNutrientInfo where NDB_No = @p0", "01001") == "Butter", "foods copied from the blank file");
			Check(Convert.ToInt32(Value(update, "select count(*) as v from hdConfig")) == 10, "five estrogen options for each user");
			Check(Convert.ToInt32(Value(update, "select val_int as v from hdConfig where userid = 2 and [option] = @p0", "maxestrogen")) == 500, "maxestrogen 500");
			foreach (string table in new string[] { "hdEstrogen", "hdDiscussion", "hdFatigue" })
				Check(Value(update, "select count(*) as v from " + table) != null, table + " created");
			// Null means no row came back, but the select only runs if the column exists, so
			// passing shows the column was added.
			Check(Value(update, "select resolution as v from hdPain") == null, "hdPain.resolution added");
			// The sql column of sqlite_master holds the table's create statement, the one place
			// the declared widths appear.
			string doctor = (string) Value(update, "select sql as v from sqlite_master where name = @p0", "hdDoctor");
			Check(doctor.Contains("[firstname] text(255)") && doctor.Contains("[doctype] text(255)"), "hdDoctor columns widened: " + doctor);
			Check((string) Value(update, "select firstname as v from hdDoctor") == "Ann", "hdDoctor rows kept");
		}

		// A file that is already up to date gets no second set of options.
		public static void UpdateLeavesTablesThatExist()
		{
			// After update and restore, data.db is already updated, so the second update has to
			// find its tables and options in place.
			string folder = Run(Run(OldData(), "/update", "data.db"), "/restore", "data.db");
			Run(folder, "/update", "data.db");
			Check(Convert.ToInt32(Value(Path.Combine(folder, "data.db.update"), "select count(*) as v from hdConfig")) == 10, "options not added again");
		}

		public static void RestorePutsTheUpdateOrElseTheBlankFileInPlace()
		{
			string folder = Run(Run(OldData(), "/update", "data.db"), "/restore", "data.db");
			string data = Path.Combine(folder, "data.db");
			Check(!File.Exists(data + ".update") && Convert.ToInt32(Value(data, "select count(*) as v from hdUsers")) == 2, "the updated file is data.db");
			// No .update file is left now, so restore falls back to the blank file, which has no
			// users.
			Run(folder, "/restore", "data.db");
			Check(!File.Exists(data + ".blank") && Convert.ToInt32(Value(data, "select count(*) as v from hdUsers")) == 0, "without an update the blank file is data.db");
		}

		public static void UpdateOfAMissingFileDoesNothing()
		{
			string folder = Run(OldData(), "/update", "none.db");
			// Only data.db and data.db.blank remain, so no backup and no .update were made.
			Check(Directory.GetFiles(folder).Length == 2, "no file made");
		}
	}
}
