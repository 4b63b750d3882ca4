/*
 * Carries one prescription between the database and the Prescriptions tab's fields. ToString
 * supplies the text the list box shows, and IsEqual tells whether the edit fields now differ from
 * the stored copy.
 */
using System;

namespace GalsaLia
{
	// One row of hdPrescriptions, as lbPrescriptions lists it.
	public class Prescription
	{
		public int ID;
		public string PrescriptionName;
		public string DoctorName;
		public string DoctorPhone;
		public string PrescriptionNumber;
		public string Amount;
		public int Unit;
		public string Directions;
		public bool Current;
		public string SideEffects;

		public Prescription(int id, string name, string doctor, string phone, string number, string amount, int unit, string directions, bool current, string sideeffects)
		{
			ID = id;
			PrescriptionName = name;
			DoctorName = doctor;
			DoctorPhone = phone;
			PrescriptionNumber = number;
			Amount = amount;
			Unit = unit;
			Directions = directions;
			Current = current;
			SideEffects = sideeffects;
		}

		// Compares what the user edits; the ID is not compared.
		public bool IsEqual(Prescription p)
		{
			// Strings compare ordinally, so a change of case or an added space counts as an edit,
			// while Unit and Current compare by value.
			return PrescriptionName == p.PrescriptionName && DoctorName == p.DoctorName && DoctorPhone == p.DoctorPhone && PrescriptionNumber == p.PrescriptionNumber && Amount == p.Amount && Unit == p.Unit && Directions == p.Directions && Current == p.Current && SideEffects == p.SideEffects;
		}

		public override string ToString()
		{
			return PrescriptionName;
		}
	}
}
