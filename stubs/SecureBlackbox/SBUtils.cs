// A stand-in for SecureBlackbox's SBUtils unit, written from this project's callers.
using System;
using System.Runtime.CompilerServices;
using System.Text;

// The add-on overrides protected internal members of these types.
[assembly: InternalsVisibleTo("SBCryptoProvBuiltInEx")]

namespace SBUtils
{
	public sealed class __Global
	{
		private __Global()
		{
		}

		public static void Move(byte[] Src, int SrcIndex, byte[] Dst, int DstIndex, int Count)
		{
			Array.Copy(Src, SrcIndex, Dst, DstIndex, Count);
		}

		/// <summary>
		/// Dotted text of an OID's DER content bytes (base-128 arcs; the first byte holds two arcs).
		/// </summary>
		public static string OIDToStr(byte[] OID)
		{
			StringBuilder s = new StringBuilder();
			long arc = 0;
			for (int i = 0; i < OID.Length; i++)
			{
				arc = (arc << 7) | (long)(OID[i] & 0x7F);
				if ((OID[i] & 0x80) != 0)
					continue;
				if (s.Length == 0)
					s.Append(arc < 80 ? arc / 40 : 2).Append('.').Append(arc < 80 ? arc % 40 : arc - 80);
				else
					s.Append('.').Append(arc);
				arc = 0;
			}
			return s.ToString();
		}
	}
}
