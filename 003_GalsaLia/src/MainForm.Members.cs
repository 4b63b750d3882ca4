using System;
using System.Data.OleDb;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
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

		// The food diary's table and the calorie chart are not part of this program's files, so
		// there is nothing here to chart or add up.
		private void LoadCalorieChart()
		{
		}

		private void CalculateCalories()
		{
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
