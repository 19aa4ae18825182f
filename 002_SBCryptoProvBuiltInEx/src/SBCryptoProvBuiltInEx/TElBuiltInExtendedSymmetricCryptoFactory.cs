/*
 * Symmetric factory that registers every base cipher first, then adds IDEA only if the IDEA global
 * switch is on when registration runs.
 */
using System.Runtime.InteropServices;

using SBIDEA;
using SBCryptoProvBuiltInSym;

namespace SBCryptoProvBuiltInEx
{
	[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
	internal class TElBuiltInExtendedSymmetricCryptoFactory : TElBuiltInSymmetricCryptoFactory
	{
		protected internal override void RegisterDefaultClasses()
		{
		  	base.RegisterDefaultClasses();
		  	if (SBIDEA.__Global.IdeaEnabled)
		    	RegisterClass(TElBuiltInIDEASymmetricCrypto.MetaClass.Instance);
		}
	}
}
