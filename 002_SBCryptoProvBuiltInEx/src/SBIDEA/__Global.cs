/*
 * Implements the IDEA block cipher on 8-byte blocks with a 16-byte key, plus CBC, CFB and
 * byte-wise CFB8 streaming over a TIDEAContext. ExpandKeyForEncryption turns the key into 52
 * subkeys, and ExpandKeyForDecryption derives the inverse schedule from those. Encrypt runs either
 * schedule, so Decrypt is the same routine. Each mode has an Initialize call that must run first
 * to set the subkeys, the chaining Vector and the partial-block Tail in the context. Later calls
 * carry that state from chunk to chunk. Multiply and Invert work modulo 65537, with 0 standing for
 * 65536.
 */
using System;
using SBUtils;

namespace SBIDEA
{
	public class __Global
	{
		/// <summary>
		/// Block size in bytes; the CBC loops also hard-code eight iterations (0..7) that match it.
		/// </summary>
		public const int TIDEABufferSize = 8;

		/// <summary>
		/// Six subkeys for each of eight rounds plus four for the output transform: 8 × 6 + 4 = 52.
		/// </summary>
		public const int TIDEAExpandedKeyLength = 52;

		/// <summary>
		/// The same schedule measured in bytes, 52 words × 2.
		/// </summary>
		public const int TIDEAExpandedKeySize = 104;

		public static bool IdeaEnabled = true;

		/// <summary>
		/// Reads the first 16 bytes of Key as eight big-endian words. Each later group of eight
		/// words is the previous group rotated left by 25 bits, and the schedule stops after 52
		/// words.
		/// </summary>
		public static void ExpandKeyForEncryption(byte[] Key, out ushort[] ExpandedKey)
		{
			ExpandedKey = new ushort[TIDEAExpandedKeyLength];
			for (int i = 0; i <= 7; i++)
			{
				ExpandedKey[i] = (ushort)((Key[i * 2] << 8) | Key[i * 2 + 1]);
			}
			// Word i+8 takes its two source words from the group whose start is i rounded down to
			// a multiple of 8, at offsets i+1 and i+2 wrapped inside that group. For example, i =
			// 7 builds word 15 from words 0 and 1. Shifting one word left 9 and the next right 7
			// performs the 25-bit rotation one word at a time.
			for (int i = 0; i <= 39; i++)
			{
				ExpandedKey[i + 8] = (ushort)((ExpandedKey[(i & 0xFFF8) | ((i + 1) & 7)] << 9) | (ExpandedKey[(i & 0xFFF8) | ((i + 2) & 7)] >> 7));
			}
			// The sixth rotation only needs four words (48..51) to reach 52, and none of them
			// wraps its group, so the sources are simply words 41 to 45.
			for (int i = 41; i <= 44; i++)
			{
				ExpandedKey[i + 7] = (ushort)((ExpandedKey[i] << 9) | (ExpandedKey[i + 1] >> 7));
			}
		}

		/// <summary>
		/// Builds a schedule that lets Encrypt undo encryption. Rounds are taken in reverse order,
		/// multiplication keys become their inverse mod 65537, and addition keys become their
		/// negation mod 65536. CipherKey must be a 52-word encryption schedule.
		/// </summary>
		public static void ExpandKeyForDecryption(ushort[] CipherKey, out ushort[] DecipherKey)
		{
			DecipherKey = new ushort[TIDEAExpandedKeyLength];
			ushort word = Invert(CipherKey[0]);
			// 0x10000 − k is the additive inverse; for k = 0 the cast turns 0x10000 back into 0.
			ushort add1 = (ushort)(0x10000 - CipherKey[1]);
			ushort add2 = (ushort)(0x10000 - CipherKey[2]);
			// The first encryption round's four keys become decryption's output transform at words
			// 48..51. Encrypt expects no swap there, so add1 and add2 stay in order.
			DecipherKey[51] = Invert(CipherKey[3]);
			DecipherKey[50] = add2;
			DecipherKey[49] = add1;
			DecipherKey[48] = word;
			int src = 4;
			// Walks the output from the last round toward the first, six words per round, while
			// src walks the input forward.
			for (int i = 42; i >= 0; i -= 6)
			{
				// Each pass pairs the two multiply-add keys of one encryption round (src, src+1),
				// which move unchanged, with the four transform keys of the following round, which
				// are inverted or negated. The two addition keys land swapped (add2 at i+1, add1
				// at i+2) to match the middle swap Encrypt makes in every round.
				word = CipherKey[src];
				DecipherKey[i + 5] = CipherKey[src + 1];
				DecipherKey[i + 4] = word;
				word = Invert(CipherKey[src + 2]);
				add1 = (ushort)(0x10000 - CipherKey[src + 3]);
				add2 = (ushort)(0x10000 - CipherKey[src + 4]);
				DecipherKey[i + 3] = Invert(CipherKey[src + 5]);
				DecipherKey[i + 2] = add1;
				DecipherKey[i + 1] = add2;
				DecipherKey[i] = word;
				src += 6;
			}
			// The last pass filled words 0..3 from the encryption output transform, which Encrypt
			// now uses as its first round. That round's addition keys must not be swapped, so this
			// reverses the swap the loop made.
			word = DecipherKey[2];
			DecipherKey[2] = DecipherKey[1];
			DecipherKey[1] = word;
		}

