using System;
using System.Windows.Forms;

namespace GalsaLia
{
	partial class MainForm
	{
		private System.ComponentModel.IContainer components = null;

		private TabControl tabs;
		private RichTextBox rtfContacts, rtfInsurance, rtfHistory, rtfDocNotes, rtfGalsaLia, rtfResearch, rtfRecommend, rtfEye;
		private ListBox lbSupplements, lbPrescriptions;
		private TextBox txtSuppName, txtSuppDosage, txtSuppDir, txtPrescName, txtDocName, txtDocPhone, txtPrescNo, txtPrescAmount, txtDirections, txtSideEffects, txtBackup, txtRestore;
		private NumericUpDown udSuppFreq, udUnit;
		private CheckBox chkSuppCurrent, chkCurrent, chkShowDateTime, chkBackupExit;
		private CheckBox chkPrnPersonal, chkPrnInsurance, chkPrnDoctor, chkPrnContacts, chkPrnHistory, chkPrnGalsaLia, chkPrnRecommend, chkPrnPrescriptions, chkPrnSupplements, chkPrnEyeExam, chkPrnResearch, chkPrnCalories, chkPrnRelease, chkPrnImmune;
		private Label Label39, Label40, Label41, Label42, Label46, Label7, Label8, Label10, Label13, Label22, Label36, Label38, Label23, Label92;
		private Button btnRemovePrescription, btnRenameEyeExam, btnRemoveEyeExam;
		private ComboBox cbEyeExamDate, cbDefaultFont, cbDefaultFontSize, cbPrinterFont, cbPrinterFontSize, cbColorScheme, cbSelectChart, cbSelectChart1, cbSelectChart2;
		private DateTimePicker dtAvgStart, dtAvgEnd, dtpCalPrintStart, dtReleaseStart;
		private ListView lvWeight, lvEstrogen, lvCalories;
		private Label lblAvgCalories;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose();
			base.Dispose(disposing);
		}

		private TabPage Page(string text)
		{
			TabPage p = new TabPage(text);
			tabs.TabPages.Add(p);
			return p;
		}

		private static T Add<T>(Control parent, T c, string name, string text, int x, int y, int w, int h) where T : Control
		{
			c.Name = name;
			if (text != null)
				c.Text = text;
			c.SetBounds(x, y, w, h);
			parent.Controls.Add(c);
			return c;
		}

		private RichTextBox RtfPage(string text, string name)
		{
			RichTextBox r = Add(Page(text), new RichTextBox(), name, null, 0, 0, 0, 0);
			r.Dock = DockStyle.Fill;
			return r;
		}

