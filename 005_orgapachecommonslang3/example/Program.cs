/*
 * Prints each JavaVersion constant's name, ordinal and text, then calls values(), valueOf, atLeast
 * and toString in turn and writes every result to the console. The one call expected to fail,
 * valueOf with an unknown name, has its own try block so the lines after it still run.
 */
using System;
using System.Linq;
using org.apache.commons.lang3;

namespace JavaVersionExample
{
	/// <summary>Shows JavaVersion at work: its constants, values(), valueOf, atLeast and toString.</summary>
	internal static class Program
	{
		private static void Main()
		{
			JavaVersion[] constants = { JavaVersion.JAVA_0_9, JavaVersion.JAVA_1_1, JavaVersion.JAVA_1_2, JavaVersion.JAVA_1_3,
				JavaVersion.JAVA_1_4, JavaVersion.JAVA_1_5, JavaVersion.JAVA_1_6, JavaVersion.JAVA_1_7, JavaVersion.JAVA_1_8 };
			foreach (JavaVersion v in constants)
				Console.WriteLine("{0}: ordinal {1}, text {2}", v.name(), v.ordinal(), v.toString());

			JavaVersion[] all = JavaVersion.values();
			Console.WriteLine("values(): " + string.Join(", ", all.Select(v => v.ordinal() + "=" + v.name())));
			// Overwriting the first slot and then calling values() again shows whether callers
			// share one array: if they did, the next line would dereference null.
			all[0] = null;
			Console.WriteLine("values() is a copy: after writing null into one result, the next call still starts with " + JavaVersion.values()[0].name());

			Console.WriteLine("valueOf(\"JAVA_1_7\") = " + JavaVersion.valueOf("JAVA_1_7").name() + ", same constant: " + ReferenceEquals(JavaVersion.valueOf("JAVA_1_7"), JavaVersion.JAVA_1_7));
			try
			{
				// No constant has this name, so the call is expected to throw ArgumentException
				// and skip the next line.
				JavaVersion.valueOf("JAVA_9_9");
				Console.WriteLine("valueOf(\"JAVA_9_9\") did not throw");
			}
			catch (ArgumentException ex)
			{
				Console.WriteLine("valueOf(\"JAVA_9_9\") throws: " + ex.Message);
			}

			Console.WriteLine("JAVA_1_8.atLeast(JAVA_1_7) = " + JavaVersion.JAVA_1_8.atLeast(JavaVersion.JAVA_1_7));
			Console.WriteLine("JAVA_1_7.atLeast(JAVA_1_8) = " + JavaVersion.JAVA_1_7.atLeast(JavaVersion.JAVA_1_8));
			Console.WriteLine("JAVA_1_7.atLeast(JAVA_1_7) = " + JavaVersion.JAVA_1_7.atLeast(JavaVersion.JAVA_1_7));
			Console.WriteLine("JAVA_0_9.atLeast(JAVA_1_5) = " + JavaVersion.JAVA_0_9.atLeast(JavaVersion.JAVA_1_5) + " (the file gives JAVA_0_9 the value 1.5)");

			// Concatenation calls ToString(), which the java.lang.Enum base forwards to the
			// virtual toString(), so both parts should print the same text.
			Console.WriteLine("JAVA_1_7.toString() = " + JavaVersion.JAVA_1_7.toString() + ", ToString() = " + JavaVersion.JAVA_1_7);
		}
	}
}
