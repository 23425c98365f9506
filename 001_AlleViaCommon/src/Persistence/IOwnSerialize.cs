using System;

namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// A type that writes itself to bytes and reads itself back.
	/// </summary>
	public interface IOwnSerialize
	{
		byte[] BinSer();

		void BinDeser(byte[] data);
	}

	/// <summary>
	/// The name under which a type is stored by the persistence layer.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct, Inherited = false)]
	public sealed class SerializedClassAttribute : Attribute
	{
		public SerializedClassAttribute(string name)
		{
		}
	}
}