		/// <summary>
		/// Reads and writes the 8-byte block big-endian and runs eight rounds that use Key in
		/// groups of six words, then the four-word output transform at k = 48. Given a decryption
		/// schedule, the same steps reverse encryption. Input needs at least 8 bytes, and each call
		/// returns a new Output array.
		/// </summary>
		public static void Encrypt(byte[] Input, ushort[] Key, out byte[] Output)
		{
			Output = new byte[TIDEABufferSize];
			ushort x1 = (ushort)((Input[0] << 8) | Input[1]);
			ushort x2 = (ushort)((Input[2] << 8) | Input[3]);
			ushort x3 = (ushort)((Input[4] << 8) | Input[5]);
			ushort x4 = (ushort)((Input[6] << 8) | Input[7]);
			uint k = 0u;
			for (int i = 0; i <= 7; i++)
			{
				x1 = Multiply(x1, Key[k]);
				x2 = (ushort)(x2 + Key[k + 1]);
				x3 = (ushort)(x3 + Key[k + 2]);
				x4 = Multiply(x4, Key[k + 3]);
				// oldX3 and oldX2 hold the values from before the multiply-add step, because they
				// are mixed back in after x2 and x3 have been overwritten.
				ushort oldX3 = x3;
				x3 = Multiply((ushort)(x3 ^ x1), Key[k + 4]);
				ushort oldX2 = x2;
				x2 = Multiply((ushort)((x2 ^ x4) + x3), Key[k + 5]);
				// These xors undo the round's middle swap only partly; the output half-round swaps
				// x2 and x3 again.
				x3 += x2;
				x1 ^= x2;
				x4 ^= x3;
				x2 ^= oldX3;
				x3 ^= oldX2;
				k += 6u;
			}
			x1 = Multiply(x1, Key[k]);
			// x3 and x2 take the keys crosswise so that the last round's swap cancels out.
			x3 += Key[k + 1];
			x2 += Key[k + 2];
			x4 = Multiply(x4, Key[k + 3]);
			Output[0] = (byte)(x1 >> 8);
			Output[1] = (byte)(x1 & 0xFFu);
			Output[2] = (byte)(x3 >> 8);
			Output[3] = (byte)(x3 & 0xFFu);
			Output[4] = (byte)(x2 >> 8);
			Output[5] = (byte)(x2 & 0xFFu);
			Output[6] = (byte)(x4 >> 8);
			Output[7] = (byte)(x4 & 0xFFu);
		}

		/// <summary>
		/// Key must come from ExpandKeyForDecryption for this to reverse Encrypt.
		/// </summary>
		public static void Decrypt(byte[] Input, ushort[] Key, out byte[] Output)
		{
			Encrypt(Input, Key, out Output);
		}

		public static void EncryptBlock(byte[] Input, ushort[] Key, out byte[] Output)
		{
			Encrypt(Input, Key, out Output);
		}

		public static void DecryptBlock(byte[] Input, ushort[] Key, out byte[] Output)
		{
			Decrypt(Input, Key, out Output);
		}

