using System;

namespace GalsaLia
{
	// A dated, titled entry with RTF notes, such as an eye exam in cbEyeExamDate.
	public class Symptom
	{
		public int ID;
		public string Title;
		public DateTime DateStamp;
		public string Notes;

		public Symptom(int id, string title, DateTime datestamp, string notes)
		{
			ID = id;
			Title = title;
			DateStamp = datestamp;
			Notes = notes;
		}

		public override string ToString()
		{
			return DateStamp.ToShortDateString() + " " + Title;
		}
	}

	// A row of hdRecommendations, shown in rtfRecommend.
	public class Recommendation : Symptom
	{
		public Recommendation(int id, string title, DateTime datestamp, string notes) : base(id, title, datestamp, notes)
		{
		}
	}
}
