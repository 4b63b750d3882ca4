/*
 * Drives the real MainForm against one shared data file, which Install rebuilds at the start of
 * each test so no test depends on another's data. Open shows a new window, which raises Load and
 * reads the file. Close raises FormClosing, which writes it, so reopening shows what was saved.
 * Controls are reached by the names the designer gives them, and the file is checked directly
 * through Value.
 */
using System;
using System.IO;
using System.Windows.Forms;
using static GalsaLia.Tests.Tests;

namespace GalsaLia.Tests
{
	// Each tab of the main window: edited, saved when the window closes (or on a new selection),
	// and shown again when the window opens anew, on data.db beside this program.
	public static class MainFormTests
	{
		private static readonly string Data = Path.Combine(Folder, "data.db");

		// The data file as the installer leaves it: blank, one user, updated.
		private static void Install()
		{
			NewData(Data);
			// The updater runs directly here rather than through its Main, bringing the blank file
			// to the schema the window expects.
			new DBUpdater.DatabaseUpdater(Data).Run();
		}

		private static MainForm Open()
		{
			MainForm f = new MainForm();
			f.Show();
			return f;
		}

		private static T Get<T>(Form f, string name) where T : Control
		{
			// Find searches the nested tab pages too. A name with no control throws on the index
			// instead of returning null.
			return (T) f.Controls.Find(name, true)[0];
		}

		public static void SupplementsSaveOnSelectionAndOnClose()
		{
			Install();
			Query(Data, "insert into hdSupplements(userid, vitamin, dosage, frequency, directions, current) values(1, @p0, '1 mg', 1, '', 1)", "Zinc");
			Query(Data, "insert into hdSupplements(userid, vitamin, dosage, frequency, directions, current) values(1, @p0, '2 mg', 2, '', 0)", "Iron");
			MainForm f = Open();
			ListBox lb = Get<ListBox>(f, "lbSupplements");
			Check(!Get<TextBox>(f, "txtSuppName").Enabled, "nothing selected, fields off");
			lb.SelectedIndex = 0;
			Get<TextBox>(f, "txtSuppDosage").Text = "5 mg";
			// Selecting Iron has to store Zinc's edit first, because the next check reads it from
			// the file.
			lb.SelectedIndex = 1;
			Check((string) Value(Data, "select dosage as v from hdSupplements where vitamin = @p0", "Zinc") == "5 mg", "saved when another is selected");
			Check(Get<NumericUpDown>(f, "udSuppFreq").Value == 2, "the selected one is shown");
			Get<TextBox>(f, "txtSuppName").Text = "Iron II";
			f.Close();
			f = Open();
			Check(Get<ListBox>(f, "lbSupplements").Items[1].ToString() == "Iron II", "saved on close");
			f.Close();
		}

		public static void PrescriptionsSaveOnClose()
		{
			Install();
			Query(Data, "insert into hdPrescriptions(userid, drugname, drname, drugstore, prescno, amount, unit, directions, current, sideeffects) values(1, @p0, 'Dr. Lee', '555', '12', '30', 1, '', 1, '')", "Aspirin");
			MainForm f = Open();
			Check(Get<Button>(f, "btnRemovePrescription").Enabled, "remove offered");
			Get<ListBox>(f, "lbPrescriptions").SelectedIndex = 0;
			Get<TextBox>(f, "txtSideEffects").Text = "Drowsy";
			f.Close();
			f = Open();
			Get<ListBox>(f, "lbPrescriptions").SelectedIndex = 0;
			// txtDocName shows the drname column, which was never edited and must survive the
			// save.
			Check(Get<TextBox>(f, "txtSideEffects").Text == "Drowsy" && Get<TextBox>(f, "txtDocName").Text == "Dr. Lee", "side effects saved");
			f.Close();
		}

		// A new entry is dated now in the current culture's text, which reads back as today.
		public static void EyeExamNotesAreAddedThenUpdated()
		{
			AddedThenUpdated("rtfEye", "hdOptometry", f =>
			{
				ComboBox cb = Get<ComboBox>(f, "cbEyeExamDate");
				Check(cb.Items.Count == 1 && ((Symptom) cb.Items[0]).DateStamp.Date == DateTime.Today, "one exam, dated today");
			});
		}

		public static void RecommendationIsAddedThenUpdated()
		{
			AddedThenUpdated("rtfRecommend", "hdRecommendations", f => { });
		}

		// Notes written in a new data file are saved on closing, shown again, and a second edit
		// updates the same row.
		private static void AddedThenUpdated(string box, string table, Action<MainForm> reopened)
		{
			Install();
			MainForm f = Open();
			// Setting Text on a RichTextBox fills its Rtf, so the saved notes are RTF, which is
			// why the checks below use Contains rather than equality.
			Get<RichTextBox>(f, box).Text = "First note";
			f.Close();
			f = Open();
			reopened(f);
			Check(Get<RichTextBox>(f, box).Text.Contains("First note"), "shown again");
			Get<RichTextBox>(f, box).Text = "Second note";
			f.Close();
			// A count of one means the second close updated the row the first close added instead
			// of inserting another.
			Check(Convert.ToInt32(Value(Data, "select count(*) as v from " + table)) == 1 && ((string) Value(Data, "select notes as v from " + table)).Contains("Second note"), "updated in place");
		}

		public static void DietDiaryKeepsShowDateTime()
		{
			Install();
			MainForm f = Open();
			Get<CheckBox>(f, "chkShowDateTime").Checked = true;
			f.Close();
			f = Open();
			Check(Get<CheckBox>(f, "chkShowDateTime").Checked, "kept");
			f.Close();
		}

