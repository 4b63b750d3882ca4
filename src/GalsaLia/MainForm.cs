/*
 * Moves a user's health records between the form's controls and database tables through SysDB.
 * Most Load methods open a SysDB, read rows filtered by UserID into a list box, combo box or list
 * view, and close it. Save methods copy control values into the selected object and write an
 * update, or an insert when no row matches. Supplements and prescriptions share one set of detail
 * controls, and LastSuppIndex and LastPrescIndex record which list item those controls show, so a
 * selection change first writes back the previously shown item. Print choices are kept in hdConfig
 * as a pipe-separated list of section numbers, and options and the diet flag go through settings.
 */
using System;
using System.Data.OleDb;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using SelviTix;

namespace GalsaLia
{
	public partial class MainForm : System.Windows.Forms.Form
	{		
		/// <summary>
		/// With a non-null r, the editor's RTF replaces that row's notes, matched on both id and
		/// UserID, and r.Notes is updated in memory too. With a null r and non-empty plain text, a
		/// new row is inserted with a placeholder title and the current time. With a null r and an
		/// empty editor, nothing is written.
		/// </summary>
		private void SaveRecommend(Recommendation r)
		{
			if (r != null)
			{
				SysDB db = new SysDB();
				r.Notes = rtfRecommend.Rtf;
				
				// Doubling each single quote keeps the text inside the SQL string literal, so
				// "it's" is sent as 'it''s'.
				string s = "update hdRecommendations set notes = '" + r.Notes.Replace("'", "''") + "' where id = " + r.ID.ToString() + " and userid = " + UserID.ToString();
				
				db.Execute(s);
				db.CloseConnection();								
			}
			else if (rtfRecommend.Text != "")
			{
				SysDB db = new SysDB();				
				
				// DateTime.Now.ToString() formats the stamp in the current culture.
				string s = "insert into hdRecommendations(title, datestamp, notes, userid) values('(New Recommendation)', '" + DateTime.Now.ToString() + "', '" + rtfRecommend.Rtf.Replace("'", "''") + "', " + UserID.ToString() + ")";
				
				db.Execute(s);
				db.CloseConnection();								
			}
		}
		

		#region Supplements
		
		/// <summary>
		/// Rebuilds the supplement list for UserID, then restores the selection to LastSuppIndex.
		/// That value must be -1 or below the new item count, because ListBox rejects any other
		/// index.
		/// </summary>
		private void LoadSupplements()
		{			
			SysDB db = new SysDB();
			
			lbSupplements.Items.Clear();
			
			OleDbDataReader reader;
			
			string sql = "select * from hdSupplements where userid = " + UserID.ToString();
			
			reader = db.GetReader(sql);
			
			while (reader.Read())
			{
				// Each list item is a Supplement object, so SelectedItem and Items[i] can be cast
				// back to Supplement elsewhere in this form.
				lbSupplements.Items.Add(new Supplement(Convert.ToInt32(reader["id"]), 
				                                       reader["vitamin"].ToString(),
				                                       reader["dosage"].ToString(),
				                                       Convert.ToInt32(reader["frequency"]),
				                                       reader["directions"].ToString(),
				                                       Convert.ToBoolean(reader["current"])));
			}
			
			reader.Close();
			db.CloseConnection();
			
			lbSupplements.SelectedIndex = LastSuppIndex;
			
			// With nothing selected, the detail controls are disabled and blanked so they don't
			// show a stale entry.
			if (lbSupplements.SelectedIndex < 0)
				DisableSupp();
		}
		
		/// <summary>
		/// Copies the detail controls into the selected Supplement before saving. When nothing is
		/// selected, s is null and the overload writes nothing.
		/// </summary>
		private void SaveSupplement()
		{
			Supplement s;
			
			s = (Supplement) lbSupplements.SelectedItem;
			
			if (s != null)
			{
				s.Current = chkSuppCurrent.Checked;
				s.SupplementName = txtSuppName.Text;
				s.Dosage = txtSuppDosage.Text;
				// The up-down's Value is a decimal. Convert.ToInt32 rounds it to the nearest
				// integer, with halves going to the even number.
				s.Frequency = Convert.ToInt32(udSuppFreq.Value);
				s.Directions = txtSuppDir.Text;
			}
			
			SaveSupplement(s);
		}
		
