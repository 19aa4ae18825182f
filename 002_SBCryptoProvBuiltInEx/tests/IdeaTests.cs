using System.Linq;
using SBCryptoProv;
using SBCryptoProvBuiltInEx;
using SBCryptoProvBuiltInSym;
using Xunit;

namespace SBCryptoProvBuiltInEx.Tests
{
	public class IdeaTests
	{
		const int IdeaId = 28692;
		static readonly byte[] Key = { 0, 1, 0, 2, 0, 3, 0, 4, 0, 5, 0, 6, 0, 7, 0, 8 };
		static readonly byte[] Plain = { 0, 0, 0, 1, 0, 2, 0, 3 };
		static readonly byte[] Cipher = { 0x11, 0xFB, 0xED, 0x2B, 0x01, 0x98, 0x6D, 0xE5 };

		static TElBuiltInSymmetricCrypto NewIdea(TSBBuiltInSymmetricCryptoMode Mode)
		{
			var Provider = (TElBuiltInExtendedCryptoProvider)new TElBuiltInExtendedCryptoProvider().GetDefaultInstance();
			return Provider.SymmetricCryptoFactory.CreateInstance(IdeaId, Mode);
		}

		[Fact]
		public void PublishedVectorThroughSBIDEA()
		{
			SBIDEA.__Global.ExpandKeyForEncryption(Key, out ushort[] EncryptKey);
			SBIDEA.__Global.Encrypt(Plain, EncryptKey, out byte[] Out);
			Assert.Equal(Cipher, Out);
			SBIDEA.__Global.ExpandKeyForDecryption(EncryptKey, out ushort[] DecryptKey);
			SBIDEA.__Global.Decrypt(Out, DecryptKey, out byte[] Back);
			Assert.Equal(Plain, Back);
		}

		[Fact]
		public void PublishedVectorThroughProviderFactory()
		{
			var Idea = NewIdea(TSBBuiltInSymmetricCryptoMode.cmECB);
			Idea.KeyMaterial = new TElCustomCryptoKey { Value = Key };
			Idea.InitializeEncryption();
			Assert.Equal(Cipher, Idea.Encrypt(Plain));
			Idea.InitializeDecryption();
			Assert.Equal(Plain, Idea.Decrypt(Cipher));
		}

		[Fact]
		public void CbcRoundTrip()
		{
			var Idea = NewIdea(TSBBuiltInSymmetricCryptoMode.cmCBC);
			Idea.KeyMaterial = new TElCustomCryptoKey { Value = Key, IV = new byte[] { 1, 2, 3, 4, 5, 6, 7, 8 } };
			byte[] Message = Plain.Concat(Plain).ToArray();
			Idea.InitializeEncryption();
			byte[] Sealed = Idea.Encrypt(Message);
			// Chaining: two equal plaintext blocks give two different ciphertext blocks.
			Assert.NotEqual(Sealed.Take(8), Sealed.Skip(8));
			Idea.InitializeDecryption();
			Assert.Equal(Message, Idea.Decrypt(Sealed));
		}

		[Fact]
		public void RejectsBadKeyMaterialAndKeepsTheOld()
		{
			var Idea = NewIdea(TSBBuiltInSymmetricCryptoMode.cmCBC);
			var Good = new TElCustomCryptoKey { Value = Key };
			Idea.KeyMaterial = Good;
			Assert.Throws<EElSymmetricCryptoError>(() => Idea.KeyMaterial = new TElCustomCryptoKey { Value = new byte[15] });
			Assert.Throws<EElSymmetricCryptoError>(() => Idea.KeyMaterial = new TElCustomCryptoKey { Value = Key, IV = new byte[4] });
			Assert.Same(Good, Idea.KeyMaterial);
		}

		[Fact]
		public void FactoryOmitsIdeaWhenDisabled()
		{
			SBIDEA.__Global.IdeaEnabled = false;
			try
			{
				Assert.Null(new TElBuiltInExtendedCryptoProvider().SymmetricCryptoFactory.CreateInstance(IdeaId));
			}
			finally
			{
				SBIDEA.__Global.IdeaEnabled = true;
			}
		}
	}
}
