/*
 * Declares an empty class with only a parameterless constructor.
 */
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
	class recordLine 
	{
		public recordLine()
		{
		}
	}
}
