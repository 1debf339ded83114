/*
 * Appends an integer to a StringBuilder as invariant-culture digits, padding values below 10 to
 * two characters, so 7 becomes "07" and 123 stays "123".
 */
namespace CFControllerRequestBL.NornetraClass
{
using System.Globalization;
using System.Text;



	internal static class ClsRelatedTypes
	{
		public static void AppendLeadingZero(ref StringBuilder pStrBuilder, int pNumber)
		{
			if (pNumber < 10)
			{
				pStrBuilder.Append("0");
				pStrBuilder.Append(pNumber.ToString(CultureInfo.InvariantCulture));
			}
			else
			{
				pStrBuilder.Append(pNumber.ToString(CultureInfo.InvariantCulture));
			}
		}
	}

}
