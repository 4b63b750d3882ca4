using System;

namespace GalsaLia
{
	// One row of hdSupplements, as lbSupplements lists it.
	public class Supplement
	{
		public int ID;
		public string SupplementName;
		public string Dosage;
		public int Frequency;
		public string Directions;
		public bool Current;

		public Supplement(int id, string name, string dosage, int frequency, string directions, bool current)
		{
			ID = id;
			SupplementName = name;
			Dosage = dosage;
			Frequency = frequency;
			Directions = directions;
			Current = current;
		}

		// Compares what the user edits; the ID is not compared.
		public bool IsEqual(Supplement s)
		{
			return SupplementName == s.SupplementName && Dosage == s.Dosage && Frequency == s.Frequency && Directions == s.Directions && Current == s.Current;
		}

		public override string ToString()
		{
			return SupplementName;
		}
	}
}
