/*
 * Persists the user's options as name-value text rows, using reflection to map each public field
 * to the row with the same name. The defaults below stay in force until LoadSettings overwrites
 * them with stored values. SaveSettings writes every public field back, so a new public field is
 * stored without further code, while the private userid is never written.
 */
using System;
using System.Data.OleDb;
using System.Reflection;
using SelviTix;

namespace GalsaLia
{
	// The user's options, one hdConfig row each under the user's id: the option is the field's
	// name and val_text its value.
	public class Settings
	{
		public bool CalorieDateTime = false;
		public string DefaultFont = "Tahoma";
		public int DefaultFontSize = 12;
		public string PrinterFont = "Tahoma";
		public int PrinterFontSize = 12;
		public string BackupDirectory = "";
		public string RestoreDirectory = "";
		public bool BackupOnExit = false;
		public string ColorScheme = "Blue";
		private int userid;

		public Settings(int userid)
		{
			this.userid = userid;
		}

		public void LoadSettings()
		{
			SysDB db = new SysDB();
			OleDbCommand cmd = db.GetCommand("select [option], val_text from hdConfig where userid = @userid");
			cmd.Parameters.AddWithValue("@userid", userid);
			OleDbDataReader reader = cmd.ExecuteReader();

			while (reader.Read())
			{
				// GetField matches a public field by exact, case-sensitive name. A row such as
				// lastprint that matches no field is skipped, and a stored "14" becomes the int 14
				// through ChangeType.
				FieldInfo f = GetType().GetField(reader["option"].ToString());
				if (f != null)
					f.SetValue(this, Convert.ChangeType(reader["val_text"].ToString(), f.FieldType));
			}

			reader.Close();
			db.CloseConnection();
		}

		public void SaveSettings()
		{
			SysDB db = new SysDB();

			foreach (FieldInfo f in GetType().GetFields())
			{
				// Deleting first leaves one row per option and user, however often the options are
				// saved.
				OleDbCommand cmd = db.GetCommand("delete from hdConfig where userid = @userid and [option] = @option");
				cmd.Parameters.AddWithValue("@userid", userid);
				cmd.Parameters.AddWithValue("@option", f.Name);
				cmd.ExecuteNonQuery();
				cmd.CommandText = "insert into hdConfig(userid, [option], val_text) values(@userid, @option, @value)";
				cmd.Parameters.AddWithValue("@value", f.GetValue(this).ToString());
				cmd.ExecuteNonQuery();
			}

			db.CloseConnection();
		}
	}
}
