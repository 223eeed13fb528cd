// Stand-in for the IKVM runtime (IKVM.Java / IKVM.Runtime): java.lang.Enum, java.lang.Class,
// the java.lang.String helper and ikvm.internal.ClassLiteral<T>, with only what IKVM-compiled enums call.
using System;
using System.Reflection;

namespace java.lang
{
	/// <summary>A Java class object for a .NET type.</summary>
	public sealed class Class
	{
		internal Class(Type type) { Type = type; }
		internal Type Type { get; }
	}

	/// <summary>Base of every Java enum: the constant's name and ordinal.</summary>
	[Serializable]
	public abstract class Enum
	{
		private readonly string enumName;
		private readonly int enumOrdinal;

		protected Enum(string name, int ordinal)
		{
			enumName = name;
			enumOrdinal = ordinal;
		}

		public string name() { return enumName; }
		public int ordinal() { return enumOrdinal; }
		public virtual string toString() { return enumName; }
		public override string ToString() { return toString(); }

		/// <summary>The constant of the given enum class with this name; IllegalArgumentException (here ArgumentException) if there is none.</summary>
		public static Enum valueOf(Class enumType, string name)
		{
			const BindingFlags statics = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly;
			foreach (FieldInfo field in enumType.Type.GetFields(statics))
			{
				if (field.FieldType == enumType.Type && field.GetValue(null) is Enum constant && constant.enumName == name)
					return constant;
			}
			throw new ArgumentException("No enum constant " + enumType.Type.FullName + "." + name);
		}
	}

	/// <summary>Java String methods that IKVM calls as static helpers on System.String.</summary>
	public static class String
	{
		public static bool instancehelper_equals(string @this, object obj)
		{
			return obj is string s && string.Equals(@this, s, StringComparison.Ordinal);
		}
	}
}

namespace ikvm.@internal
{
	/// <summary>The class literal T.class.</summary>
	public static class ClassLiteral<T>
	{
		public static readonly java.lang.Class Value = new java.lang.Class(typeof(T));
	}
}
