/*
 * Unit adds no members of its own and only exposes the SBIDEA.__Global members by inheriting them.
 */
namespace SBIDEA
{
	public class Unit : SBIDEA.__Global
	{
	}
}
