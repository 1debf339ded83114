/*
 * Bit flags for table creation, combinable with bitwise OR; AutoIncPK has its own bit, 4.
 */
#pragma warning disable 1591

using SQLite;
using System;

namespace SQLite
{
	[Flags]
	public enum CreateFlags
	{
		None = 0,
		ImplicitPK = 1,
		ImplicitIndex = 2,
		AllImplicit = 3,   // do both above

		AutoIncPK = 4,
	}
}