		/// <summary>
		/// Upserts the supplement. It looks up a row with the object's ID for this user, updates
		/// that row if one exists, and otherwise inserts one. The insert lists no id column.
		/// </summary>
		private void SaveSupplement(Supplement s)
		{
			if (s != null)
			{
				SysDB db = new SysDB();
				
				OleDbDataReader reader;
				
				string sql = "select * from hdSupplements where [id] = " + s.ID.ToString() + " and userid = " + UserID.ToString();
				
				reader = db.GetReader(sql);
				
				if (reader.Read() == false)
				{
					// Convert.ToInt32 on a bool gives 1 or 0, which is what the current column
					// receives.
					sql = "insert into hdSupplements(vitamin, dosage, frequency, directions, current, [userid]) values('" +
						s.SupplementName.Replace("'", "''") + "', '" +
						s.Dosage.Replace("'", "''") +  "', " +
						s.Frequency.ToString() + ", '" +
						s.Directions.Replace("'", "''") +  "', " + 
						Convert.ToInt32(s.Current).ToString() + ", " +
						UserID.ToString() + ")";
				}
				else
				{
					sql = "update hdSupplements set vitamin = '" + 
						s.SupplementName.Replace("'", "''") + "', dosage = '" +
						s.Dosage.Replace("'", "''") + "', frequency = " +
						s.Frequency.ToString() + ", directions = '" +
						s.Directions.Replace("'", "''") + "', [current] = " +
						Convert.ToInt32(s.Current).ToString() +	" where [id] = " +
						reader["id"].ToString() + " and [userid] = " +
						UserID.ToString();
				}
				
				reader.Close();
				
				db.Execute(sql);
				db.CloseConnection();					
			}
		}

		#endregion
		
		#region Prescriptions
		
		/// <summary>
		/// Same reload as LoadSupplements, for prescriptions. It also enables the remove button
		/// only while the list has at least one entry.
		/// </summary>
		private void LoadPrescriptions()
		{	
			SysDB db = new SysDB();
			
			lbPrescriptions.Items.Clear();
			
			OleDbDataReader reader;
			
			string sql = "select * from hdPrescriptions where [userid] = " + UserID.ToString();
			
			reader = db.GetReader(sql);
			
			while (reader.Read())
			{
				// The drugstore column is what fills and receives the object's DoctorPhone, as
				// SavePrescription shows.
				lbPrescriptions.Items.Add(new Prescription(Convert.ToInt32(reader["id"]), 
				                                           reader["drugname"].ToString(),
				                                           reader["drname"].ToString(),
				                                           reader["drugstore"].ToString(),
				                                           reader["prescno"].ToString(),
				                                           reader["amount"].ToString(),
				                                           Convert.ToInt32(reader["unit"]),
				                                           reader["directions"].ToString(),
				                                           Convert.ToBoolean(reader["current"]),
				                                           reader["sideeffects"].ToString()));
			}
			
			reader.Close();
			db.CloseConnection();
			
			lbPrescriptions.SelectedIndex = LastPrescIndex;

			if (lbPrescriptions.SelectedIndex < 0)
				DisablePresc();
			
			if (lbPrescriptions.Items.Count > 0)
				btnRemovePrescription.Enabled = true;
			else
				btnRemovePrescription.Enabled = false;
		}
		
		/// <summary>
		/// Copies every prescription detail control into the selected item, then saves it. A null
		/// selection is passed through and ignored.
		/// </summary>
		private void SavePrescription()
		{
			Prescription p;
			
			p = (Prescription) lbPrescriptions.SelectedItem;
			
			if (p != null)
			{
				p.Current = chkCurrent.Checked;
				p.PrescriptionName = txtPrescName.Text;
				p.DoctorName = txtDocName.Text;
				p.DoctorPhone = txtDocPhone.Text;
				p.PrescriptionNumber = txtPrescNo.Text;
				p.Amount = txtPrescAmount.Text;
				p.Unit = Convert.ToInt32(udUnit.Value);
				p.Directions = txtDirections.Text;
				p.SideEffects = txtSideEffects.Text;
			}
			
			SavePrescription(p);
		}
		
