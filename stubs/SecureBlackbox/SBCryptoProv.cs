// A stand-in for SecureBlackbox's SBCryptoProv unit, written from this project's callers.
using System;

namespace SBCryptoProv
{
	public class TElCustomCryptoKey
	{
		public byte[] Value { get; set; }

		public byte[] IV { get; set; }
	}

	public abstract class TElCustomCryptoProvider
	{
		public abstract TElCustomCryptoProvider GetDefaultInstance();

		public abstract MetaClass GetMetaClass();

		public abstract class MetaClass
		{
			internal static MetaClass FDefault;

			public abstract Type ActualType { get; }

			public abstract void SetAsDefault();

			public abstract object @new();

			protected void DoSetAsDefault(MetaClass Value)
			{
				FDefault = Value;
			}
		}
	}
}