		// Two entries on one day and one the next count as two days; one before the range is only
		// listed.
		public static void DietDiaryListsAndAveragesDailyTotals()
		{
			Install();
			DateTime day = DateTime.Today.AddDays(-2);
			// Daily totals come to 1800 two days ago and 2200 yesterday, while the 2500 entry two
			// months back is expected to fall outside the averaging range.
			foreach (object[] entry in new object[][] { new object[] { 800, day.AddHours(8) }, new object[] { 1000, day.AddHours(12) }, new object[] { 2200, day.AddDays(1) }, new object[] { 2500, day.AddMonths(-2) } })
				Query(Data, "insert into hdCalories(userid, calories, datestamp) values(1, @p0, @p1)", entry);
			MainForm f = Open();
			ListView lv = Get<ListView>(f, "lvCalories");
			// Item 1 is the 1000 entry at noon. Item 0 sits at midnight, where a general date
			// shows no time, so it could not show the time being added.
			string date = lv.Items[1].SubItems[1].Text;
			Check(lv.Items.Count == 4 && lv.Items[0].Text == "2200" && lv.Items[3].Text == "2500", "newest first");
			// The average is (800 + 1000 + 2200) / 2 days = 2000. Dividing by the three entries
			// instead would give 1333.
			Check(Get<Label>(f, "lblAvgCalories").Text == "Average daily calories: 2000", Get<Label>(f, "lblAvgCalories").Text);
			// Checking the box reloads this same ListView through CheckedChanged, so lv sees the
			// new text.
			Get<CheckBox>(f, "chkShowDateTime").Checked = true;
			Check(lv.Items[1].SubItems[1].Text.StartsWith(date) && lv.Items[1].SubItems[1].Text.Length > date.Length, "with its time");
			f.Close();
		}

		public static void PrintSelectionIsKept()
		{
			Install();
			MainForm f = Open();
			foreach (string name in new string[] { "chkPrnPersonal", "chkPrnDoctor", "chkPrnPrescriptions" })
				Get<CheckBox>(f, name).Checked = true;
			f.Close();
			// The codes follow the boxes' order on the Print tab (Personal 0, Doctor 2,
			// Prescriptions 7) and are joined by |.
			Check((string) Value(Data, "select val_text as v from hdConfig where [option] = 'lastprint'") == "0|2|7", "codes saved");
			f = Open();
			Check(Get<CheckBox>(f, "chkPrnDoctor").Checked && !Get<CheckBox>(f, "chkPrnInsurance").Checked, "shown again");
			f.Close();
		}

		// A code that the window doesn't know is skipped; an empty selection checks nothing.
		public static void PrintSkipsUnknownCodes()
		{
			Install();
			Query(Data, "insert into hdConfig(userid, [option], val_text) values(1, 'lastprint', @p0)", "99|3");
			MainForm f = Open();
			// Code 3 is the fourth box, Contacts.
			Check(Get<CheckBox>(f, "chkPrnContacts").Checked && !Get<CheckBox>(f, "chkPrnImmune").Checked, "3 checked");
			Get<CheckBox>(f, "chkPrnContacts").Checked = false;
			f.Close();
			// With every box cleared, the saved value is an empty string rather than a missing
			// row.
			Check((string) Value(Data, "select val_text as v from hdConfig where [option] = 'lastprint'") == "", "nothing selected");
		}

		public static void OptionsAreKeptAndSetTheFont()
		{
			Install();
			MainForm f = Open();
			Get<ComboBox>(f, "cbDefaultFontSize").Text = "14";
			Get<TextBox>(f, "txtBackup").Text = "/backups";
			Get<CheckBox>(f, "chkBackupExit").Checked = true;
			f.Close();
			f = Open();
			Check(Get<ComboBox>(f, "cbDefaultFontSize").Text == "14" && Get<TextBox>(f, "txtBackup").Text == "/backups" && Get<CheckBox>(f, "chkBackupExit").Checked, "kept");
			// rtfHistory stands for the notes boxes, which SetRTFFont sets together.
			Check(Get<RichTextBox>(f, "rtfHistory").Font.Size == 14, "the notes use the font");
			f.Close();
		}

		public static void ChartsListNewestFirst()
		{
			Install();
			// The timestamps are stored as text, and the Tag's DateTime below has to match the
			// stored time exactly.
			Query(Data, "insert into hdWeight(userid, weight, datestamp) values(1, 150.5, @p0)", "2026-01-01 08:00:00");
			Query(Data, "insert into hdWeight(userid, weight, datestamp) values(1, 148, @p0)", "2026-02-01 08:00:00");
			Query(Data, "insert into hdEstrogen(userid, [level], datestamp) values(1, 120, @p0)", "2026-03-01 08:00:00");
			MainForm f = Open();
			ListView w = Get<ListView>(f, "lvWeight"), e = Get<ListView>(f, "lvEstrogen");
			// Ordering is by date, so the later 148 precedes 150.5, and 150.5 shows the decimal
			// weight is kept whole.
			Check(w.Items.Count == 2 && w.Items[0].Text == "148" && w.Items[1].Text == "150.5", "weights, newest first");
			Check(e.Items.Count == 1 && e.Items[0].Text == "120" && ((EstrogenClass) e.Items[0].Tag).DateStamp == new DateTime(2026, 3, 1, 8, 0, 0), "estrogen level");
			// Index 0 is Line Chart, the first of the two kinds each chart box lists.
			Check(Get<ComboBox>(f, "cbSelectChart2").SelectedIndex == 0, "chart kind chosen");
			f.Close();
		}
	}
}