		/// <summary>
		/// Upserts a prescription by ID and UserID, in the same way as SaveSupplement(Supplement).
		/// </summary>
		private void SavePrescription(Prescription p)
		{
			if (p != null)
			{
				SysDB db = new SysDB();
				
				OleDbDataReader reader;
				
				string sql = "select * from hdPrescriptions where [id] = " + p.ID.ToString() + " and [userid] = " + UserID.ToString();
				
				reader = db.GetReader(sql);
				
				if (reader.Read() == false)
				{
					sql = "insert into hdPrescriptions(drugname, drname, drugstore, prescno, amount, unit, directions, current, sideeffects, [userid]) values('" +
						p.PrescriptionName.Replace("'", "''") + "', '" +
						p.DoctorName.Replace("'", "''") +  "', '" +
						p.DoctorPhone.Replace("'", "''") +  "', '" + 
						p.PrescriptionNumber.Replace("'", "''") +  "', '" + 
						p.Amount.Replace("'", "''") + "', " +
						p.Unit.ToString() + ", '" +
						p.Directions.Replace("'", "''") +  "', " + 
						Convert.ToInt32(p.Current).ToString() + ", '" +
						p.SideEffects.Replace("'", "''") + "', " +
						UserID.ToString() + ")";
				}	
				else
				{
					sql = "update hdPrescriptions set drugname = '" + 
						p.PrescriptionName.Replace("'", "''") + "', drname = '" +
						p.DoctorName.Replace("'", "''") + "', drugstore = '" +
						p.DoctorPhone.Replace("'", "''") + "', prescno = '" +
						p.PrescriptionNumber.Replace("'", "''") + "', [amount] = '" +
						p.Amount.Replace("'", "''") + "', [unit] = " +
						p.Unit.ToString() + ", directions = '" +
						p.Directions.Replace("'", "''") + "', [current] = " +
						Convert.ToInt32(p.Current).ToString() + ", sideeffects = '" +
						p.SideEffects.Replace("'", "''") + "' where [id] = " +
						reader["id"].ToString() + " and [userid] = " +
						UserID.ToString();
				}

				reader.Close();
				
				db.Execute(sql);
				db.CloseConnection();								
			}
		}

		#endregion
		
		#region EyeExam
		
		/// <summary>
		/// Loads eye-exam entries as Symptom objects into the date combo, parsing each datestamp
		/// with _ci. When entries exist, the first one is selected and rename and remove are
		/// enabled. When there are none, those buttons keep whatever state they already had.
		/// </summary>
		private void LoadEyeExam()
		{	
			SysDB db = new SysDB();
			
			cbEyeExamDate.Items.Clear();
			
			OleDbDataReader reader;
			
			string sql = "select id, title, datestamp, notes from hdOptometry where userid = " + UserID.ToString();   
			
			reader = db.GetReader(sql);
			
			while (reader.Read())
			{
				cbEyeExamDate.Items.Add(new Symptom(Convert.ToInt32(reader["id"]), reader["title"].ToString(), Convert.ToDateTime(reader["datestamp"], _ci), reader["notes"].ToString()));
			}

			reader.Close();
			
			if (cbEyeExamDate.Items.Count > 0)
			{
				cbEyeExamDate.SelectedIndex = 0;
				btnRenameEyeExam.Enabled = true;
				btnRemoveEyeExam.Enabled = true;
			}
			
			db.CloseConnection();
		}
		
		/// <summary>
		/// Passes on the selected exam entry, or null, so that an unselected editor with text
		/// becomes a new entry.
		/// </summary>
		private void SaveEyeExam()
		{
			Symptom s;
			
			s = (Symptom) cbEyeExamDate.SelectedItem;
			
			SaveEyeExam(s);
		}
		
