/*
 * Holds one internal static provider reference, BuiltInCryptoProvEx, and a private constructor
 * that stops the class from being created from outside.
 */
using SBCryptoProv;
using SBIDEA;

namespace SBCryptoProvBuiltInEx
{
	public sealed class __Global
	{
		internal static TElCustomCryptoProvider BuiltInCryptoProvEx;

		private __Global()
		{
		}
	}
}
