/*
 * Loose numeric conversions: each Val overload returns 0 for anything it cannot read, and
 * IsNumeric accepts both number text and boolean text.
 */
using System;

public static class Simulate
{
	/// <summary>
	/// Returns the longest leading prefix that parses. For example, "12abc" tries "12abc", "12ab"
	/// and "12a", then returns 12; an empty string returns 0.
	/// </summary>
	public static double Val(string expression) {

		if ((expression == null)) {
			return 0;
		} else {
			for (int i = expression.Length; i>0; i--) {
				double Value = default(double);
				if (double.TryParse(expression.Substring(0, i), out Value)) {
					return Value;
				}
			}
			return 0;
		}
	}
		/// <summary>
		/// Tries a number first, then a boolean (true gives -1, false 0), then a date, of which
		/// only the day of month is returned.
		/// </summary>
		public static double Val(object expression) {

		if ((expression == null)) {
			return 0;
		} else {
			double Value = default(double);
			if (double.TryParse(expression.ToString(), out Value)) { return Value;}
				Boolean bValue;
				if (bool.TryParse(expression.ToString(), out bValue)) {
					return (bValue ? -1 : 0);
				}
				DateTime dValue;
				if (DateTime.TryParse(expression.ToString(), out dValue)) {
					return dValue.Day;
				}
				return 0;
		}
	}

	/// <summary>
	/// Only a single digit character converts; anything else gives 0.
	/// </summary>
	public static int Val(char expression)
	{
		int Value = default(int);
		if (int.TryParse(expression.ToString(), out Value)) {
			return Value;
		} else {
			return 0;
		}
	}

	public static bool IsNumeric(object expression)
	{
		if ((expression == null)) {
			return false;
		} else {
			double Value = default(double);
			if (double.TryParse(expression.ToString(), out Value)) {
				return true;
			} else {
				Boolean bValue;
				if (bool.TryParse(expression.ToString(), out bValue)) {
					return true;
				} else {
					return false;
				}
			}
		}
	}
}