		/// <summary>
		/// Follows the same rules as SaveRecommend. A non-null s has its notes updated, and a null
		/// s with a non-empty editor inserts a new row titled as a new exam entry.
		/// </summary>
		private void SaveEyeExam(Symptom s)
		{
			if (s != null)
			{
				SysDB db = new SysDB();
				s.Notes = rtfEye.Rtf;
				
				string sql = "update hdOptometry set notes = '" + s.Notes.Replace("'", "''") + "' where id = " + s.ID.ToString() + " and userid = " + UserID.ToString();
				
				db.Execute(sql);
				db.CloseConnection();								
			}
			else if (rtfEye.Text != "")
			{
				SysDB db = new SysDB();							
				
				string sql = "insert into hdOptometry(title, datestamp, notes, userid) values('(New Exam Entry)', '" + DateTime.Now.ToString() + "', '" + rtfEye.Rtf.Replace("'", "''") + "', " + UserID.ToString() + ")";
				
				db.Execute(sql);
				db.CloseConnection();								
			}
		}

		#endregion
		
		#region ListBoxes and Controls
		
		/// <summary>
		/// When changingtext is set, one selection change passes without saving. The flag is
		/// cleared either way, so the next change saves normally.
		/// </summary>
		private void lbSupplements_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (changingtext == false)
			{
				SaveSuppItem();
			}
			changingtext = false;
		}
		
		/// <summary>
		/// Writes back the item the detail controls were showing before the selection moved, then
		/// shows the new item. For example, with LastSuppIndex 2, clicking item 0 compares the
		/// controls with item 2, saves item 2 if it differs, loads item 0 into the controls, and
		/// sets LastSuppIndex to 0.
		/// </summary>
		private void SaveSuppItem()
		{
			if (lbSupplements.SelectedIndex != -1)
			{
				
				// Reselecting the item already shown does nothing, so unsaved edits in the
				// controls are not overwritten.
				if (LastSuppIndex == lbSupplements.SelectedIndex)
				{
				}
				else
				{
					Supplement newsupp = (Supplement) lbSupplements.SelectedItem;
					
					if (LastSuppIndex >= 0)
					{
						Supplement oldsupp = (Supplement) lbSupplements.Items[LastSuppIndex];
						// A Supplement built from the current control values gives IsEqual
						// something to compare with the stored item.
						Supplement tmpsupp = new Supplement(0, 
						                                    txtSuppName.Text, 
						                                    txtSuppDosage.Text, 
						                                    Convert.ToInt32(udSuppFreq.Value), 
						                                    txtSuppDir.Text, 
						                                    chkSuppCurrent.Checked);
						
						if (oldsupp.IsEqual(tmpsupp) == false)
						{
							oldsupp.SupplementName = tmpsupp.SupplementName;
							oldsupp.Dosage = tmpsupp.Dosage;
							oldsupp.Frequency = tmpsupp.Frequency;
							oldsupp.Directions = tmpsupp.Directions;
							oldsupp.Current = tmpsupp.Current;
													
							SaveSupplement(oldsupp);
							// Assigning the item back into the collection makes the list box
							// redraw its entry with the edited values.
							lbSupplements.Items[LastSuppIndex] = oldsupp;
						}
					}
					
					ShowSupp(newsupp);
					
					// LastSuppIndex must be updated after ShowSupp, because it marks which item
					// the controls now hold.
					LastSuppIndex = lbSupplements.SelectedIndex;
				}
			}
			else
			{
				// A selection of -1 leaves no item to edit, so the controls are disabled and
				// blanked.
				DisableSupp();
			}
		}
		
