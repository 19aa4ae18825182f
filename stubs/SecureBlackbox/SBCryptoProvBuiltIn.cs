// A stand-in for SecureBlackbox's SBCryptoProvBuiltIn unit, written from this project's callers.
using SBCryptoProv;
using SBCryptoProvBuiltInSym;

namespace SBCryptoProvBuiltIn
{
	public abstract class TElBuiltInCryptoProvider : TElCustomCryptoProvider
	{
		private TElBuiltInSymmetricCryptoFactory FSymmetricCryptoFactory;

		protected internal virtual object CreateSymmetricCryptoFactory() => new TElBuiltInSymmetricCryptoFactory();

		/// <summary>
		/// The provider's symmetric factory, made on first use by CreateSymmetricCryptoFactory.
		/// </summary>
		public TElBuiltInSymmetricCryptoFactory SymmetricCryptoFactory
		{
			get
			{
				if (FSymmetricCryptoFactory == null)
					FSymmetricCryptoFactory = (TElBuiltInSymmetricCryptoFactory)CreateSymmetricCryptoFactory();
				return FSymmetricCryptoFactory;
			}
		}

		public new abstract class MetaClass : TElCustomCryptoProvider.MetaClass
		{
		}
	}
}
