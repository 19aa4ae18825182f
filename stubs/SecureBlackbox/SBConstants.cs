// A stand-in for SecureBlackbox's SBConstants unit, written from this project's callers.
// 002 only imports the namespace; it names none of its members.
namespace SBConstants
{
	public sealed class __Global
	{
		private __Global()
		{
		}
	}
}
