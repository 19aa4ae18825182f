/*
 * Extends the built-in crypto provider so that its symmetric factory is the extended one, which
 * can add IDEA to the base ciphers. A nested MetaClass singleton describes the provider type,
 * builds new instances and installs it as the process default, while GetDefaultInstance shares one
 * lazily created provider through a global field.
 */
using System;
using System.Runtime.InteropServices;

using SBIDEA;
using SBCryptoProv;
using SBCryptoProvBuiltIn;
using SBCryptoProvBuiltInSym;

namespace SBCryptoProvBuiltInEx
{
	[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
	public class TElBuiltInExtendedCryptoProvider : TElBuiltInCryptoProvider
	{
		protected internal override object CreateSymmetricCryptoFactory() => new TElBuiltInExtendedSymmetricCryptoFactory();

		/// <summary>
		/// Creates the provider on the first call and hands back that same stored object on every
		/// later call.
		/// </summary>
		public override TElCustomCryptoProvider GetDefaultInstance()
		{
		  	if (__Global.BuiltInCryptoProvEx == null)
		    	__Global.BuiltInCryptoProvEx = new TElBuiltInExtendedCryptoProvider();
		  	return __Global.BuiltInCryptoProvEx;
		}

		public override TElCustomCryptoProvider.MetaClass GetMetaClass() => TElBuiltInExtendedCryptoProvider.MetaClass.instance;

		public static new void SetAsDefault() => TElBuiltInExtendedCryptoProvider.MetaClass.instance.SetAsDefault();

		[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
		public new class MetaClass : TElBuiltInCryptoProvider.MetaClass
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

			public override Type ActualType => typeof(TElBuiltInExtendedCryptoProvider);

			public override void SetAsDefault() => base.DoSetAsDefault(instance);

			public override object @new() => new TElBuiltInExtendedCryptoProvider();
		}
	}
}