		private void InitializeComponent()
		{
			tabs = new TabControl();
			tabs.Dock = DockStyle.Fill;
			SuspendLayout();

			rtfContacts = RtfPage("Contacts", "rtfContacts");
			rtfInsurance = RtfPage("Insurance", "rtfInsurance");
			rtfHistory = RtfPage("History", "rtfHistory");
			rtfDocNotes = RtfPage("Doctor Notes", "rtfDocNotes");
			rtfGalsaLia = RtfPage("GalsaLia!", "rtfGalsaLia");
			rtfResearch = RtfPage("Research", "rtfResearch");
			rtfRecommend = RtfPage("Recommendations", "rtfRecommend");

			TabPage p = Page("Eye Exams");
			cbEyeExamDate = Add(p, new ComboBox(), "cbEyeExamDate", null, 8, 8, 300, 21);
			cbEyeExamDate.DropDownStyle = ComboBoxStyle.DropDownList;
			cbEyeExamDate.SelectedIndexChanged += new EventHandler(cbEyeExamDate_SelectedIndexChanged);
			btnRenameEyeExam = Add(p, new Button(), "btnRenameEyeExam", "Rename", 316, 8, 80, 23);
			btnRemoveEyeExam = Add(p, new Button(), "btnRemoveEyeExam", "Remove", 400, 8, 80, 23);
			btnRenameEyeExam.Enabled = btnRemoveEyeExam.Enabled = false;
			rtfEye = Add(p, new RichTextBox(), "rtfEye", null, 8, 40, 600, 360);

			p = Page("Supplements");
			lbSupplements = Add(p, new ListBox(), "lbSupplements", null, 8, 8, 200, 380);
			lbSupplements.SelectedIndexChanged += new EventHandler(lbSupplements_SelectedIndexChanged);
			Label39 = Add(p, new Label(), "Label39", "Supplement:", 220, 8, 120, 20);
			txtSuppName = Add(p, new TextBox(), "txtSuppName", null, 340, 8, 260, 20);
			Label40 = Add(p, new Label(), "Label40", "Dosage:", 220, 36, 120, 20);
			txtSuppDosage = Add(p, new TextBox(), "txtSuppDosage", null, 340, 36, 260, 20);
			Label41 = Add(p, new Label(), "Label41", "Times a day:", 220, 64, 120, 20);
			udSuppFreq = Add(p, new NumericUpDown(), "udSuppFreq", null, 340, 64, 60, 20);
			Label42 = Add(p, new Label(), "Label42", "Directions:", 220, 92, 120, 20);
			txtSuppDir = Add(p, new TextBox(), "txtSuppDir", null, 340, 92, 260, 80);
			txtSuppDir.Multiline = true;
			Label46 = Add(p, new Label(), "Label46", "Taking now:", 220, 180, 120, 20);
			chkSuppCurrent = Add(p, new CheckBox(), "chkSuppCurrent", "", 340, 180, 20, 20);

			p = Page("Prescriptions");
			lbPrescriptions = Add(p, new ListBox(), "lbPrescriptions", null, 8, 8, 200, 350);
			lbPrescriptions.SelectedIndexChanged += new EventHandler(lbPrescriptions_SelectedIndexChanged);
			btnRemovePrescription = Add(p, new Button(), "btnRemovePrescription", "Remove", 8, 364, 80, 23);
			Label7 = Add(p, new Label(), "Label7", "Prescription:", 220, 8, 120, 20);
			txtPrescName = Add(p, new TextBox(), "txtPrescName", null, 340, 8, 260, 20);
			Label8 = Add(p, new Label(), "Label8", "Doctor:", 220, 36, 120, 20);
			txtDocName = Add(p, new TextBox(), "txtDocName", null, 340, 36, 260, 20);
			Label10 = Add(p, new Label(), "Label10", "Phone:", 220, 64, 120, 20);
			txtDocPhone = Add(p, new TextBox(), "txtDocPhone", null, 340, 64, 260, 20);
			Label13 = Add(p, new Label(), "Label13", "Prescription no.:", 220, 92, 120, 20);
			txtPrescNo = Add(p, new TextBox(), "txtPrescNo", null, 340, 92, 260, 20);
			Label22 = Add(p, new Label(), "Label22", "Amount:", 220, 120, 120, 20);
			txtPrescAmount = Add(p, new TextBox(), "txtPrescAmount", null, 340, 120, 160, 20);
			Label36 = Add(p, new Label(), "Label36", "Unit:", 220, 148, 120, 20);
			udUnit = Add(p, new NumericUpDown(), "udUnit", null, 340, 148, 60, 20);
			Label38 = Add(p, new Label(), "Label38", "Directions:", 220, 176, 120, 20);
			txtDirections = Add(p, new TextBox(), "txtDirections", null, 340, 176, 260, 60);
			Label23 = Add(p, new Label(), "Label23", "Side effects:", 220, 244, 120, 20);
			txtSideEffects = Add(p, new TextBox(), "txtSideEffects", null, 340, 244, 260, 60);
			txtDirections.Multiline = txtSideEffects.Multiline = true;
			Label92 = Add(p, new Label(), "Label92", "Taking now:", 220, 312, 120, 20);
			chkCurrent = Add(p, new CheckBox(), "chkCurrent", "", 340, 312, 20, 20);

			p = Page("Diet Diary");
			chkShowDateTime = Add(p, new CheckBox(), "chkShowDateTime", "Show date and time", 8, 8, 200, 20);
			dtAvgStart = Add(p, new DateTimePicker(), "dtAvgStart", null, 8, 36, 200, 20);
			dtAvgEnd = Add(p, new DateTimePicker(), "dtAvgEnd", null, 216, 36, 200, 20);
			lblAvgCalories = Add(p, new Label(), "lblAvgCalories", null, 424, 36, 200, 20);
			lvCalories = Add(p, new ListView(), "lvCalories", null, 8, 64, 408, 316);
			lvCalories.Columns.Add("Calories", 100);
			lvCalories.Columns.Add("Date", 200);
			lvCalories.View = View.Details;
			chkShowDateTime.CheckedChanged += (s, e) => LoadCalorieChart();
			dtAvgStart.ValueChanged += (s, e) => CalculateCalories();
			dtAvgEnd.ValueChanged += (s, e) => CalculateCalories();

			p = Page("Charts");
			string[] charts = { "Line Chart", "Bar Chart" };
			cbSelectChart = Add(p, new ComboBox(), "cbSelectChart", null, 8, 8, 150, 21);
			cbSelectChart1 = Add(p, new ComboBox(), "cbSelectChart1", null, 316, 8, 150, 21);
			cbSelectChart2 = Add(p, new ComboBox(), "cbSelectChart2", null, 8, 360, 150, 21);
			foreach (ComboBox cb in new ComboBox[] { cbSelectChart, cbSelectChart1, cbSelectChart2 })
			{
				cb.DropDownStyle = ComboBoxStyle.DropDownList;
				cb.Items.AddRange(charts);
			}
			lvWeight = Add(p, new ListView(), "lvWeight", null, 8, 36, 300, 316);
			lvWeight.Columns.Add("Weight");
			lvWeight.Columns.Add("Date");
			lvEstrogen = Add(p, new ListView(), "lvEstrogen", null, 316, 36, 300, 316);
			lvEstrogen.Columns.Add("Level");
			lvEstrogen.Columns.Add("Date");
			lvWeight.View = lvEstrogen.View = View.Details;

			p = Page("Print");
			chkPrnPersonal = Add(p, new CheckBox(), "chkPrnPersonal", "Personal", 8, 8, 180, 20);
			chkPrnInsurance = Add(p, new CheckBox(), "chkPrnInsurance", "Insurance", 8, 32, 180, 20);
			chkPrnDoctor = Add(p, new CheckBox(), "chkPrnDoctor", "Doctor", 8, 56, 180, 20);
			chkPrnContacts = Add(p, new CheckBox(), "chkPrnContacts", "Contacts", 8, 80, 180, 20);
			chkPrnHistory = Add(p, new CheckBox(), "chkPrnHistory", "History", 8, 104, 180, 20);
			chkPrnGalsaLia = Add(p, new CheckBox(), "chkPrnGalsaLia", "GalsaLia!", 8, 128, 180, 20);
			chkPrnRecommend = Add(p, new CheckBox(), "chkPrnRecommend", "Recommendations", 8, 152, 180, 20);
			chkPrnPrescriptions = Add(p, new CheckBox(), "chkPrnPrescriptions", "Prescriptions", 200, 8, 180, 20);
			chkPrnSupplements = Add(p, new CheckBox(), "chkPrnSupplements", "Supplements", 200, 32, 180, 20);
			chkPrnEyeExam = Add(p, new CheckBox(), "chkPrnEyeExam", "Eye Exams", 200, 56, 180, 20);
			chkPrnResearch = Add(p, new CheckBox(), "chkPrnResearch", "Research", 200, 80, 180, 20);
			chkPrnCalories = Add(p, new CheckBox(), "chkPrnCalories", "Calories from", 200, 104, 180, 20);
			dtpCalPrintStart = Add(p, new DateTimePicker(), "dtpCalPrintStart", null, 390, 104, 200, 20);
			chkPrnRelease = Add(p, new CheckBox(), "chkPrnRelease", "Release from", 200, 128, 180, 20);
			dtReleaseStart = Add(p, new DateTimePicker(), "dtReleaseStart", null, 390, 128, 200, 20);
			chkPrnImmune = Add(p, new CheckBox(), "chkPrnImmune", "Immune", 200, 152, 180, 20);

			p = Page("Options");
			string[] sizes = { "8", "9", "10", "11", "12", "14", "16", "18", "20", "24" };
			cbDefaultFont = Add(p, new ComboBox(), "cbDefaultFont", null, 8, 8, 250, 21);
			cbDefaultFontSize = Add(p, new ComboBox(), "cbDefaultFontSize", null, 266, 8, 60, 21);
			cbPrinterFont = Add(p, new ComboBox(), "cbPrinterFont", null, 8, 36, 250, 21);
			cbPrinterFontSize = Add(p, new ComboBox(), "cbPrinterFontSize", null, 266, 36, 60, 21);
			cbDefaultFontSize.Items.AddRange(sizes);
			cbPrinterFontSize.Items.AddRange(sizes);
			txtBackup = Add(p, new TextBox(), "txtBackup", null, 8, 64, 318, 20);
			txtRestore = Add(p, new TextBox(), "txtRestore", null, 8, 92, 318, 20);
			chkBackupExit = Add(p, new CheckBox(), "chkBackupExit", "Back up on exit", 8, 120, 200, 20);
			cbColorScheme = Add(p, new ComboBox(), "cbColorScheme", null, 8, 148, 150, 21);
			cbColorScheme.Items.AddRange(new string[] { "Blue", "Olive", "Silver" });

			ClientSize = new System.Drawing.Size(640, 440);
			Controls.Add(tabs);
			Name = "MainForm";
			Text = "GalsaLia!";
			Load += new EventHandler(MainForm_Load);
			FormClosing += new FormClosingEventHandler(MainForm_FormClosing);
			ResumeLayout(false);
		}
	}
}
