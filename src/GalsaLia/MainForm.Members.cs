using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using SelviTix;

namespace GalsaLia
{
	// The fields and joins of the main window: what it loads when it opens and saves when it
	// closes.
	public partial class MainForm
	{
		private int UserID;
		private int LastSuppIndex = -1;
		private int LastPrescIndex = -1;
		private bool changingtext = false;
		private CultureInfo _ci;
		private Settings settings;
		private Recommendation recommendation;

		public MainForm()
		{
			InitializeComponent();
		}

		private void MainForm_Load(object sender, EventArgs e)
		{
			_ci = CultureInfo.CurrentCulture;

			// The window shows the first user of the data file.
			SysDB db = new SysDB();
			OleDbDataReader reader = db.GetReader("select userid from hdUsers order by userid");
			if (reader.Read())
				UserID = Convert.ToInt32(reader["userid"]);
			reader.Close();
			db.CloseConnection();

			settings = new Settings(UserID);
			LoadOptions();
			LoadSupplements();
			LoadPrescriptions();
			LoadEyeExam();
			LoadRecommend();
			LoadDiet();
			LoadPrint();
			LoadChart();
			LoadWeightChart();
			LoadEstrogenChart();
		}

		private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			SaveSupplement();
			SavePrescription();
			SaveEyeExam();
			SaveRecommend(recommendation);
			SaveDiet();
			SavePrint();
			SaveOptions();
		}

		// The newest recommendation is the one shown and saved.
		private void LoadRecommend()
		{
			SysDB db = new SysDB();
			OleDbCommand cmd = db.GetCommand("select id, title, datestamp, notes from hdRecommendations where userid = @userid order by datestamp desc");
			cmd.Parameters.AddWithValue("@userid", UserID);
			OleDbDataReader reader = cmd.ExecuteReader();

			if (reader.Read())
			{
				recommendation = new Recommendation(Convert.ToInt32(reader["id"]), reader["title"].ToString(), Convert.ToDateTime(reader["datestamp"], _ci), reader["notes"].ToString());
				rtfRecommend.Rtf = recommendation.Notes;
			}

			reader.Close();
			db.CloseConnection();
		}

		private void cbEyeExamDate_SelectedIndexChanged(object sender, EventArgs e)
		{
			Symptom s = (Symptom) cbEyeExamDate.SelectedItem;

			if (s != null)
				rtfEye.Rtf = s.Notes;
		}

		// The diary's entries, newest first, dated with their time when the box asks for it.
		private void LoadCalorieChart()
		{
			SysDB db = new SysDB();
			lvCalories.Items.Clear();
			OleDbCommand cmd = db.GetCommand("select calories, datestamp from hdCalories where userid = @userid order by datestamp desc");
			cmd.Parameters.AddWithValue("@userid", UserID);
			OleDbDataReader reader = cmd.ExecuteReader();

			while (reader.Read())
			{
				ListViewItem l = new ListViewItem(reader["calories"].ToString());
				l.SubItems.Add(Strings.FormatDateTime(Convert.ToDateTime(reader["datestamp"], _ci), chkShowDateTime.Checked ? DateFormat.GeneralDate : DateFormat.ShortDate));
				lvCalories.Items.Add(l);
			}

			reader.Close();
			db.CloseConnection();
		}

		// The daily totals between the two dates, averaged over the days that have entries: all
		// the calories over the number of those days.
		private void CalculateCalories()
		{
			SysDB db = new SysDB();
			OleDbCommand cmd = db.GetCommand("select calories, datestamp from hdCalories where userid = @userid and datestamp >= @start and datestamp < @end");
			cmd.Parameters.AddWithValue("@userid", UserID);
			cmd.Parameters.AddWithValue("@start", dtAvgStart.Value.Date);
			cmd.Parameters.AddWithValue("@end", dtAvgEnd.Value.Date.AddDays(1));
			OleDbDataReader reader = cmd.ExecuteReader();
			HashSet<DateTime> days = new HashSet<DateTime>();
			int total = 0;

			while (reader.Read())
			{
				days.Add(Convert.ToDateTime(reader["datestamp"], _ci).Date);
				total += Convert.ToInt32(reader["calories"]);
			}

			reader.Close();
			db.CloseConnection();
			lblAvgCalories.Text = "Average daily calories: " + (days.Count == 0 ? 0 : Math.Round((double) total / days.Count));
		}

		private void SetRTFFont(Font ft)
		{
			foreach (RichTextBox r in new RichTextBox[] { rtfContacts, rtfInsurance, rtfRecommend, rtfHistory, rtfDocNotes, rtfEye, rtfGalsaLia, rtfResearch })
				r.Font = ft;
		}

		// Lists the installed font families and shows the chosen one.
		private void LoadFonts(ComboBox cb, string font)
		{
			cb.Items.Clear();

			foreach (FontFamily f in FontFamily.Families)
				cb.Items.Add(f.Name);

			cb.Text = font;
		}
	}
}