		/// <summary>
		/// Vector and Tail are allocated only when missing or not 8 bytes long. The subkeys are
		/// rebuilt from Key, and the first 8 bytes of InitVector become the chaining value. Setting
		/// TailLen to 0 drops any partial block left from an earlier message.
		/// </summary>
		public static void InitializeEncryptionCBC(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			if (Context.ExpandedKey == null || Context.ExpandedKey.Length != TIDEAExpandedKeyLength)
			{
				Context.ExpandedKey = new ushort[TIDEAExpandedKeyLength];
			}
			if (Context.Vector == null || Context.Vector.Length != TIDEABufferSize)
			{
				Context.Vector = new byte[TIDEABufferSize];
			}
			if (Context.Tail == null || Context.Tail.Length != TIDEABufferSize)
			{
				Context.Tail = new byte[TIDEABufferSize];
			}
			ExpandKeyForEncryption(Key, out Context.ExpandedKey);
			Buffer.BlockCopy(InitVector, 0, Context.Vector, 0, TIDEABufferSize);
			Context.TailLen = 0u;
		}

		/// <summary>
		/// Same setup as InitializeEncryptionCBC, except the stored subkeys are the decryption
		/// schedule derived from the encryption one, as DecryptCBC needs.
		/// </summary>
		public static void InitializeDecryptionCBC(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			if (Context.ExpandedKey == null || Context.ExpandedKey.Length != TIDEAExpandedKeyLength)
			{
				Context.ExpandedKey = new ushort[TIDEAExpandedKeyLength];
			}
			if (Context.Vector == null || Context.Vector.Length != TIDEABufferSize)
			{
				Context.Vector = new byte[TIDEABufferSize];
			}
			if (Context.Tail == null || Context.Tail.Length != TIDEABufferSize)
			{
				Context.Tail = new byte[TIDEABufferSize];
			}
			ExpandKeyForEncryption(Key, out var ExpandedKey);
			ExpandKeyForDecryption(ExpandedKey, out Context.ExpandedKey);
			Buffer.BlockCopy(InitVector, 0, Context.Vector, 0, TIDEABufferSize);
			Context.TailLen = 0u;
		}

