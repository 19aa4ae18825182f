/*
 * Wraps the IDEA block cipher from SBIDEA as a built-in symmetric crypto class, selected by a
 * single integer algorithm ID. SetKeyMaterial checks the key material. InitializeEncryption or
 * InitializeDecryption then expands it into the FKey schedule, which EncryptBlock and DecryptBlock
 * use one block at a time, so an Initialize call must come before any block call. The nested
 * MetaClass reports the type, creates instances and answers support and default-length queries,
 * and the static helpers forward to it.
 */
using System;
using System.Runtime.InteropServices;

using SBConstants;
using SBUtils;
using SBIDEA;
using SBCryptoProv;
using SBCryptoProvBuiltIn;
using SBCryptoProvBuiltInSym;

namespace SBCryptoProvBuiltInEx
{
	[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
	public class TElBuiltInIDEASymmetricCrypto : TElBuiltInSymmetricCrypto
	{
		/// <summary>
		/// The only integer algorithm ID this class accepts; the constructors and
		/// IsAlgorithmSupported compare against it.
		/// </summary>
		private const int SB_ALGORITHM_CNT_IDEA = 28692;

		/// <summary>
		/// Expanded key schedule: the encryption form after InitializeEncryption, and the inverted
		/// form after InitializeDecryption in ECB or CBC mode.
		/// </summary>
		protected ushort[] FKey;

		/// <summary>
		/// Rejects material before the base stores it. The IV may be absent, empty or exactly one
		/// block long, and the key must be exactly 16 bytes. A null Value counts as length 0 and
		/// fails, as does a 24-byte key, while a null IV with a 16-byte key passes.
		/// </summary>
		protected override void SetKeyMaterial(TElCustomCryptoKey Material)
		{
            int ivLength;
            if (Material.IV != null) ivLength = Material.IV.Length;
            else
            {
                ivLength = 0;
            }
            if (!((ivLength == 0) || (ivLength == SBIDEA.__Global.TIDEABufferSize))) throw new EElSymmetricCryptoError("Invalid key material");
            int keyLength;
            if (Material.Value != null) keyLength = Material.Value.Length;
            else
            {
                keyLength = 0;
            }
            if (keyLength != 16) throw new EElSymmetricCryptoError("Invalid key material");
			base.SetKeyMaterial(Material);
		}

		protected override void EncryptBlock(byte[] Buffer, int Index, ref byte[] OutBuffer, int OutIndex)
		{
		  	// Copies the block into its own array because Encrypt takes a whole buffer rather than
		  	// an offset; OutBuffer needs room for a full block from OutIndex.
		  	byte[] block = new byte[SBIDEA.__Global.TIDEABufferSize];
		  	byte[] encrypted;
		  	SBUtils.__Global.Move(Buffer, Index, block, 0, SBIDEA.__Global.TIDEABufferSize);
		  	SBIDEA.__Global.Encrypt(block, FKey, out encrypted);
		  	SBUtils.__Global.Move(encrypted, 0, OutBuffer, OutIndex, SBIDEA.__Global.TIDEABufferSize);
		}

		protected override void DecryptBlock(byte[] Buffer, int Index, ref byte[] OutBuffer, int OutIndex)
		{
		  	byte[] block = new byte[SBIDEA.__Global.TIDEABufferSize];
		  	byte[] decrypted;
		  	SBUtils.__Global.Move(Buffer, Index, block, 0, SBIDEA.__Global.TIDEABufferSize);
		  	SBIDEA.__Global.Decrypt(block, FKey, out decrypted);
		  	SBUtils.__Global.Move(decrypted, 0, OutBuffer, OutIndex, SBIDEA.__Global.TIDEABufferSize);
		}

		/// <summary>
		/// Only the IDEA ID sets the block size and the 16-byte key size; any other ID throws, so
		/// no instance is left with unset sizes.
		/// </summary>
		public TElBuiltInIDEASymmetricCrypto(int AlgID, [Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode)
		  	: base(Mode)
		{
		  	if (AlgID == SB_ALGORITHM_CNT_IDEA)
		  	{
		    	FBlockSize=SBIDEA.__Global.TIDEABufferSize;
		    	FKeySize=16;
		  	}
		  	else
		  	{
				throw new SBCryptoProvBuiltInSym.EElSymmetricCryptoError(String.Format("Unsupported algorithm ({0})", AlgID));
			}
		}

		/// <summary>
		/// IDEA has no OID mapping here, so this overload always throws and quotes the OID as text;
		/// IsAlgorithmSupported for OIDs answers false to match.
		/// </summary>
		public TElBuiltInIDEASymmetricCrypto(byte[] AlgOID, [Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode) : base(TSBBuiltInSymmetricCryptoMode.cmDefault)
		{
			throw new SBCryptoProvBuiltInSym.EElSymmetricCryptoError(String.Format("Unsupported algorithm ({0})", SBUtils.__Global.OIDToStr(AlgOID)));
		}

		public TElBuiltInIDEASymmetricCrypto([Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode) : this(SB_ALGORITHM_CNT_IDEA, Mode)
		{
		}

		public override void InitializeEncryption()
		{
		  	base.InitializeEncryption();
		  	// The schedule is rebuilt from the stored key on every call, so a new key takes effect
		  	// at the next initialization.
		  	SBIDEA.__Global.ExpandKeyForEncryption(FKeyMaterial.Value, out FKey);
		}

		public override void InitializeDecryption()
		{
		  	base.InitializeDecryption();
		  	// Decryption also starts from the encryption schedule. ECB and CBC run the block
		  	// cipher in reverse and need the inverted schedule, while any other mode keeps FKey in
		  	// encryption form.
		  	SBIDEA.__Global.ExpandKeyForEncryption(FKeyMaterial.Value, out FKey);
		  	switch (FMode)
		  	{
		    	case TSBBuiltInSymmetricCryptoMode.cmECB:
		    	case TSBBuiltInSymmetricCryptoMode.cmCBC:
		      		ushort[] decryptKey;
		      		SBIDEA.__Global.ExpandKeyForDecryption(FKey, out decryptKey);
		      		FKey = decryptKey;
		    		break;
		  	}
		}

		public override TElBuiltInSymmetricCrypto.MetaClass GetMetaClass() => TElBuiltInIDEASymmetricCrypto.MetaClass.instance;

		/// <summary>
		/// Static shortcuts that forward to the MetaClass singleton.
		/// </summary>
		protected static void GetDefaultKeyAndBlockLengths(byte[] OID, ref int KeyLen, ref int BlockLen) => TElBuiltInIDEASymmetricCrypto.MetaClass.instance.GetDefaultKeyAndBlockLengths(OID, ref KeyLen, ref BlockLen);

		protected static void GetDefaultKeyAndBlockLengths(int AlgID, ref int KeyLen, ref int BlockLen) => TElBuiltInIDEASymmetricCrypto.MetaClass.instance.GetDefaultKeyAndBlockLengths(AlgID, ref KeyLen, ref BlockLen);

		protected static bool IsAlgorithmSupported(byte[] AlgOID) => TElBuiltInIDEASymmetricCrypto.MetaClass.instance.IsAlgorithmSupported(AlgOID);

		protected static bool IsAlgorithmSupported(int AlgID) => TElBuiltInIDEASymmetricCrypto.MetaClass.instance.IsAlgorithmSupported(AlgID);

		[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
		public class MetaClass : TElBuiltInSymmetricCrypto.MetaClass
		{
			internal static readonly MetaClass instance;

			protected internal MetaClass() : base()
			{
			}

			public static MetaClass Instance
			{
				get
				{
					return instance;
				}
			}

			static MetaClass()
			{
				instance = new MetaClass();
			}

			public override Type ActualType => typeof(TElBuiltInIDEASymmetricCrypto);

			public override object @new([Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode) => new TElBuiltInIDEASymmetricCrypto(Mode);

			public override object @new(byte[] AlgOID, [Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode) => new TElBuiltInIDEASymmetricCrypto(AlgOID, Mode);

			public override object @new(int AlgID, [Optional, DefaultParameterValue(TSBBuiltInSymmetricCryptoMode.cmDefault)] TSBBuiltInSymmetricCryptoMode Mode) => new TElBuiltInIDEASymmetricCrypto(AlgID, Mode);

			/// <summary>
			/// Both overloads give the same answer for any ID or OID passed: a 16-byte key and one
			/// IDEA block.
			/// </summary>
			protected internal override void GetDefaultKeyAndBlockLengths(byte[] OID, ref int KeyLen, ref int BlockLen)
			{
				KeyLen = 16;
				BlockLen = SBIDEA.__Global.TIDEABufferSize;
			}

			protected internal override void GetDefaultKeyAndBlockLengths(int AlgID, ref int KeyLen, ref int BlockLen)
			{
				KeyLen = 16;
				BlockLen = SBIDEA.__Global.TIDEABufferSize;
			}

			protected internal override bool IsAlgorithmSupported(byte[] AlgOID) => false;

			protected internal override bool IsAlgorithmSupported(int AlgID)
			{
				switch (AlgID)
				{
					case SB_ALGORITHM_CNT_IDEA:
						return true;
					default:
						return false;
				}
			}
		}
	}
}
