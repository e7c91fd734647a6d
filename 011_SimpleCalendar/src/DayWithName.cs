/*
 * Pairs a display name with a Windows Forms Day value. Lists can show the readable name, Panel can
 * save that name, and the calendar gets the Day; FromName turns a saved or listed name back into a
 * value.
 */
using System.Windows.Forms;

namespace SimpleCalendar
{
	public struct DayWithName
	{
		public string Name;
		public Day Day;

		public DayWithName(string name, Day day)
		{
			Name = name;
			Day = day;
		}

		/// <summary>
		/// The first-day combo box shows each item through this text.
		/// </summary>
		public override string ToString()
		{
			return this.Name;
		}
		
		/// <summary>
		/// The match is exact and case-sensitive on English day names. Any other string, including
		/// null or "System Default", gives the Day.Default entry named "System Default".
		/// </summary>
		public static DayWithName FromName(string name)
		{
			switch (name)
			{
				case "Sunday":
					return new DayWithName("Sunday", Day.Sunday);

				case "Monday":
					return new DayWithName("Monday", Day.Monday);
		
				case "Tuesday":
					return new DayWithName("Tuesday", Day.Tuesday);

				case "Wednesday":
					return new DayWithName("Wednesday", Day.Wednesday);

				case "Thursday":
					return new DayWithName("Thursday", Day.Thursday);

				case "Friday":
					return new DayWithName("Friday", Day.Friday);

				case "Saturday":
					return new DayWithName("Saturday", Day.Saturday);
					
				default:
					return new DayWithName("System Default", Day.Default);
			}
		}
	}
}
