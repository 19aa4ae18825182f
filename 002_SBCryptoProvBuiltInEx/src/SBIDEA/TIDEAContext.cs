/*
 * Holds the working state for an IDEA operation: the key schedule, a vector and a tail buffer with
 * its length. Initialize must run first because a default struct has null arrays. Each static
 * class keeps one shared value.
 */
using System;
using System.Runtime.InteropServices;

namespace SBIDEA
{
	[StructLayout(LayoutKind.Sequential)]
	public struct TIDEAContext
	{
		public ushort[] ExpandedKey;
		public byte[] Vector;
		public byte[] Tail;
		public uint TailLen;
		public Int32 BytesLeft;

		public void Initialize()
		{
		  	ExpandedKey = new ushort[__Global.TIDEAExpandedKeyLength];
		  	Vector = new byte[__Global.TIDEABufferSize];
		  	Tail = new byte[__Global.TIDEABufferSize];
		}
	}

	internal static class TIDEABuffer
	{
		public static byte[] Value;
	}

	internal static class TIDEAExpandedKey
	{
		public static ushort[] Value;
	}

	internal static class TIDEAKey
	{
		public static byte[] Value;
	}
}