		private void lbPrescriptions_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (changingtext == false)
			{
				SavePrescItem();
			}
			changingtext = false;
		}

		/// <summary>
		/// Same write-back-then-show sequence as SaveSuppItem, for prescriptions and
		/// LastPrescIndex.
		/// </summary>
		private void SavePrescItem()
		{
			if (lbPrescriptions.SelectedIndex != -1)
			{
				
				if (LastPrescIndex == lbPrescriptions.SelectedIndex)
				{
				}
				else
				{
					Prescription newpresc = (Prescription) lbPrescriptions.SelectedItem;
					
					if (LastPrescIndex >= 0)
					{
						Prescription oldpresc = (Prescription) lbPrescriptions.Items[LastPrescIndex];
						Prescription tmppresc = new Prescription(0, txtPrescName.Text, txtDocName.Text, txtDocPhone.Text, txtPrescNo.Text, txtPrescAmount.Text, Convert.ToInt32(udUnit.Value), txtDirections.Text, chkCurrent.Checked, txtSideEffects.Text);
						
						if (oldpresc.IsEqual(tmppresc) == false)
						{
							oldpresc.PrescriptionName = tmppresc.PrescriptionName;
							oldpresc.DoctorName = tmppresc.DoctorName;
							oldpresc.DoctorPhone = tmppresc.DoctorPhone;
							oldpresc.PrescriptionNumber = tmppresc.PrescriptionNumber;
							oldpresc.Amount = tmppresc.Amount;
							oldpresc.Unit = tmppresc.Unit;
							oldpresc.Directions = tmppresc.Directions;
							oldpresc.Current = tmppresc.Current;
							oldpresc.SideEffects = tmppresc.SideEffects;
							
							SavePrescription(oldpresc);
							lbPrescriptions.Items[LastPrescIndex] = oldpresc;
						}
					}

					ShowPresc(newpresc);
					
					LastPrescIndex = lbPrescriptions.SelectedIndex;
				}
			}
			else
			{
				DisablePresc();
			}
		}


		/// <summary>
		/// Disables the supplement labels and inputs and clears their values. ShowSupp is its
		/// counterpart.
		/// </summary>
		private void DisableSupp()
		{
			Label39.Enabled = false;
			Label40.Enabled = false;
			Label41.Enabled = false;
			Label42.Enabled = false;
			Label46.Enabled = false;
			
			chkSuppCurrent.Enabled = false;
			txtSuppName.Enabled = false;
			udSuppFreq.Enabled = false;
			txtSuppDosage.Enabled = false;
			txtSuppDir.Enabled = false;
			
			chkSuppCurrent.Checked = false;
			txtSuppName.Text = "";
			udSuppFreq.Text = "";
			txtSuppDosage.Text = "";
			txtSuppDir.Text = "";
		}
		
		/// <summary>
		/// Enables the supplement controls and fills them from s. Setting udSuppFreq.Value requires
		/// s.Frequency to lie within the up-down's Minimum and Maximum, or NumericUpDown throws.
		/// </summary>
		private void ShowSupp(Supplement s)
		{
			Label39.Enabled = true;
			Label40.Enabled = true;
			Label41.Enabled = true;
			Label42.Enabled = true;
			Label46.Enabled = true;
			
			chkSuppCurrent.Enabled = true;
			txtSuppName.Enabled = true;
			udSuppFreq.Enabled = true;
			txtSuppDosage.Enabled = true;
			txtSuppDir.Enabled = true;
			
			chkSuppCurrent.Checked = s.Current;
			txtSuppName.Text = s.SupplementName;
			udSuppFreq.Value = s.Frequency;
			udSuppFreq.Text = s.Frequency.ToString();
			txtSuppDosage.Text = s.Dosage;
			txtSuppDir.Text = s.Directions;
		}
		
		/// <summary>
		/// Disables and blanks every prescription detail control.
		/// </summary>
		private void DisablePresc()
		{										
			Label7.Enabled = false;
			Label8.Enabled = false;
			Label10.Enabled = false;
			Label13.Enabled = false;
			Label22.Enabled = false;
			Label36.Enabled = false;
			Label38.Enabled = false;
			Label23.Enabled = false;
			Label92.Enabled = false;
			
			chkCurrent.Enabled = false;
			txtPrescName.Enabled = false;
			txtDocName.Enabled = false;
			txtDocPhone.Enabled = false;
			txtPrescNo.Enabled = false;
			udUnit.Enabled = false;
			txtPrescAmount.Enabled = false;
			txtDirections.Enabled = false;
			txtSideEffects.Enabled = false;

			chkCurrent.Checked = false;
			txtPrescName.Text = "";
			txtDocName.Text = "";
			txtDocPhone.Text = "";
			txtPrescNo.Text = "";
			udUnit.Text = "";
			txtPrescAmount.Text = "";
			txtSideEffects.Text = "";
			txtDirections.Text = "";
		}
		
		/// <summary>
		/// Enables the prescription controls and fills them from p. p.Unit must fall within
		/// udUnit's range for the Value assignment to succeed.
		/// </summary>
		private void ShowPresc(Prescription p)
		{										
			Label7.Enabled = true;
			Label8.Enabled = true;
			Label10.Enabled = true;
			Label13.Enabled = true;
			Label22.Enabled = true;
			Label36.Enabled = true;
			Label38.Enabled = true;
			Label23.Enabled = true;
			Label92.Enabled = true;
			
			chkCurrent.Enabled = true;
			txtPrescName.Enabled = true;
			txtDocName.Enabled = true;
			txtDocPhone.Enabled = true;
			txtPrescNo.Enabled = true;
			udUnit.Enabled = true;
			txtPrescAmount.Enabled = true;
			txtDirections.Enabled = true;
			txtSideEffects.Enabled = true;
			
			chkCurrent.Checked = p.Current;
			txtPrescName.Text = p.PrescriptionName;
			txtDocName.Text = p.DoctorName;
			txtDocPhone.Text = p.DoctorPhone;
			txtPrescNo.Text = p.PrescriptionNumber;
			udUnit.Value = p.Unit;
			udUnit.Text = p.Unit.ToString();
			txtPrescAmount.Text = p.Amount;
			txtSideEffects.Text = p.SideEffects;
			txtDirections.Text = p.Directions;
		}
		
		#endregion
		
		#region DietDiary
		
		/// <summary>
		/// Stores the show-date/time flag and persists settings.
		/// </summary>
		private void SaveDiet()
		{
			settings.CalorieDateTime = chkShowDateTime.Checked;
			settings.SaveSettings();
		}
		
		/// <summary>
		/// Sets the flag before loading the calorie chart. It then sets the averaging window to run
		/// from one month ago to now before computing averages.
		/// </summary>
		private void LoadDiet()
		{
			chkShowDateTime.Checked = settings.CalorieDateTime;
			LoadCalorieChart();
			
			// AddMonths clamps to the end of the month, so on 31 March the start becomes 28 or 29
			// February.
			dtAvgStart.Value = DateTime.Now.AddMonths(-1);
			dtAvgEnd.Value = DateTime.Now;
			
			CalculateCalories();
		}
		
		#endregion
		
		#region Print
		
		/// <summary>
		/// Encodes each ticked print section as its number. Ticking Personal, Prescriptions and
		/// Immune builds "|0|7|13", which is saved as "0|7|13". Ticking nothing saves an empty
		/// string. The value is upserted into this user's hdConfig row for the lastprint option.
		/// </summary>
		private void SavePrint()
		{
			string printstring = "";
			SysDB db = new SysDB();
			

			if (chkPrnPersonal.Checked)
				printstring += "|0";
			if (chkPrnInsurance.Checked)
				printstring += "|1";
			if (chkPrnDoctor.Checked)
				printstring += "|2";
			if (chkPrnContacts.Checked)
				printstring += "|3";
			if (chkPrnHistory.Checked)
				printstring += "|4";
			if (chkPrnGalsaLia.Checked)
				printstring += "|5";
			if (chkPrnRecommend.Checked)
				printstring += "|6";
			if (chkPrnPrescriptions.Checked)
				printstring += "|7";
			if (chkPrnSupplements.Checked)
				printstring += "|8";
			if (chkPrnEyeExam.Checked)
				printstring += "|9";
			if (chkPrnResearch.Checked)
				printstring += "|10";
			if (chkPrnCalories.Checked)
				printstring += "|11";
			if (chkPrnRelease.Checked)
				printstring += "|12";
			if (chkPrnImmune.Checked)
				printstring += "|13";

			// Removing the leading separator lets LoadPrint split the value into numbers only.
			if (printstring.StartsWith("|"))
				printstring = printstring.Substring(1);
			
			OleDbDataReader reader;
			string sql = "select val_text from hdConfig where userid = " + UserID.ToString() + " and [option] = 'lastprint'";

			reader = db.GetReader(sql);
			
			if (reader.Read())
				sql = "update hdConfig set val_text = '" + printstring + "' where userid = " + UserID.ToString() + " and [option] = 'lastprint'";
			else
				sql = "insert into hdConfig (userid, [option], val_text) values(" + UserID.ToString() + ", 'lastprint', '" + printstring + "')";
			
			reader.Close();
			
			db.Execute(sql);
			db.CloseConnection();
		}
		
		/// <summary>
		/// Unticks every print box, then ticks the boxes whose numbers appear in the stored
		/// lastprint value. Numbers outside 0–13 match no case and are ignored.
		/// </summary>
		private void LoadPrint()
		{
			SysDB db = new SysDB();
			
			chkPrnPersonal.Checked = false;
			chkPrnInsurance.Checked = false;
			chkPrnDoctor.Checked = false;
			chkPrnContacts.Checked = false;
			chkPrnHistory.Checked = false;
			chkPrnGalsaLia.Checked = false;
			chkPrnRecommend.Checked = false;
			chkPrnPrescriptions.Checked = false;
			chkPrnSupplements.Checked = false;
			chkPrnEyeExam.Checked = false;
			chkPrnResearch.Checked = false;
			chkPrnCalories.Checked = false;
			chkPrnRelease.Checked = false;
			chkPrnImmune.Checked = false;
			
			OleDbDataReader reader;
			string sql = "select val_text from hdConfig where userid = " + UserID.ToString() + " and [option] = 'lastprint'";

			reader = db.GetReader(sql);
			
			if (reader.Read())
			{
				// An empty value is skipped because splitting it yields one empty string, and
				// Convert.ToInt32 would throw on that. Every non-empty piece must be a valid
				// integer.
				if (reader["val_text"].ToString() != "")
				{
					foreach (string s in reader["val_text"].ToString().Split('|'))
					{										
						switch (Convert.ToInt32(s))
						{
							case 0:
								chkPrnPersonal.Checked = true;
								break;
							case 1:
								chkPrnInsurance.Checked = true;
								break;
							case 2:
								chkPrnDoctor.Checked = true;
								break;
							case 3:
								chkPrnContacts.Checked = true;
								break;
							case 4:
								chkPrnHistory.Checked = true;
								break;
							case 5:
								chkPrnGalsaLia.Checked = true;
								break;
							case 6:
								chkPrnRecommend.Checked = true;
								break;
							case 7:
								chkPrnPrescriptions.Checked = true;
								break;
							case 8:
								chkPrnSupplements.Checked = true;
								break;
							case 9:
								chkPrnEyeExam.Checked = true;
								break;
							case 10:
								chkPrnResearch.Checked = true;
								break;
							case 11:
								chkPrnCalories.Checked = true;
								break;
							case 12:
								chkPrnRelease.Checked = true;
								break;
							case 13:
								chkPrnImmune.Checked = true;
								break;
						}
					}
				}
			}
			
			reader.Close();
			db.CloseConnection();
			
			// Both report start dates reset to one month before now on each load.
			dtpCalPrintStart.Value = DateTime.Now.AddMonths(-1);
			dtReleaseStart.Value = DateTime.Now.AddMonths(-1);
		}
		
		#endregion
		
		#region Options
		
		/// <summary>
		/// A blank font size falls back to 12. Text that is not a whole number makes
		/// Convert.ToInt32 throw before any setting is changed. The new default font is applied to
		/// the rich text boxes before the settings are persisted.
		/// </summary>
		private void SaveOptions()
		{
			if (settings != null)
			{
				int fontSize = 12;
				int printerFontSize = 12;
					
				if (cbDefaultFontSize.Text != "")
					fontSize = Convert.ToInt32(cbDefaultFontSize.Text);
				
				if (cbPrinterFontSize.Text != "")
					printerFontSize = Convert.ToInt32(cbPrinterFontSize.Text);
				
				settings.DefaultFont = cbDefaultFont .Text;
				settings.DefaultFontSize = fontSize;
				settings.PrinterFont = cbPrinterFont.Text;
				settings.PrinterFontSize = printerFontSize;
				settings.BackupDirectory = txtBackup.Text;
				settings.RestoreDirectory = txtRestore.Text;
				settings.BackupOnExit = chkBackupExit.Checked;
				settings.ColorScheme = cbColorScheme.Text;
				
				SetRTFFont(new System.Drawing.Font(settings.DefaultFont, settings.DefaultFontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point));
				
				settings.SaveSettings();
			}
		}
		
		/// <summary>
		/// Reloads settings from their store first, so the controls show persisted values rather
		/// than unsaved in-memory ones.
		/// </summary>
		private void LoadOptions()
		{						
			if (settings != null)
			{				
				settings.LoadSettings();
				
				LoadFonts(cbDefaultFont, settings.DefaultFont);
			 	cbDefaultFontSize.Text = settings.DefaultFontSize.ToString();
				
				LoadFonts(cbPrinterFont, settings.PrinterFont);
				cbPrinterFontSize.Text = settings.PrinterFontSize.ToString();
				
				txtBackup.Text = settings.BackupDirectory;
				txtRestore.Text = settings.RestoreDirectory;
				chkBackupExit.Checked = settings.BackupOnExit;
				
				cbColorScheme.Text = settings.ColorScheme;
				

				//Tweak fonts on all other RTF
				System.Drawing.Font ft = new System.Drawing.Font(settings.DefaultFont, settings.DefaultFontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
				
				rtfContacts.Font = ft;
				rtfInsurance.Font = ft;
				rtfRecommend.Font = ft;
				rtfHistory.Font = ft;
				rtfDocNotes.Font = ft;
				rtfEye.Font = ft;
				rtfGalsaLia.Font = ft;
				rtfResearch.Font = ft;
			}
		}
		
		#endregion
		
		#region Charts
		
		/// <summary>
		/// Selects the first entry in each chart selector. Each combo needs at least one item,
		/// because index 0 on an empty ComboBox throws.
		/// </summary>
		private void LoadChart()
		{			
			cbSelectChart.SelectedIndex = 0;
			cbSelectChart1.SelectedIndex = 0;
			cbSelectChart2.SelectedIndex = 0;
		}
		
		/// <summary>
		/// Fills the weight list newest first. Each row holds the weight and its short date, with
		/// the WeightClass kept in Tag so code reading the item can get back its id. The list view
		/// needs at least two columns.
		/// </summary>
		private void LoadWeightChart()
		{
			SysDB db = new SysDB();
			
			lvWeight.Columns[0].Width = 100;
			lvWeight.Columns[1].Width = 100;
			lvWeight.Items.Clear();
			
			OleDbDataReader reader;

			string sql = "select id, weight, datestamp from hdWeight where userid = " + UserID.ToString() + " order by datestamp desc";
			
			reader = db.GetReader(sql);
			
			while (reader.Read())
			{
				WeightClass w = new WeightClass(Convert.ToInt32(reader["id"]), Convert.ToDecimal(reader["weight"]), Convert.ToDateTime(reader["datestamp"], _ci));
                ListViewItem l;
                
                // A new ListViewItem already holds one sub-item, its main text, so SubItems[0] is
                // the first column and Add creates the second.
                l = new ListViewItem();
                l.SubItems[0].Text = w.Weight.ToString();
                l.SubItems.Add(Strings.FormatDateTime(w.CurrentDate, DateFormat.ShortDate));
                l.Tag = w;

                lvWeight.Items.Add(l);
			}
			
			reader.Close();
			db.CloseConnection();
		}
		
		/// <summary>
		/// Same layout as LoadWeightChart, for estrogen levels. The level column name is bracketed
		/// in the query, and the level is read as an integer.
		/// </summary>
		private void LoadEstrogenChart()
		{
			SysDB db = new SysDB();
			
			lvEstrogen.Columns[0].Width = 150;
			lvEstrogen.Columns[1].Width = 150;
			lvEstrogen.Items.Clear();
			
			OleDbDataReader reader;

			string sql = "select id, [level], datestamp from hdEstrogen where userid = " + UserID.ToString() + " order by datestamp desc";
			
			reader = db.GetReader(sql);
			
			while (reader.Read())
			{
				EstrogenClass ec = new EstrogenClass(Convert.ToInt32(reader["id"]), Convert.ToInt32(reader["level"]), Convert.ToDateTime(reader["datestamp"], _ci));
				ListViewItem l;
                
                l = new ListViewItem();
                l.SubItems[0].Text = ec.Level.ToString();
                l.SubItems.Add(Strings.FormatDateTime(ec.DateStamp, DateFormat.ShortDate));
                l.Tag = ec;
                
                lvEstrogen.Items.Add(l);
			}
			
			reader.Close();
			db.CloseConnection();
		}
		
		#endregion
	}
}
