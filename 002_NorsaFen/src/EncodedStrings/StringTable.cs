/*
 * Holds 49 text values packed into one byte table and hands each out on demand through a numbered
 * accessor. The static constructor unmasks the table once, before any member of the class is used.
 * Each StringAtN checks its slot in StringCache and, on a miss, calls Decode with a fixed offset
 * and byte count to read that span as UTF-8 and store it. The spans lie end to end: each offset is
 * the previous offset plus its count, running from 0 up to 902, the table's length. After the
 * first call, an accessor returns the cached string without reading the bytes again.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
namespace EncodedStrings
{
    [StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
    internal class StringTable
    {
        /// <summary>
        /// Unmasked bytes of every string, assigned once by the static constructor; Decode reads
        /// spans from it and never writes to it.
        /// </summary>
        internal static byte[] EncodedData;
        /// <summary>
        /// One slot per accessor, StringAt0 through StringAt48, so the length of 49 must grow if an
        /// accessor is added. A null slot means that string has not been decoded yet.
        /// </summary>
        internal static string[] StringCache = new string[49];
        /// <summary>
        /// Turns one span of EncodedData into a string and caches it under the given index. The
        /// offset and count are byte positions, not character positions, so a span that holds
        /// multi-byte UTF-8 characters yields fewer characters than its count. A span that ran past
        /// the table's end would throw, which is why the offsets and counts must match the table
        /// exactly.
        /// </summary>
        static string Decode(int index, int offset, int count)
        {
	     string text = System.Text.Encoding.UTF8.GetString(EncodedData, offset, count);
	     // The string is stored before it is returned, so the accessor's next call finds it in the
	     // cache and skips Decode.
	     StringCache[index] = text;
	     return text;
   	}

	public static string StringAt0()
	{
		string text = StringCache[0];
		if (text == null)
		{
			// The first span starts at byte 0 and covers 23 bytes, so the next accessor starts at
			// offset 23.
			text = Decode(0, 0, 23);
		}

		return text;
	}


	public static string StringAt1()
	{
		string text = StringCache[1];
		if (text == null)
		{
			// Offset 23 is where StringAt0's span ends (0 + 23); this span ends at 33, where
			// StringAt2 begins.
			text = Decode(1, 23, 10);
		}

		return text;
	}


	public static string StringAt2()
	{
		string text = StringCache[2];
		if (text == null)
		{
			text = Decode(2, 33, 22);
		}

		return text;
	}


	public static string StringAt3()
	{
		string text = StringCache[3];
		if (text == null)
		{
			text = Decode(3, 55, 12);
		}

		return text;
	}


	public static string StringAt4()
	{
		string text = StringCache[4];
		if (text == null)
		{
			text = Decode(4, 67, 8);
		}

		return text;
	}


	public static string StringAt5()
	{
		string text = StringCache[5];
		if (text == null)
		{
			text = Decode(5, 75, 17);
		}

		return text;
	}


	public static string StringAt6()
	{
		string text = StringCache[6];
		if (text == null)
		{
			text = Decode(6, 92, 25);
		}

		return text;
	}


	public static string StringAt7()
	{
		string text = StringCache[7];
		if (text == null)
		{
			text = Decode(7, 117, 4);
		}

		return text;
	}


	public static string StringAt8()
	{
		string text = StringCache[8];
		if (text == null)
		{
			text = Decode(8, 121, 4);
		}

		return text;
	}


	public static string StringAt9()
	{
		string text = StringCache[9];
		if (text == null)
		{
			text = Decode(9, 125, 12);
		}

		return text;
	}


	public static string StringAt10()
	{
		// This span has a count of zero, so it ends where it starts, at 137.
		return StringCache[10] ?? Decode(10, 137, 0);
	}


	public static string StringAt11()
	{
		string text = StringCache[11];
		if (text == null)
		{
			// This span shares offset 137 with StringAt10, because StringAt10's zero-length span
			// does not move the position forward.
			text = Decode(11, 137, 17);
		}

		return text;
	}


	public static string StringAt12()
	{
		string text = StringCache[12];
		if (text == null)
		{
			text = Decode(12, 154, 32);
		}

		return text;
	}


	public static string StringAt13()
	{
		string text = StringCache[13];
		if (text == null)
		{
			text = Decode(13, 186, 34);
		}

		return text;
	}


	public static string StringAt14()
	{
		string text = StringCache[14];
		if (text == null)
		{
			text = Decode(14, 220, 29);
		}

		return text;
	}


	public static string StringAt15()
	{
		string text = StringCache[15];
		if (text == null)
		{
			text = Decode(15, 249, 29);
		}

		return text;
	}


	public static string StringAt16()
	{
		string text = StringCache[16];
		if (text == null)
		{
			text = Decode(16, 278, 11);
		}

		return text;
	}


	public static string StringAt17()
	{
		string text = StringCache[17];
		if (text == null)
		{
			text = Decode(17, 289, 1);
		}

		return text;
	}


	public static string StringAt18()
	{
		return StringCache[18] ?? Decode(18, 290, 1);
	}


	public static string StringAt19()
	{
		string text = StringCache[19];
		if (text == null)
		{
			text = Decode(19, 291, 13);
		}

		return text;
	}


	public static string StringAt20()
	{
		return StringCache[20] ?? Decode(20, 304, 22);
	}


	public static string StringAt21()
	{
		return StringCache[21] ?? Decode(21, 326, 18);
	}


	public static string StringAt22()
	{
		return StringCache[22] ?? Decode(22, 344, 13);
	}


	public static string StringAt23()
	{
		string text = StringCache[23];
		if (text == null)
		{
			text = Decode(23, 357, 18);
		}

		return text;
	}


	public static string StringAt24()
	{
		return StringCache[24] ?? Decode(24, 375, 13);
	}


	public static string StringAt25()
	{
		string text = StringCache[25];
		if (text == null)
		{
			text = Decode(25, 388, 7);
		}

		return text;
	}


	public static string StringAt26()
	{
		return StringCache[26] ?? Decode(26, 395, 25);
	}


	public static string StringAt27()
	{
		string text = StringCache[27];
		if (text == null)
		{
			text = Decode(27, 420, 2);
		}

		return text;
	}


	public static string StringAt28()
	{
		return StringCache[28] ?? Decode(28, 422, 19);
	}


	public static string StringAt29()
	{
		string text = StringCache[29];
		if (text == null)
		{
			text = Decode(29, 441, 19);
		}

		return text;
	}


	public static string StringAt30()
	{
		// This is the longest span in the table at 69 bytes, running from 460 to 529.
		return StringCache[30] ?? Decode(30, 460, 69);
	}


	public static string StringAt31()
	{
		string text = StringCache[31];
		if (text == null)
		{
			text = Decode(31, 529, 20);
		}

		return text;
	}


	public static string StringAt32()
	{
		return StringCache[32] ?? Decode(32, 549, 83);
	}


	public static string StringAt33()
	{
		return StringCache[33] ?? Decode(33, 632, 78);
	}


	public static string StringAt34()
	{
		return StringCache[34] ?? Decode(34, 710, 53);
	}


	public static string StringAt35()
	{
		string text = StringCache[35];
		if (text == null)
		{
			text = Decode(35, 763, 19);
		}

		return text;
	}


	public static string StringAt36()
	{
		return StringCache[36] ?? Decode(36, 782, 2);
	}


	public static string StringAt37()
	{
		return StringCache[37] ?? Decode(37, 784, 6);
	}


	public static string StringAt38()
	{
		return StringCache[38] ?? Decode(38, 790, 6);
	}


	public static string StringAt39()
	{
		return StringCache[39] ?? Decode(39, 796, 1);
	}


	public static string StringAt40()
	{
		return StringCache[40] ?? Decode(40, 797, 9);
	}


	public static string StringAt41()
	{
		return StringCache[41] ?? Decode(41, 806, 10);
	}


	public static string StringAt42()
	{
		return StringCache[42] ?? Decode(42, 816, 4);
	}


	public static string StringAt43()
	{
		string text = StringCache[43];
		if (text == null)
		{
			text = Decode(43, 820, 26);
		}

		return text;
	}


	public static string StringAt44()
	{
		string text = StringCache[44];
		if (text == null)
		{
			text = Decode(44, 846, 13);
		}

		return text;
	}


	public static string StringAt45()
	{
		string text = StringCache[45];
		if (text == null)
		{
			text = Decode(45, 859, 13);
		}

		return text;
	}


	public static string StringAt46()
	{
		return StringCache[46] ?? Decode(46, 872, 9);
	}


	public static string StringAt47()
	{
		return StringCache[47] ?? Decode(47, 881, 9);
	}


	public static string StringAt48()
	{
		string text = StringCache[48];
		if (text == null)
		{
			// The last span ends at 890 + 12 = 902, the exact length of the array, so no bytes are
			// left unused after it.
			text = Decode(48, 890, 12);
		}

		return text;
	}


	/// <summary>
	/// Runs once, before the first access to any static member. The StringCache initializer runs
	/// before this body, and EncodedData is set before any accessor can reach Decode.
	/// </summary>
	static StringTable()
	{
		// Held in masked form; the loop below must run over it before any span is read.
		byte[] array = new byte[902]
		{
			192, 223, 202, 137, 204, 206, 216, 206, 202, 131, 208, 212, 196, 203, 205, 214, 210, 155, 136, 151,
			219, 199, 217, 212, 220, 195, 197, 197, 152, 221, 199, 218, 228, 233, 233, 234, 229, 232, 254, 226,
			247, 237, 228, 241, 244, 232, 231, 224, 233, 232, 182, 243, 237, 240, 242, 239, 247, 224, 229, 253,
			226, 228, 186, 255, 153, 132, 134, 163, 186, 173, 204, 172, 146, 147, 147, 171, 178, 165, 196, 167,
			155, 143, 155, 145, 222, 175, 137, 159, 158, 154, 131, 153, 165, 184, 178, 161, 157, 138, 154, 140,
			146, 142, 185, 185, 173, 167, 165, 178, 173, 155, 133, 176, 174, 180, 155, 152, 154, 141, 255, 254,
			248, 146, 147, 144, 146, 150, 183, 180, 78, 103, 71, 74, 79, 91, 69, 66, 76, 66, 67, 66, 73, 85, 65, 70,
			85, 85, 75, 86, 82, 90, 18, 88, 74, 86, 115, 80, 88, 16, 64, 21, 121, 110, 122, 96, 111, 99, 101,
			119, 103, 35, 111, 99, 108, 98, 103, 113, 58, 111, 119, 57, 120, 118, 112, 120, 40, 51, 83, 112, 120,
			48, 96, 53, 25, 14, 26, 0, 15, 3, 5, 23, 7, 67, 15, 3, 12, 2, 7, 17, 90, 15, 23, 89, 13, 11, 14, 20, 28,
			20, 74, 81, 53, 22, 26, 82, 62, 107, 44, 44, 61, 42, 62, 36, 35, 47, 41, 59, 35, 103, 34, 55, 53, 54,
			120, 63, 55, 51, 57, 103, 114, 16, 49, 63, 113, 35, 116, 49, 207, 216, 205, 219, 199, 206, 192, 196, 216,
			198, 128, 199, 212, 200, 201, 133, 206, 222, 192, 205, 132, 159, 208, 210, 213, 213, 217, 221, 211, 217, 213, 216, 239,
			215, 167, 161, 226, 224, 237, 233, 162, 161, 251, 177, 251, 165, 173, 165, 251, 248, 251, 246, 236, 250, 214, 201, 208,
			209, 209, 197, 213, 223, 196, 192, 168, 167, 161, 186, 166, 207, 188, 140, 133, 134, 192, 178, 131, 147, 145, 149, 218,
			158, 138, 139, 145, 141, 198, 221, 162, 159, 159, 133, 214, 155, 149, 140, 165, 190, 188, 243, 238, 159, 160, 162, 182,
			227, 180, 168, 178, 171, 161, 229, 184, 183, 183, 186, 181, 229, 252, 152, 160, 161, 191, 163, 246, 184, 183, 182, 95,
			89, 91, 7, 107, 93, 94, 66, 80, 25, 0, 100, 84, 85, 75, 87, 0, 27, 116, 88, 71, 80, 73, 73, 18, 93,
			95, 69, 22, 81, 91, 64, 100, 111, 50, 41, 82, 83, 92, 120, 96, 111, 105, 114, 110, 39, 112, 106, 58, 125,
			113, 117, 123, 63, 60, 39, 50, 90, 126, 103, 119, 123, 125, 113, 74, 13, 1, 5, 11, 79, 2, 12, 15, 6, 90,
			65, 32, 14, 8, 0, 90, 21, 25, 20, 27, 95, 17, 20, 21, 27, 4, 81, 21, 24, 26, 1, 43, 34, 38, 105, 39,
			33, 58, 44, 46, 42, 36, 97, 37, 47, 37, 55, 59, 56, 44, 60, 44, 44, 112, 125, 61, 33, 112, 55, 63, 59, 49,
			117, 196, 202, 197, 204, 142, 198, 223, 141, 214, 204, 207, 129, 202, 200, 202, 194, 148, 235, 212, 214, 202, 159, 200,
			212, 198, 223, 213, 145, 212, 219, 219, 214, 225, 171, 168, 179, 174, 204, 237, 227, 165, 247, 160, 230, 227, 243, 164,
			241, 242, 254, 184, 237, 247, 235, 240, 248, 178, 241, 252, 254, 245, 252, 180, 240, 146, 159, 141, 135, 154, 207, 155,
			132, 140, 135, 143, 150, 200, 199, 168, 128, 148, 156, 140, 145, 222, 158, 146, 153, 221, 156, 130, 209, 190, 146, 157,
			146, 162, 191, 232, 168, 188, 170, 236, 185, 173, 172, 224, 162, 170, 168, 183, 160, 250, 175, 183, 249, 164, 186, 174,
			178, 130, 191, 191, 165, 246, 163, 189, 161, 70, 78, 8, 75, 66, 64, 79, 70, 2, 70, 82, 83, 73, 85, 30, 5, 121, 90,
			86, 30, 74, 31, 91, 88, 70, 19, 68, 89, 83, 23, 64, 92, 126, 103, 109, 41, 108, 99, 99, 110, 105, 35, 98, 96, 101,
			108, 36, 99, 104, 116, 117, 57, 106, 119, 121, 61, 119, 125, 100, 120, 98, 110, 52, 125, 11, 5, 12, 5, 11, 65, 57, 3,
			7, 27, 16, 4, 5, 19, 1, 1, 90, 30, 10, 11, 17, 13, 92, 18, 17, 16, 5, 3, 5, 87, 3, 29, 47, 37, 104, 57,
			34, 32, 56, 57, 43, 45, 39, 97, 39, 103, 48, 44, 46, 55, 61, 121, 60, 51, 51, 62, 57, 105, 112, 99, 98, 102,
			101, 21, 250, 195, 201, 196, 248, 218, 228, 194, 204, 196, 236, 200, 200, 207, 169, 175, 144, 147, 192, 129, 136, 150,
			156, 149, 202, 139, 134, 152, 154, 153, 198, 208, 249, 228, 253, 251, 237, 234, 162, 255, 231, 240, 239, 244, 244, 228,
			225, 246, 180, 255, 244, 245, 205, 247, 253, 239, 247, 247, 176, 215, 255, 251, 241, 230, 202, 167, 135, 138, 143, 155,
			133, 130, 140, 144, 206, 136, 136, 142, 193, 149, 136, 148, 159, 139, 159, 146, 152, 156, 134, 146, 213, 212, 134, 133,
			155, 146, 184, 170, 165, 175, 167, 163, 169, 232, 231, 162, 176, 177, 162, 166, 176, 164, 255, 145, 140, 155, 254, 136,
			179, 175, 190, 183, 131, 185, 183, 165, 177, 177, 10, 109, 65, 69, 75, 92
		};
		// Each byte is unmasked in place, using its own position as part of the mask.
		for (int i = 0; i < array.Length; i++)
		{
			// The mask for a byte is its index XOR 0xAA. For example, the byte at index 3 is XORed
			// with 3 ^ 0xAA = 0xA9. Because the mask depends on position, moving bytes or
			// inserting new ones without re-masking them would change every string after that
			// point.
			array[i] = (byte)(array[i] ^ i ^ 0xAA);
		}

		// Published only after every byte has been unmasked, so Decode never sees a partly
		// unmasked table.
		EncodedData = array;
	}
    }
}
