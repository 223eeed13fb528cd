/*
 * Represents a fixed set of Java platform versions as enum constants. Each constant pairs a float
 * used for ordering with the version text it prints. The static constructor creates all nine
 * instances once, in ordinal order, and stores them in per-version static fields and in a private
 * array. get maps an exact version string such as "1.6" to its constant and returns null for
 * anything else. values hands out a copy of the array, atLeast compares the float keys of two
 * constants, and the public JAVA_x properties return the static fields.
 */
using System;
using System.Runtime.CompilerServices;


namespace org.apache.commons.lang3
{
	/// <summary>
	/// The constructor is private, so the static constructor below is the only place in this class
	/// that creates instances. Identity comparison between constants is therefore meaningful for
	/// code that obtains them through the members shown here.
	/// </summary>
	[Serializable]
	[global::IKVM.Attributes.SignatureAttribute("Ljava/lang/Enum<Lorg/apache/commons/lang3/JavaVersion;>;")]
	[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Super | global::IKVM.Attributes.Modifiers.Enum)]
	public sealed class JavaVersion : global::java.lang.Enum
	{
	    
		/// <summary>
		/// These static fields hold the constants. Each is assigned exactly once in the static
		/// constructor and is read by get and by the public properties. The runtime runs the static
		/// constructor before the first access, so readers never see these fields unassigned.
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java0_9;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_1;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_2;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_3;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_4;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_5;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_6;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_7;
	    
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		internal static global::org.apache.commons.lang3.JavaVersion java1_8;
	    
		/// <summary>
		/// The numeric key that atLeast compares. For example, JAVA_1_8 holds 1.8f and JAVA_1_6
		/// holds 1.6f, so the first counts as at least the second.
		/// </summary>
		private float value;
	    
		/// <summary>
		/// The version text, for example "1.7". toString returns it, and it matches the literal
		/// that get tests for the same constant.
		/// </summary>
		private string name;
	    
		/// <summary>
		/// All constants in ordinal order, built in the static constructor. values returns a clone
		/// of this array, so callers cannot reorder or overwrite the shared array.
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Private | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Synthetic | global::IKVM.Attributes.Modifiers.Static)]
		private static global::org.apache.commons.lang3.JavaVersion[] allVersions;
	    
		/// <summary>
		/// constantName and ordinal go to the java.lang.Enum base. The version-specific float and
		/// display text are kept in this class's own fields.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.SignatureAttribute("(FLjava/lang/String;)V")]
		[global::IKVM.Attributes.LineNumberTableAttribute(new byte[] { 39, 106, 104, 104 })]
		private JavaVersion(string constantName, int ordinal, float value, string versionText)
			: base(constantName, ordinal)
		{
			this.value = value;
			this.name = versionText;
			GC.KeepAlive(this);
		}
	    
		/// <summary>
		/// Tests versionText against each literal in turn, calling equals with the literal as the
		/// receiver. A null versionText therefore fails every comparison and ends at the null
		/// return rather than throwing. Matching is exact and case-sensitive. "1.6" returns
		/// JAVA_1_6, but " 1.6", "1.60" or "1.6.0_45" all return null.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTableAttribute(new byte[] { 82, 109, 102, 109, 102, 109, 102, 109, 102, 109, 102, 109, 102, 109, 102, 109, 102, 109, 134 })]
		internal static global::org.apache.commons.lang3.JavaVersion get(string versionText)
		{
			if(global::java.lang.String.instancehelper_equals("0.9", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java0_9;
			}
			if(global::java.lang.String.instancehelper_equals("1.1", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_1;
			}
			if(global::java.lang.String.instancehelper_equals("1.2", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_2;
			}
			if(global::java.lang.String.instancehelper_equals("1.3", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_3;
			}
			if(global::java.lang.String.instancehelper_equals("1.4", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_4;
			}
			if(global::java.lang.String.instancehelper_equals("1.5", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_5;
			}
			if(global::java.lang.String.instancehelper_equals("1.6", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_6;
			}
			if(global::java.lang.String.instancehelper_equals("1.7", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_7;
			}
			if(global::java.lang.String.instancehelper_equals("1.8", versionText))
			{
				return global::org.apache.commons.lang3.JavaVersion.java1_8;
			}
			// Reached for any text not listed above, including null and the empty string. Callers
			// must handle a null result.
			return null;
		}
	    
		/// <summary>
		/// Delegates straight to get, so it shares get's exact matching and its null result for
		/// unknown text.
		/// </summary>
		[global::IKVM.Attributes.LineNumberTableAttribute((ushort) 119)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static global::org.apache.commons.lang3.JavaVersion getJavaVersion(string versionText)
		{
			return global::org.apache.commons.lang3.JavaVersion.get(versionText);
		}
	    
		/// <summary>
		/// Returns the version text, for example "1.5", not the constant name "JAVA_1_5". Code that
		/// needs the constant name must use the java.lang.Enum members instead.
		/// </summary>
		public override string toString()
		{
			return this.name;
		}
	    
		/// <summary>
		/// Each call allocates a new array holding the same shared instances in ordinal order.
		/// Modifying the returned array does not affect allVersions or later calls.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final)]
		[global::IKVM.Attributes.LineNumberTableAttribute((ushort) 27)]
		public static global::org.apache.commons.lang3.JavaVersion[] values()
		{
			return (global::org.apache.commons.lang3.JavaVersion[]) global::org.apache.commons.lang3.JavaVersion.allVersions.Clone();
		}
	    
		/// <summary>
		/// Looks up by constant name such as "JAVA_1_4" through java.lang.Enum.valueOf, not by
		/// version text. "1.4" is not a constant name, so version strings must go through get
		/// instead. For an unknown name, java.lang.Enum.valueOf throws IllegalArgumentException.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTableAttribute((ushort) 27)]
		public static global::org.apache.commons.lang3.JavaVersion valueOf(string name)
		{
			return (global::org.apache.commons.lang3.JavaVersion) global::java.lang.Enum.valueOf(global::ikvm.@internal.ClassLiteral<global::org.apache.commons.lang3.JavaVersion>.Value, name);
		}
	    
		/// <summary>
		/// Compares only the float keys, so equal keys count as satisfied. For example,
		/// JAVA_1_7.atLeast(JAVA_1_5) is 1.7f &gt;= 1.5f, which is true, and
		/// JAVA_1_6.atLeast(JAVA_1_8) is 1.6f &gt;= 1.8f, which is false. A null requiredVersion
		/// throws NullReferenceException when its value field is read.
		/// </summary>
		[global::IKVM.Attributes.LineNumberTableAttribute((ushort) 105)]
		public bool atLeast(global::org.apache.commons.lang3.JavaVersion requiredVersion)
		{
			return this.value >= requiredVersion.value;
		}
	    
		/// <summary>
		/// Runs once, before first use of the type. The constants are created first and the array
		/// is built last, so the array holds no null entries. The ordinals 0 through 8 passed here
		/// match each constant's index in allVersions and its number in __Enum.
		/// </summary>
		[global::IKVM.Attributes.LineNumberTableAttribute(new byte[] { 159, 174, 250, 69, 250, 69, 250, 69, 250, 69, 250, 69, 250, 69, 250, 69, 250, 69, 250, 19 })]
		
		static JavaVersion()
		{
			global::org.apache.commons.lang3.JavaVersion.java0_9 = new global::org.apache.commons.lang3.JavaVersion("JAVA_0_9", 0, 1.5f, "0.9");
			global::org.apache.commons.lang3.JavaVersion.java1_1 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_1", 1, 1.1f, "1.1");
			global::org.apache.commons.lang3.JavaVersion.java1_2 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_2", 2, 1.2f, "1.2");
			global::org.apache.commons.lang3.JavaVersion.java1_3 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_3", 3, 1.3f, "1.3");
			global::org.apache.commons.lang3.JavaVersion.java1_4 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_4", 4, 1.4f, "1.4");
			global::org.apache.commons.lang3.JavaVersion.java1_5 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_5", 5, 1.5f, "1.5");
			global::org.apache.commons.lang3.JavaVersion.java1_6 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_6", 6, 1.6f, "1.6");
			global::org.apache.commons.lang3.JavaVersion.java1_7 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_7", 7, 1.7f, "1.7");
			global::org.apache.commons.lang3.JavaVersion.java1_8 = new global::org.apache.commons.lang3.JavaVersion("JAVA_1_8", 8, 1.8f, "1.8");
			// Entry i here is the constant created with ordinal i, which keeps the array in
			// ordinal order for values.
			global::org.apache.commons.lang3.JavaVersion.allVersions = new global::org.apache.commons.lang3.JavaVersion[]{ org.apache.commons.lang3.JavaVersion.java0_9, org.apache.commons.lang3.JavaVersion.java1_1, org.apache.commons.lang3.JavaVersion.java1_2, org.apache.commons.lang3.JavaVersion.java1_3, org.apache.commons.lang3.JavaVersion.java1_4, org.apache.commons.lang3.JavaVersion.java1_5, org.apache.commons.lang3.JavaVersion.java1_6, org.apache.commons.lang3.JavaVersion.java1_7, org.apache.commons.lang3.JavaVersion.java1_8 };
		}
	    
		/// <summary>
		/// Read-only public access to the java0_9 constant. This property and those below it return
		/// the same shared instances that get returns for the matching text. HideFromJava on each
		/// getter hides the accessor from the Java side, leaving only the property for .NET
		/// callers.
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_0_9
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java0_9;
			}
		}
		
		/// <summary>
		/// Returns java1_1, the constant get returns for "1.1".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_1
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_1;
			}
		}
		
		/// <summary>
		/// Returns java1_2, the constant get returns for "1.2".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_2
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_2;
			}
		}
		
		/// <summary>
		/// Returns java1_3, the constant get returns for "1.3".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_3
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_3;
			}
		}
		
		/// <summary>
		/// Returns java1_4, the constant get returns for "1.4".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_4
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_4;
			}
		}
		
		/// <summary>
		/// Returns java1_5, the constant get returns for "1.5".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_5
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_5;
			}
		}
		
		/// <summary>
		/// Returns java1_6, the constant get returns for "1.6".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_6
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_6;
			}
		}
		
		/// <summary>
		/// Returns java1_7, the constant get returns for "1.7".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_7
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_7;
			}
		}
		
		/// <summary>
		/// Returns java1_8, the constant get returns for "1.8".
		/// </summary>
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Static | global::IKVM.Attributes.Modifiers.Final | global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Enum)]
		public static global::org.apache.commons.lang3.JavaVersion JAVA_1_8
		{
			[global::IKVM.Attributes.HideFromJavaAttribute]
			get
			{
				return org.apache.commons.lang3.JavaVersion.java1_8;
			}
		}
		
		/// <summary>
		/// A plain .NET enum whose numbers equal the ordinals given in the static constructor. For
		/// example, JAVA_1_6 is 6 here and also has ordinal 6 in the base class. Adding a constant
		/// means keeping this list, the static constructor and allVersions in the same order.
		/// </summary>
		[global::System.Serializable]
		[global::IKVM.Attributes.HideFromJavaAttribute]
		public enum __Enum
		{
			/// <summary>
			/// Each value below must stay equal to the ordinal the static constructor passes for
			/// the constant of the same name.
			/// </summary>
			JAVA_0_9 = 0,
			JAVA_1_1 = 1,
			JAVA_1_2 = 2,
			JAVA_1_3 = 3,
			JAVA_1_4 = 4,
			JAVA_1_5 = 5,
			JAVA_1_6 = 6,
			JAVA_1_7 = 7,
			JAVA_1_8 = 8,
		}
		
    }
}