		/// <summary>
		/// Joins Chunk to the bytes waiting in Context.Tail and keeps any new remainder there, so
		/// only whole blocks are output. On entry OutSize is the caller's room; if the blocks need
		/// more, OutSize is set to that need and false is returned with the context unchanged.
		/// OutBuf is replaced when its length differs from the output length. Example: TailLen 3
		/// plus 14 new bytes gives (3 + 14) / 8 * 8 = 16 output bytes and keeps 1 byte.
		/// </summary>
		public static bool EncryptCBC(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] block = new byte[TIDEABufferSize];
			byte[] encrypted;
			// A null or empty chunk returns true with zero output and leaves the context
			// untouched.
			uint inSize = (uint)((Chunk != null) ? Chunk.Length : 0);
			if (inSize == 0)
			{
				OutSize = 0u;
				return true;
			}
			uint outLen = (Context.TailLen + inSize) / TIDEABufferSize * TIDEABufferSize;
			if (outLen > OutSize)
			{
				OutSize = outLen;
				return false;
			}
			int inPos = 0;
			int outPos = 0;
			if (OutBuf != null)
			{
				if (OutBuf.Length != outLen)
				{
					OutBuf = new byte[outLen];
				}
			}
			else
			{
				OutBuf = new byte[outLen];
			}
			if (Context.TailLen > 0)
			{
				// fill is how many bytes the tail still lacks. If the chunk is shorter than that,
				// all of it is stored and no block is produced.
				uint fill = TIDEABufferSize - Context.TailLen;
				if (fill > inSize)
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)inSize);
					Context.TailLen += inSize;
					inSize = 0u;
				}
				else
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)fill);
					inSize -= fill;
					for (int i = 0; i <= 7; i++)
					{
						// The plaintext is XORed with the previous ciphertext (the IV at first),
						// and the resulting ciphertext becomes the next Vector.
						block[i] = (byte)(Context.Tail[i] ^ Context.Vector[i]);
					}
					Encrypt(block, Context.ExpandedKey, out encrypted);
					Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
					SBUtils.__Global.Move(encrypted, 0, OutBuf, outPos, TIDEABufferSize);
					outPos += TIDEABufferSize;
					inPos += (int)fill;
					Context.TailLen = 0u;
				}
			}
			while (inSize >= TIDEABufferSize)
			{
				for (int j = 0; j <= 7; j++)
				{
					block[j] = (byte)(Chunk[inPos + j] ^ Context.Vector[j]);
				}
				inPos += TIDEABufferSize;
				Encrypt(block, Context.ExpandedKey, out encrypted);
				Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
				SBUtils.__Global.Move(encrypted, 0, OutBuf, outPos, TIDEABufferSize);
				outPos += TIDEABufferSize;
				inSize -= TIDEABufferSize;
			}
			// This branch only runs when the tail was emptied above; in the other branch inSize is
			// already 0, so the remainder starts a fresh tail.
			if (inSize > 0)
			{
				SBUtils.__Global.Move(Chunk, inPos, Context.Tail, 0, (int)inSize);
				Context.TailLen = inSize;
			}
			OutSize = outLen;
			return true;
		}

		/// <summary>
		/// Works like the overload above, but reads only the first InSize bytes of Chunk and writes
		/// into OutBuf as given, never allocating it, so OutBuf must already hold the output length
		/// from index 0.
		/// </summary>
		public static bool EncryptCBC(ref TIDEAContext Context, byte[] Chunk, uint InSize, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] block = new byte[TIDEABufferSize];
			byte[] encrypted;
			uint inSize = InSize;
			if (InSize == 0)
			{
				OutSize = 0u;
				return true;
			}
			uint outLen = (Context.TailLen + inSize) / TIDEABufferSize * TIDEABufferSize;
			if (outLen > OutSize)
			{
				OutSize = outLen;
				return false;
			}
			int inPos = 0;
			int outPos = 0;
			if (Context.TailLen > 0)
			{
				uint fill = TIDEABufferSize - Context.TailLen;
				if (fill > inSize)
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)inSize);
					Context.TailLen += inSize;
					inSize = 0u;
				}
				else
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)fill);
					inSize -= fill;
					for (int i = 0; i <= 7; i++)
					{
						block[i] = (byte)(Context.Tail[i] ^ Context.Vector[i]);
					}
					Encrypt(block, Context.ExpandedKey, out encrypted);
					Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
					SBUtils.__Global.Move(encrypted, 0, OutBuf, outPos, TIDEABufferSize);
					outPos += TIDEABufferSize;
					inPos += (int)fill;
					Context.TailLen = 0u;
				}
			}
			while (inSize >= TIDEABufferSize)
			{
				for (int j = 0; j <= 7; j++)
				{
					block[j] = (byte)(Chunk[inPos + j] ^ Context.Vector[j]);
				}
				inPos += TIDEABufferSize;
				Encrypt(block, Context.ExpandedKey, out encrypted);
				Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
				SBUtils.__Global.Move(encrypted, 0, OutBuf, outPos, TIDEABufferSize);
				outPos += TIDEABufferSize;
				inSize -= TIDEABufferSize;
			}
			if (inSize > 0)
			{
				SBUtils.__Global.Move(Chunk, inPos, Context.Tail, 0, (int)inSize);
				Context.TailLen = inSize;
			}
			OutSize = outLen;
			return true;
		}

		/// <summary>
		/// Uses the same tail buffering and size rules as EncryptCBC: a too-small OutSize returns
		/// false with the needed size, and OutBuf is reallocated when its length differs. Context
		/// must have been prepared by InitializeDecryptionCBC.
		/// </summary>
		public static bool DecryptCBC(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] block = new byte[TIDEABufferSize];
			int inPos = 0;
			int outPos = 0;
			uint inSize = (uint)((Chunk != null) ? Chunk.Length : 0);
			byte[] decrypted;
			if (inSize == 0)
			{
				OutSize = 0u;
				return true;
			}
			uint outLen = (Context.TailLen + inSize) / TIDEABufferSize * TIDEABufferSize;
			if (outLen > OutSize)
			{
				OutSize = outLen;
				return false;
			}
			if (OutBuf != null)
			{
				if (OutBuf.Length != outLen)
				{
					OutBuf = new byte[outLen];
				}
			}
			else
			{
				OutBuf = new byte[outLen];
			}
			if (Context.TailLen > 0)
			{
				uint fill = TIDEABufferSize - Context.TailLen;
				if (fill > inSize)
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)inSize);
					Context.TailLen += inSize;
					inSize = 0u;
				}
				else
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)fill);
					inPos += (int)fill;
					inSize -= fill;
					// The ciphertext is saved first because it must become the next Vector, and
					// only after the XOR has used the old Vector.
					Buffer.BlockCopy(Context.Tail, 0, block, 0, TIDEABufferSize);
					Decrypt(Context.Tail, Context.ExpandedKey, out decrypted);
					for (int i = 0; i <= 7; i++)
					{
						OutBuf[outPos + i] = (byte)(decrypted[i] ^ Context.Vector[i]);
					}
					outPos += TIDEABufferSize;
					Buffer.BlockCopy(block, 0, Context.Vector, 0, TIDEABufferSize);
					Context.TailLen = 0u;
				}
			}
			while (inSize >= TIDEABufferSize)
			{
				SBUtils.__Global.Move(Chunk, inPos, block, 0, TIDEABufferSize);
				Decrypt(block, Context.ExpandedKey, out decrypted);
				for (int j = 0; j <= 7; j++)
				{
					OutBuf[j + outPos] = (byte)(decrypted[j] ^ Context.Vector[j]);
				}
				outPos += TIDEABufferSize;
				Buffer.BlockCopy(block, 0, Context.Vector, 0, TIDEABufferSize);
				inPos += TIDEABufferSize;
				inSize -= TIDEABufferSize;
			}
			if (inSize > 0)
			{
				SBUtils.__Global.Move(Chunk, inPos, Context.Tail, 0, (int)inSize);
				Context.TailLen = inSize;
			}
			OutSize = outLen;
			return true;
		}

		/// <summary>
		/// Works like the overload above, reading InSize bytes of Chunk and writing into OutBuf
		/// without allocating it.
		/// </summary>
		public static bool DecryptCBC(ref TIDEAContext Context, byte[] Chunk, uint InSize, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] block = new byte[TIDEABufferSize];
			int inPos = 0;
			int outPos = 0;
			uint inSize = InSize;
			byte[] decrypted;
			if (InSize == 0)
			{
				OutSize = 0u;
				return true;
			}
			uint outLen = (Context.TailLen + inSize) / TIDEABufferSize * TIDEABufferSize;
			if (outLen > OutSize)
			{
				OutSize = outLen;
				return false;
			}
			if (Context.TailLen > 0)
			{
				uint fill = TIDEABufferSize - Context.TailLen;
				if (fill > inSize)
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)inSize);
					Context.TailLen += inSize;
					inSize = 0u;
				}
				else
				{
					SBUtils.__Global.Move(Chunk, inPos, Context.Tail, (int)Context.TailLen, (int)fill);
					inPos += (int)fill;
					inSize -= fill;
					Buffer.BlockCopy(Context.Tail, 0, block, 0, TIDEABufferSize);
					Decrypt(Context.Tail, Context.ExpandedKey, out decrypted);
					for (int i = 0; i <= 7; i++)
					{
						OutBuf[outPos + i] = (byte)(decrypted[i] ^ Context.Vector[i]);
					}
					outPos += TIDEABufferSize;
					Buffer.BlockCopy(block, 0, Context.Vector, 0, TIDEABufferSize);
					Context.TailLen = 0u;
				}
			}
			while (inSize >= TIDEABufferSize)
			{
				SBUtils.__Global.Move(Chunk, inPos, block, 0, TIDEABufferSize);
				Decrypt(block, Context.ExpandedKey, out decrypted);
				for (int j = 0; j <= 7; j++)
				{
					OutBuf[j + outPos] = (byte)(decrypted[j] ^ Context.Vector[j]);
				}
				outPos += TIDEABufferSize;
				Buffer.BlockCopy(block, 0, Context.Vector, 0, TIDEABufferSize);
				inPos += TIDEABufferSize;
				inSize -= TIDEABufferSize;
			}
			if (inSize > 0)
			{
				SBUtils.__Global.Move(Chunk, inPos, Context.Tail, 0, (int)inSize);
				Context.TailLen = inSize;
			}
			OutSize = outLen;
			return true;
		}

		/// <summary>
		/// In CFB, Vector holds the encryption of the last ciphertext block (the IV at first),
		/// which is the keystream for the next block. This precomputes it, and Context.Vector
		/// becomes a new array.
		/// </summary>
		public static void InitializeEncryptionCFB(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			InitializeEncryptionCBC(ref Context, Key, InitVector);
			Encrypt(InitVector, Context.ExpandedKey, out Context.Vector);
		}

		/// <summary>
		/// CFB only runs the cipher forward, so decryption uses the encryption schedule and the
		/// same starting Vector.
		/// </summary>
		public static void InitializeDecryptionCFB(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			InitializeEncryptionCBC(ref Context, Key, InitVector);
			Encrypt(InitVector, Context.ExpandedKey, out Context.Vector);
		}

		/// <summary>
		/// Computes ciphertext = plaintext XOR Vector, then Vector = Encrypt(ciphertext). Chunk
		/// length must be a multiple of 8 and OutSize at least that length; otherwise OutSize is
		/// set to 0 and false is returned. Nothing is buffered between calls, and OutBuf must
		/// already hold the chunk length.
		/// </summary>
		public static bool EncryptCFB(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			uint n = (uint)((Chunk != null) ? Chunk.Length : 0);
			if (n % TIDEABufferSize != 0 || OutSize < n)
			{
				OutSize = 0u;
				return false;
			}
			for (uint pos = 0u; pos < n; pos += TIDEABufferSize)
			{
				// The XOR handles eight bytes at once through Int64. ToInt64 and GetBytes use the
				// same byte order, so each byte still meets the Vector byte at its own position.
				long value = BitConverter.ToInt64(Chunk, (int)pos);
				long value2 = value ^ BitConverter.ToInt64(Context.Vector, 0);
				Context.Vector = BitConverter.GetBytes(value2);
				SBUtils.__Global.Move(Context.Vector, 0, OutBuf, (int)pos, TIDEABufferSize);
				Encrypt(Context.Vector, Context.ExpandedKey, out Context.Vector);
			}
			OutSize = n;
			return true;
		}

		/// <summary>
		/// Computes plaintext = ciphertext XOR Vector, under the same length and size rules as
		/// EncryptCFB.
		/// </summary>
		public static bool DecryptCFB(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] encrypted;
			uint n = (uint)((Chunk != null) ? Chunk.Length : 0);
			if (n % TIDEABufferSize != 0 || OutSize < n)
			{
				OutSize = 0u;
				return false;
			}
			uint pos = 0u;
			while (pos < n)
			{
				long value = BitConverter.ToInt64(Chunk, (int)pos);
				long value2 = value ^ BitConverter.ToInt64(Context.Vector, 0);
				SBUtils.__Global.Move(BitConverter.GetBytes(value2), 0, OutBuf, (int)pos, TIDEABufferSize);
				// The next Vector comes from the received ciphertext, not from the output, and
				// that is the one difference from encryption.
				Context.Vector = BitConverter.GetBytes(value);
				Encrypt(Context.Vector, Context.ExpandedKey, out encrypted);
				Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
				pos += TIDEABufferSize;
			}
			OutSize = n;
			return true;
		}

		/// <summary>
		/// BytesLeft counts the keystream bytes left in Vector before it must be encrypted again.
		/// It starts at eight because the CFB setup has already encrypted the IV.
		/// </summary>
		public static void InitializeEncryptionCFB8(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			InitializeEncryptionCFB(ref Context, Key, InitVector);
			Context.BytesLeft = TIDEABufferSize;
		}

		public static void InitializeDecryptionCFB8(ref TIDEAContext Context, byte[] Key, byte[] InitVector)
		{
			InitializeDecryptionCFB(ref Context, Key, InitVector);
			Context.BytesLeft = TIDEABufferSize;
		}

		/// <summary>
		/// Handles any length one byte at a time. Each byte is XORed with Vector[0], Vector shifts
		/// left by one byte, and the ciphertext byte enters at the end. When BytesLeft reaches 0,
		/// the register holds the last eight ciphertext bytes and is encrypted to give the next
		/// eight. Over whole blocks this traces to the same bytes as EncryptCFB, and a partial
		/// block carries into the next call.
		/// </summary>
		public static bool EncryptCFB8(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] encrypted;
			uint len = (uint)((Chunk != null) ? Chunk.Length : 0);
			if (OutSize < len)
			{
				OutSize = 0u;
				return false;
			}
			for (uint pos = 0u; pos < len; pos++)
			{
				OutBuf[pos] = (byte)(Chunk[pos] ^ Context.Vector[0]);
				for (int i = 0; i <= 6; i++)
				{
					Context.Vector[i] = Context.Vector[i + 1];
				}
				Context.Vector[7] = OutBuf[pos];
				Context.BytesLeft--;
				if (Context.BytesLeft != 0)
				{
					continue;
				}
				Encrypt(Context.Vector, Context.ExpandedKey, out encrypted);
				Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
				Context.BytesLeft = TIDEABufferSize;
			}
			OutSize = len;
			return true;
		}

		/// <summary>
		/// Mirrors EncryptCFB8, except the register is fed the incoming ciphertext byte.
		/// </summary>
		public static bool DecryptCFB8(ref TIDEAContext Context, byte[] Chunk, ref byte[] OutBuf, ref uint OutSize)
		{
			byte[] encrypted;
			uint len = (uint)((Chunk != null) ? Chunk.Length : 0);
			if (OutSize < len)
			{
				OutSize = 0u;
				return false;
			}
			for (uint pos = 0u; pos < len; pos++)
			{
				OutBuf[pos] = (byte)(Chunk[pos] ^ Context.Vector[0]);
				for (int i = 0; i <= 6; i++)
				{
					Context.Vector[i] = Context.Vector[i + 1];
				}
				Context.Vector[7] = Chunk[pos];
				Context.BytesLeft--;
				if (Context.BytesLeft != 0)
				{
					continue;
				}
				Encrypt(Context.Vector, Context.ExpandedKey, out encrypted);
				Buffer.BlockCopy(encrypted, 0, Context.Vector, 0, TIDEABufferSize);
				Context.BytesLeft = TIDEABufferSize;
			}
			OutSize = len;
			return true;
		}

		/// <summary>
		/// Every byte is written out as soon as it is processed, so nothing is pending and the
		/// method only reports success.
		/// </summary>
		public static bool FinalizeEncryptionCFB8(ref TIDEAContext Context)
		{
			return true;
		}

		public static bool FinalizeDecryptionCFB8(ref TIDEAContext Context)
		{
			return true;
		}

		/// <summary>
		/// A zero product means one operand is 0, standing for 65536 ≡ −1, so the result is 65537 −
		/// X − Y truncated to 16 bits. For example, X = 0 and Y = 5 give 65532, and X = Y = 0 give
		/// 65537, which truncates to 1.
		/// </summary>
		internal static ushort Multiply(ushort X, ushort Y)
		{
			uint product = (uint)(X * Y);
			if (product == 0)
			{
				return (ushort)(65537 - X - Y);
			}
			// Because 65536 ≡ −1, high·65536 + low ≡ low − high, and one is added when that
			// subtraction wraps. For 2·40000 = 80000: high 1, low 14464, result 14463. For
			// 256·256: 0 − 1 wraps to 65535, and +1 gives 0, meaning 65536.
			ushort high = (ushort)(product >> 16);
			ushort low = (ushort)((product << 16) >> 16);
			high = (ushort)(low - high);
			if (low < high)
			{
				high++;
			}
			return high;
		}

		/// <summary>
		/// Computes the inverse modulo 65537 with the extended Euclidean algorithm, and 0 and 1 are
		/// their own inverses. For X = 2: 65537 / 2 = 32768 with remainder 1, so the loop is
		/// skipped, 1 − 32768 wraps to 32769, and 2·32769 = 65538 ≡ 1.
		/// </summary>
		internal static ushort Invert(ushort X)
		{
			if (X <= 1)
			{
				return X;
			}
			else
			{
				ushort coef0 = 1;
				ushort coef1 = (ushort)(65537 / X);
				ushort y = (ushort)(65537 % X);
				while (y != 1)
				{
					ushort quotient = (ushort)(X / y);
					X = (ushort)(X % y);
					coef0 = (ushort)(coef0 + coef1 * quotient);
					// For X = 3: y = 2, then X becomes 1 and coef0 = 1 + 21845 = 21846, and
					// 3·21846 ≡ 1.
					if (X == 1)
					{
						return coef0;
					}
					quotient = (ushort)(y / X);
					y = (ushort)(y % X);
					coef1 = (ushort)(coef1 + coef0 * quotient);
				}
				return (ushort)(1 - coef1);
			}
		}
	}
}
