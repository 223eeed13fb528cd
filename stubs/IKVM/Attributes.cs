// Stand-in for the IKVM runtime (IKVM.Runtime): the metadata attributes that IKVM-compiled code carries.
// They only hold what they are given; nothing here reads them.
using System;

namespace IKVM.Attributes
{
	[Flags]
	public enum Modifiers : ushort
	{
		Public = 0x0001,
		Private = 0x0002,
		Static = 0x0008,
		Final = 0x0010,
		Super = 0x0020,
		Synthetic = 0x1000,
		Enum = 0x4000,
	}

	public sealed class ModifiersAttribute : Attribute
	{
		public ModifiersAttribute(Modifiers modifiers) { Modifiers = modifiers; }
		public Modifiers Modifiers { get; }
	}

	public sealed class SignatureAttribute : Attribute
	{
		public SignatureAttribute(string signature) { Signature = signature; }
		public string Signature { get; }
	}

	public sealed class LineNumberTableAttribute : Attribute
	{
		public LineNumberTableAttribute(ushort lineNumber) { LineNumber = lineNumber; }
		public LineNumberTableAttribute(byte[] table) { Table = table; }
		public ushort LineNumber { get; }
		public byte[] Table { get; }
	}

	public sealed class HideFromJavaAttribute : Attribute
	{
	}
}
