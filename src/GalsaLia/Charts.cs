using System;

namespace GalsaLia
{
	// A row of hdWeight, held in a lvWeight item's Tag.
	public class WeightClass
	{
		public int ID;
		public decimal Weight;
		public DateTime CurrentDate;

		public WeightClass(int id, decimal weight, DateTime date)
		{
			ID = id;
			Weight = weight;
			CurrentDate = date;
		}
	}

	// A row of hdEstrogen, held in a lvEstrogen item's Tag.
	public class EstrogenClass
	{
		public int ID;
		public int Level;
		public DateTime DateStamp;

		public EstrogenClass(int id, int level, DateTime date)
		{
			ID = id;
			Level = level;
			DateStamp = date;
		}
	}
}
