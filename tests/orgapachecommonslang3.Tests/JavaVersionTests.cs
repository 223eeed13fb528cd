/*
 * xUnit facts that pin JavaVersion's enum behaviour: names that match ordinals, the order of
 * values() and that it hands out a copy, lookup and failure in valueOf, atLeast comparisons, and
 * the version text from toString and ToString. Each fact only reads the static constants.
 */
using System;
using org.apache.commons.lang3;
using Xunit;

namespace orgapachecommonslang3.Tests
{
	public class JavaVersionTests
	{
		[Fact]
		public void Constants_CarryTheNameAndOrdinalOfEnum()
		{
			JavaVersion[] constants = { JavaVersion.JAVA_0_9, JavaVersion.JAVA_1_1, JavaVersion.JAVA_1_2, JavaVersion.JAVA_1_3,
				JavaVersion.JAVA_1_4, JavaVersion.JAVA_1_5, JavaVersion.JAVA_1_6, JavaVersion.JAVA_1_7, JavaVersion.JAVA_1_8 };
			// Casting the ordinal to the nested __Enum type and taking its ToString gives the name
			// of the member at that position, so each name() must match that member.
			foreach (JavaVersion v in constants)
				Assert.Equal(((JavaVersion.__Enum)v.ordinal()).ToString(), v.name());
		}

		[Fact]
		public void Values_GivesAllNineInOrdinalOrderAsACopy()
		{
			JavaVersion[] all = JavaVersion.values();
			Assert.Equal(9, all.Length);
			for (int i = 0; i < all.Length; i++)
				Assert.Equal(i, all[i].ordinal());
			all[0] = null;
			Assert.Same(JavaVersion.JAVA_0_9, JavaVersion.values()[0]);
		}

		[Fact]
		public void ValueOf_FindsTheConstantByNameAndThrowsForAnUnknownName()
		{
			Assert.Same(JavaVersion.JAVA_1_7, JavaVersion.valueOf("JAVA_1_7"));
			Assert.Throws<ArgumentException>(() => JavaVersion.valueOf("1.7"));
		}

		[Fact]
		public void AtLeast_ComparesTheValues()
		{
			Assert.True(JavaVersion.JAVA_1_8.atLeast(JavaVersion.JAVA_1_7));
			Assert.False(JavaVersion.JAVA_1_7.atLeast(JavaVersion.JAVA_1_8));
			Assert.True(JavaVersion.JAVA_1_7.atLeast(JavaVersion.JAVA_1_7));
			Assert.True(JavaVersion.JAVA_0_9.atLeast(JavaVersion.JAVA_1_5));
		}

		[Fact]
		public void ToString_GivesTheVersionText()
		{
			Assert.Equal("1.7", JavaVersion.JAVA_1_7.toString());
			Assert.Equal("1.7", JavaVersion.JAVA_1_7.ToString());
		}
	}
}
