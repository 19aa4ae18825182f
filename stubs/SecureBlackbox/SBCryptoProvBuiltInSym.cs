// A stand-in for SecureBlackbox's SBCryptoProvBuiltInSym unit, written from this project's callers.
using System;
using System.Collections.Generic;
using SBCryptoProv;

namespace SBCryptoProvBuiltInSym
{
	public enum TSBBuiltInSymmetricCryptoMode
	{
		cmDefault,
		cmECB,
		cmCBC
	}

	public class EElSymmetricCryptoError : Exception
	{
		public EElSymmetricCryptoError(string Message) : base(Message)
		{
		}
	}

	public class TElBuiltInSymmetricCryptoFactory
	{
		private readonly List<TElBuiltInSymmetricCrypto.MetaClass> FClasses = new List<TElBuiltInSymmetricCrypto.MetaClass>();

		public TElBuiltInSymmetricCryptoFactory()
		{
			RegisterDefaultClasses();
		}

		/// <summary>
		/// The stand-in has no built-in ciphers of its own; subclasses add theirs here.
		/// </summary>
		protected internal virtual void RegisterDefaultClasses()
		{
		}

		public void RegisterClass(TElBuiltInSymmetricCrypto.MetaClass Cls)
		{
			FClasses.Add(Cls);
		}

		/// <summary>
		/// A new cipher of the first registered class that supports AlgID, or null when none does.
		/// </summary>
		public TElBuiltInSymmetricCrypto CreateInstance(int AlgID, TSBBuiltInSymmetricCryptoMode Mode = TSBBuiltInSymmetricCryptoMode.cmDefault)
		{
			foreach (TElBuiltInSymmetricCrypto.MetaClass Cls in FClasses)
				if (Cls.IsAlgorithmSupported(AlgID))
					return (TElBuiltInSymmetricCrypto)Cls.@new(AlgID, Mode);
			return null;
		}
	}

	/// <summary>
	/// A block cipher that encrypts and decrypts whole messages in ECB or CBC (the default)
	/// through the subclass's EncryptBlock/DecryptBlock.
	/// </summary>
	public abstract class TElBuiltInSymmetricCrypto
	{
		protected int FBlockSize;
		protected int FKeySize;
		protected TSBBuiltInSymmetricCryptoMode FMode;
		protected TElCustomCryptoKey FKeyMaterial;
		private byte[] FVector;

		protected TElBuiltInSymmetricCrypto(TSBBuiltInSymmetricCryptoMode Mode)
		{
			FMode = Mode == TSBBuiltInSymmetricCryptoMode.cmDefault ? TSBBuiltInSymmetricCryptoMode.cmCBC : Mode;
		}

		public TElCustomCryptoKey KeyMaterial
		{
			get { return FKeyMaterial; }
			set { SetKeyMaterial(value); }
		}

		protected virtual void SetKeyMaterial(TElCustomCryptoKey Material)
		{
			FKeyMaterial = Material;
		}

		protected abstract void EncryptBlock(byte[] Buffer, int Index, ref byte[] OutBuffer, int OutIndex);

		protected abstract void DecryptBlock(byte[] Buffer, int Index, ref byte[] OutBuffer, int OutIndex);

		public abstract MetaClass GetMetaClass();

		/// <summary>
		/// Starts the CBC chain from the key material's IV (zeros when it has none).
		/// </summary>
		public virtual void InitializeEncryption()
		{
			FVector = new byte[FBlockSize];
			if (FKeyMaterial.IV != null)
				SBUtils.__Global.Move(FKeyMaterial.IV, 0, FVector, 0, FKeyMaterial.IV.Length);
		}

		public virtual void InitializeDecryption()
		{
			InitializeEncryption();
		}

		public byte[] Encrypt(byte[] InBuffer)
		{
			byte[] Out = NewOutBuffer(InBuffer);
			byte[] Block = new byte[FBlockSize];
			for (int i = 0; i < InBuffer.Length; i += FBlockSize)
			{
				if (FMode == TSBBuiltInSymmetricCryptoMode.cmECB)
				{
					EncryptBlock(InBuffer, i, ref Out, i);
					continue;
				}
				for (int j = 0; j < FBlockSize; j++)
					Block[j] = (byte)(InBuffer[i + j] ^ FVector[j]);
				EncryptBlock(Block, 0, ref Out, i);
				SBUtils.__Global.Move(Out, i, FVector, 0, FBlockSize);
			}
			return Out;
		}

		public byte[] Decrypt(byte[] InBuffer)
		{
			byte[] Out = NewOutBuffer(InBuffer);
			for (int i = 0; i < InBuffer.Length; i += FBlockSize)
			{
				DecryptBlock(InBuffer, i, ref Out, i);
				if (FMode == TSBBuiltInSymmetricCryptoMode.cmECB)
					continue;
				for (int j = 0; j < FBlockSize; j++)
					Out[i + j] ^= FVector[j];
				SBUtils.__Global.Move(InBuffer, i, FVector, 0, FBlockSize);
			}
			return Out;
		}

		private byte[] NewOutBuffer(byte[] InBuffer)
		{
			if (InBuffer.Length % FBlockSize != 0)
				throw new EElSymmetricCryptoError("The message is not a whole number of blocks");
			return new byte[InBuffer.Length];
		}

		public abstract class MetaClass
		{
			public abstract Type ActualType { get; }

			public abstract object @new(TSBBuiltInSymmetricCryptoMode Mode = TSBBuiltInSymmetricCryptoMode.cmDefault);

			public abstract object @new(byte[] AlgOID, TSBBuiltInSymmetricCryptoMode Mode = TSBBuiltInSymmetricCryptoMode.cmDefault);

			public abstract object @new(int AlgID, TSBBuiltInSymmetricCryptoMode Mode = TSBBuiltInSymmetricCryptoMode.cmDefault);

			protected internal abstract void GetDefaultKeyAndBlockLengths(byte[] OID, ref int KeyLen, ref int BlockLen);

			protected internal abstract void GetDefaultKeyAndBlockLengths(int AlgID, ref int KeyLen, ref int BlockLen);

			protected internal abstract bool IsAlgorithmSupported(byte[] AlgOID);

			protected internal abstract bool IsAlgorithmSupported(int AlgID);
		}
	}
}
