/*
 * Holds a fixed array of masked UTF-8 bytes and hands out 145 strings cut from it, one per
 * numbered getter. The static constructor unmasks the whole array in place once, before any member
 * of the class is used. On its first call, each getter asks Decode to turn its fixed slice into a
 * string and store it in that getter's own slot of DecodedStrings; later calls return the cached
 * slot. The slices sit end to end with no gaps or overlaps, so each offset is the previous offset
 * plus the previous count. Callers need no set-up call, because the runtime runs the constructor
 * before the first getter.
 */
using System.Runtime.InteropServices;

namespace App.Resources {
  /// <summary>
  /// LayoutKind.Auto lets the runtime arrange instance fields, and CharSet.Auto picks the character
  /// set used when marshaling. This class declares only static fields, which a layout attribute
  /// does not arrange, so neither setting changes how the table or the cache is stored.
  /// </summary>
  [StructLayout(LayoutKind.Auto, CharSet=CharSet.Auto)]

  class StringTable {
    /// <summary>
    /// The static constructor fills this field with masked bytes and rewrites them in place, so
    /// after type initialization it holds the plain UTF-8 bytes that Decode slices. The field is
    /// internal and not readonly, so code elsewhere in the assembly can write to it. Any such write
    /// changes what later first calls decode, while strings already cached keep their old value.
    /// </summary>
    internal static byte[] EncodedBytes;
    /// <summary>
    /// One cache slot per getter, indexes 0 through 144, so the array length of 145 must grow with
    /// any new getter or that getter's first call throws IndexOutOfRangeException. A null slot
    /// means that string has not been decoded yet. Slots are only ever filled and never cleared. If
    /// two threads make the same first call together, both decode equal strings and the later write
    /// wins.
    /// </summary>
    internal static string[] DecodedStrings = new string[145];
    /// <summary>
    /// Runs once per application domain, before the first access to any static member of the class.
    /// That ordering is what guarantees every getter reads bytes that are already unmasked, and it
    /// is why no getter checks whether the loop has run.
    /// </summary>
    static StringTable() {
      // Each value here is in its masked form: the stored byte, XORed with its own position and
      // with 170. The loop below reverses this, so the literal cannot be edited by hand without
      // applying the same mask at the right position. Every slice boundary in the getters also
      // depends on these exact positions.
      EncodedBytes = new byte[]{228, 196, 136, 200, 218, 219, 222, 196, 192, 214, 212,
      196, 134, 193, 203, 208, 212, 223, 152, 214, 208, 159, 221, 157, 192,
      220, 199, 159, 243, 135, 132, 155, 169, 168, 171, 170, 173, 172, 175,
      174, 161, 178, 163, 162, 168, 183, 170, 175, 209, 254, 225, 185, 253,
      240, 240, 232, 255, 253, 227, 177, 247, 229, 241, 181, 139, 135, 159,
      136, 151, 156, 204, 155, 139, 144, 137, 131, 138, 130, 202, 182, 159,
      151, 157, 154, 138, 223, 189, 221, 164, 146, 156, 132, 147, 250, 254,
      248, 192, 130, 165, 185, 161, 189, 184, 237, 134, 162, 180, 160, 252,
      231, 135, 169, 191, 186, 170, 249, 189, 170, 174, 175, 183, 189, 164,
      241, 165, 178, 167, 166, 67, 68, 70, 90, 14, 78, 66, 73, 2, 79, 79, 64,
      66, 7, 77, 72, 74, 84, 74, 77, 91, 91, 28, 121, 64, 82, 71, 88, 88, 80,
      20, 89, 99, 120, 124, 39, 67, 67, 73, 76, 70, 70, 82, 33, 122, 39, 65,
      119, 104, 116, 106, 57, 105, 119, 121, 115, 50, 127, 127, 112, 114, 55,
      80, 103, 11, 28, 1, 7, 9, 85, 76, 32, 46, 6, 1, 5, 3, 21, 68, 7, 22,
      20, 27, 18, 94, 25, 19, 8, 28, 23, 80, 24, 24, 87, 49, 13, 41, 46, 36,
      105, 42, 46, 56, 44, 108, 99, 25, 46, 51, 103, 42, 32, 63, 63, 120, 45,
      49, 127, 57, 51, 51, 49, 60, 52, 118, 26, 24, 48, 203, 207, 205, 219,
      142, 220, 201, 204, 208, 192, 200, 129, 210, 200, 132, 204, 215, 203,
      215, 203, 202, 159, 200, 213, 219, 192, 144, 213, 215, 195, 213, 155,
      207, 249, 250, 230, 252, 175, 238, 225, 237, 224, 235, 161, 232, 232,
      240, 165, 252, 244, 237, 247, 250, 165, 188, 239, 253, 228, 217, 213,
      182, 170, 180, 181, 196, 203, 160, 136, 128, 139, 128, 136, 194, 222,
      192, 193, 203, 199, 150, 138, 141, 219, 219, 183, 209, 190, 130, 188,
      134, 135, 130, 152, 148, 130, 128, 144, 234, 191, 169, 174, 238, 231,
      165, 163, 226, 166, 184, 162, 163, 171, 237, 229, 180, 180, 172, 249,
      184, 176, 169, 179, 182, 243, 185, 191, 246, 181, 184, 186, 73, 64, 18,
      9, 107, 93, 94, 66, 80, 25, 0, 1, 68, 75, 75, 70, 81, 19, 75, 16, 30,
      86, 82, 29, 119, 75, 83, 84, 90, 23, 80, 84, 126, 106, 40, 111, 97,
      122, 98, 105, 44, 81, 111, 118, 46, 116, 45, 37, 115, 117, 56, 92, 102,
      124, 121, 113, 50, 100, 120, 116, 100, 114, 52, 81, 24, 10, 31, 0, 0,
      8, 76, 4, 17, 67, 9, 15, 16, 6, 8, 12, 30, 91, 23, 11, 94, 29, 16, 18,
      17, 24, 80, 31, 25, 3, 84, 19, 37, 62, 38, 45, 116, 98, 97, 96, 111,
      110, 109, 108, 107, 106, 105, 101, 97, 123, 10, 54, 41, 119, 47, 116,
      114, 58, 62, 113, 19, 47, 55, 48, 198, 139, 223, 193, 203, 221, 201,
      141, 196, 204, 213, 207, 194, 135, 198, 201, 213, 216, 211, 153, 218,
      208, 217, 206, 220, 148, 196, 145, 219, 214, 192, 214, 226, 171, 202,
      229, 225, 236, 231, 173, 204, 226, 237, 228, 166, 228, 235, 233, 239,
      246, 246, 163, 223, 235, 232, 239, 251, 241, 229, 229, 243, 183, 192,
      244, 141, 195, 155, 192, 206, 155, 132, 140, 150, 195, 142, 142, 146,
      199, 130, 138, 143, 149, 156, 217, 151, 145, 220, 191, 158, 156, 147,
      154, 222, 132, 221, 207, 241, 235, 250, 253, 255, 254, 140, 157, 170,
      162, 173, 151, 179, 143, 171, 171, 189, 151, 177, 183, 182, 245, 148,
      188, 188, 183, 188, 180, 246, 131, 177, 173, 94, 99, 73, 71, 74, 67,
      73, 7, 102, 81, 65, 86, 79, 73, 67, 5, 116, 90, 85, 92, 122, 77, 93,
      74, 91, 93, 87, 27, 122, 86, 77, 90, 127, 127, 40, 71, 111, 98, 105,
      37, 78, 98, 121, 110, 115, 115, 45, 37, 53, 59, 87, 110, 112, 122, 110,
      61, 80, 127, 127, 114, 125, 55, 90, 116, 7, 14, 5, 7, 27, 38, 24, 8,
      15, 43, 9, 5, 3, 36, 11, 9, 15, 22, 22, 10, 54, 22, 24, 24, 82, 0, 21,
      29, 19, 20, 0, 16, 46, 107, 11, 38, 34, 58, 33, 35, 49, 46, 46, 52, 15,
      51, 33, 40, 18, 50, 60, 60, 12, 48, 43, 46, 26, 58, 52, 52, 118, 36,
      49, 57, 207, 200, 220, 204, 202, 143, 254, 194, 213, 208, 205, 207,
      211, 238, 208, 192, 215, 233, 221, 202, 202, 208, 206, 216, 224, 214,
      195, 212, 194, 151, 199, 208, 230, 238, 235, 253, 235, 235, 172, 238,
      231, 239, 236, 242, 166, 243, 235, 165, 245, 233, 241, 254, 247, 241,
      253, 241, 178, 229, 241, 253, 227, 242, 231, 191, 168, 135, 135, 138,
      133, 207, 162, 140, 143, 134, 219, 174, 150, 130, 138, 197, 190, 137,
      153, 142, 151, 145, 155, 199, 177, 146, 158, 209, 152, 152, 128, 213,
      165, 187, 173, 167, 238, 139, 190, 172, 181, 170, 174, 166, 252, 231,
      144, 183, 163, 251, 170, 188, 189, 176, 170, 184, 160, 255, 240, 176,
      163, 179, 189, 161, 10, 95, 64, 76, 14, 107, 94, 76, 85, 74, 78, 70,
      10, 7, 75, 87, 26, 73, 93, 74, 74, 94, 78, 73, 18, 114, 69, 69, 89,
      116, 117, 113, 36, 72, 105, 103, 46, 97, 99, 121, 34, 108, 112, 100,
      104, 87, 101, 113, 114, 59, 118, 118, 106, 63, 122, 114, 103, 125, 116,
      95, 121, 99, 52, 115, 5, 30, 6, 13, 78, 6, 2, 30, 22, 2, 14, 2, 3, 20,
      68, 18, 84, 91, 25, 13, 10, 13, 21, 31, 7, 7, 21, 2, 86, 17, 27, 0,
      36, 47, 104, 32, 32, 60, 56, 44, 44, 32, 37, 97, 49, 105, 100, 36, 46,
      47, 42, 48, 60, 42, 40, 56, 33, 115, 54, 62, 35, 57, 48, 27, 197, 139,
      202, 197, 193, 204, 199, 141, 213, 141, 128, 192, 210, 211, 214, 204,
      216, 206, 204, 220, 205, 159, 218, 210, 199, 221, 212, 244, 196, 197,
      219, 199, 170, 252, 224, 236, 224, 175, 251, 226, 240, 232, 233, 239,
      225, 167, 243, 236, 238, 243, 184, 221, 236, 254, 235, 244, 252, 244,
      170, 177, 211, 229, 230, 250, 152, 152, 200, 134, 141, 140, 153, 159,
      135, 135, 218, 193, 163, 149, 150, 138, 136, 219, 148, 150, 159, 155,
      149, 147, 149, 211, 148, 131, 151, 128, 157, 155, 173, 184, 232, 173,
      175, 187, 173, 247, 226, 238, 237, 236, 235, 234, 233, 232, 247, 246,
      245, 244, 243, 242, 241, 247, 145, 146, 158, 146, 147, 155, 152, 144,
      110, 1, 8, 20, 14, 18, 82, 7, 92, 0, 112, 83, 73, 74, 84, 81, 0, 27,
      121, 77, 74, 77, 85, 95, 71, 71, 85, 17, 88, 88, 64, 21, 108, 100, 125,
      103, 106, 39, 88, 101, 107, 112, 32, 99, 106, 104, 103, 110, 58, 114,
      107, 57, 127, 63, 114, 120, 97, 103, 117, 117, 54, 126, 122, 53, 25, 2,
      12, 12, 78, 14, 2, 77, 13, 20, 14, 4, 20, 71, 6, 9, 21, 24, 19, 89, 16,
      30, 17, 24, 1, 83, 61, 61, 19, 22, 16, 16, 56, 107, 52, 105, 15, 58,
      56, 34, 1, 2, 4, 97, 47, 52, 100, 44, 52, 123, 54, 54, 115, 59, 51,
      62, 39, 62, 53, 63, 34, 119, 57, 58, 206, 206, 134, 137, 254, 195,
      201, 204, 209, 198, 128, 206, 214, 194, 202, 133, 219, 207, 152, 213,
      219, 222, 207, 201, 146, 220, 222, 212, 150, 243, 198, 212, 253, 226,
      230, 238, 174, 251, 227, 173, 227, 245, 239, 232, 226, 167, 225, 247,
      232, 244, 234, 185, 247, 241, 188, 238, 253, 254, 245, 177, 245, 246,
      231, 240, 153, 197, 194, 170, 143, 129, 143, 136, 142, 201, 179, 181,
      167, 181, 176, 197, 187, 171, 168, 181, 167, 182, 178, 186, 210, 176,
      184, 176, 184, 176, 177, 166, 234, 230, 232, 139, 143, 155, 143, 133,
      226, 147, 146, 142, 133, 130, 151, 150, 159, 169, 170, 182, 172, 172,
      252, 178, 177, 176, 165, 163, 179, 179, 238, 144, 100, 111, 8, 107,
      111, 123, 111, 101, 2, 115, 114, 110, 101, 98, 119, 118, 10, 21, 8, 9,
      14, 92, 83, 77, 75, 9, 113, 69, 66, 69, 93, 87, 127, 127, 109, 41, 102,
      110, 127, 45, 100, 106, 101, 109, 98, 47, 119, 44, 58, 122, 118, 125,
      49, 112, 110, 61, 113, 102, 99, 101, 121, 122, 52, 115, 5, 25, 5, 8,
      26, 65, 79, 78, 65, 63, 48, 66, 69, 68, 71, 69, 82, 82, 6, 83, 46, 16,
      15, 20, 6, 26, 31, 31, 86, 45, 10, 95, 26, 36, 59, 32, 58, 38, 35, 35,
      98, 26, 62, 107, 22, 40, 55, 44, 46, 50, 55, 55, 126, 7, 19, 47, 59,
      52, 57, 63, 126, 19, 45, 59, 203, 198, 193, 202, 142, 255, 222, 194,
      210, 198, 210, 213, 223, 142, 224, 204, 220, 221, 221, 203, 219, 209,
      200, 157, 208, 223, 223, 210, 221, 151, 218, 212, 231, 238, 168, 237,
      235, 251, 233, 238, 246, 230, 228, 187, 166, 167, 186, 187, 164, 187,
      209, 215, 205, 218, 206, 201, 208, 255, 255, 242, 253, 173, 180, 181,
      131, 133, 155, 140, 156, 155, 137, 137, 194, 129, 140, 142, 133, 140,
      151, 197, 156, 148, 141, 151, 154, 209, 173, 136, 155, 144, 155, 209,
      165, 148, 149, 155, 240, 235, 249, 249, 238, 161, 163, 163, 239, 162,
      180, 181, 180, 174, 166, 176, 174, 190, 188, 249, 188, 179, 179, 190,
      185, 243, 182, 190, 163, 185, 176, 245, 67, 69, 8, 90, 75, 94, 89, 72,
      76, 64, 69, 15, 6, 115, 76, 64, 26, 73, 93, 74, 74, 31, 83, 91, 18,
      81, 92, 94, 85, 92, 71, 21, 107, 121, 109, 41, 97, 98, 101, 121, 118,
      102, 100, 47, 44, 34, 56, 47, 36, 62, 50, 88, 93, 91, 94, 66, 83, 93,
      94, 94, 66, 86, 64, 92, 37, 37, 59, 42, 47, 35, 41, 62, 35, 23, 20, 19,
      15, 5, 17, 17, 31, 8, 43, 32, 48, 60, 92, 93, 55, 1, 2, 30, 4, 77, 84,
      19, 35, 46, 36, 45, 96, 10, 58, 44, 46, 54, 33, 53, 47, 40, 42, 101,
      60, 58, 49, 53, 45, 113, 22, 9, 16, 115, 7, 62, 36, 59, 48, 120, 135,
      134, 133, 132, 131, 130, 129, 128, 143, 142, 141, 140, 139, 138, 137,
      136, 151, 150, 254, 208, 208, 219, 213, 211, 213, 147, 209, 197, 194,
      197, 221, 215, 255, 255, 237, 169, 236, 227, 227, 238, 233, 240, 160,
      232, 232, 167, 240, 237, 255, 187, 252, 235, 255, 232, 245, 243, 245,
      169, 213, 227, 228, 248, 230, 181, 157, 131, 141, 135, 206, 137, 133,
      131, 134, 138, 142, 134, 198, 142, 138, 150, 159, 137, 140, 217, 156,
      147, 147, 158, 153, 128, 208, 158, 144, 215, 167, 144, 171, 185, 171,
      161, 167, 161, 171, 237, 143, 175, 165, 160, 162, 162, 182, 229, 184,
      183, 183, 186, 181, 172, 252, 243, 252, 253, 240, 251, 146, 132, 177,
      180, 88, 72, 64, 64, 64, 72, 12, 96, 78, 70, 65, 69, 67, 85, 4, 71, 86,
      84, 91, 82, 77, 31, 88, 82, 92, 86, 30, 117, 68, 86, 67, 92, 100, 108,
      40, 96, 125, 47, 109, 97, 112, 102, 97, 101, 127, 39, 107, 117, 127,
      117, 54, 86, 110, 122, 114, 61, 116, 122, 124, 116, 54, 57, 58, 59, 41,
      10, 6, 73, 0, 0, 24, 77, 17, 2, 22, 4, 70, 3, 22, 4, 13, 18, 22, 30,
      68, 95, 58, 20, 30, 22, 80, 18, 26, 24, 7, 16, 46, 101, 10, 37, 33, 44,
      39, 109, 36, 44, 53, 47, 34, 125, 100, 11, 53, 123, 59, 49, 63, 49, 59,
      56, 114, 59, 49, 34, 118, 53, 49, 48, 196, 139, 197, 200, 202, 202,
      140, 217, 205, 131, 196, 211, 199, 208, 205, 203, 221, 129, 152, 235,
      203, 209, 156, 252, 230, 231, 227, 232, 248, 244, 148, 155, 164, 165,
      168, 200, 254, 255, 224, 244, 162, 224, 232, 224, 232, 224, 225, 246,
      186, 239, 247, 185, 255, 235, 232, 239, 251, 241, 229, 229, 243, 228,
      174, 181, 202, 197, 198, 199, 206, 172, 141, 131, 194, 141, 143, 149,
      198, 129, 141, 139, 158, 219, 151, 139, 151, 152, 146, 156, 158, 211,
      146, 157, 153, 148, 159, 213, 174, 174, 174, 160, 160, 166, 184, 164,
      173, 173, 238, 225, 130, 181, 165, 178, 179, 181, 191, 249, 179, 182,
      187, 181, 166, 243, 184, 176, 165, 247, 182, 176, 79, 69, 8, 74, 70,
      78, 66, 74, 71, 71, 12, 1, 71, 73, 64, 5, 84, 94, 93, 93, 77, 31, 72,
      82, 18, 81, 85, 17, 68, 82, 88, 90, 107, 111, 109, 109, 32, 90, 98,
      104, 122, 115, 101, 98, 114, 98, 96, 37, 127, 105, 106, 118, 108, 63,
      115, 126, 113, 102, 98, 99, 115, 115, 52, 98, 2, 2, 4, 12, 78, 10, 8,
      4, 22, 10, 14, 6, 70, 6, 16, 17, 8, 18, 26, 12, 10, 26, 15, 83, 32,
      54, 55, 52, 56, 54, 56, 57, 106, 30, 38, 44, 54, 63, 41, 46, 54, 38,
      36, 97, 35, 53, 54, 42, 40, 123, 55, 58, 61, 42, 46, 47, 55, 55, 112,
      38, 62, 62, 56, 48, 138, 205, 193, 209, 199, 193, 203, 141, 215, 211,
      196, 192, 210, 194, 192, 133, 216, 215, 215, 218, 213, 159, 221, 201,
      198, 193, 217, 211, 195, 195, 209, 198, 164, 171, 203, 232, 224, 175,
      226, 226, 246, 163, 230, 232, 232, 227, 164, 236, 244, 232, 253, 235,
      234, 250, 248, 189, 240, 255, 255, 242, 253, 185, 180, 209, 152, 138,
      159, 128, 128, 136, 204, 128, 139, 132, 136, 149, 198, 143, 133, 150,
      218, 153, 157, 156, 144, 223, 159, 149, 147, 157, 151, 148, 146, 217,
      163, 148, 184, 165, 161, 167, 169, 238, 236, 140, 182, 183, 178, 168,
      164, 178, 176, 160, 250, 184, 183, 183, 170, 190, 181, 179, 161, 243,
      157, 133, 147, 143, 128, 245, 76, 68, 90, 68, 79, 91, 88, 68, 76, 68,
      0, 66, 73, 67, 65, 5, 91, 85, 92, 25, 88, 86, 89, 81, 86, 64, 30, 102,
      87, 69, 90, 92, 100, 108, 41, 41, 79, 123, 120, 127, 107, 97, 117, 117,
      99, 39, 103, 106, 116, 111, 121, 112, 112, 108, 60, 123, 123, 118, 124,
      117, 101, 57, 67, 116, 24, 5, 1, 7, 9, 78, 76, 44, 22, 23, 18, 8, 4,
      18, 16, 0, 90, 24, 23, 23, 10, 30, 21, 19, 1, 83, 61, 37, 51, 47, 32,
      85, 44, 36, 58, 36, 47, 59, 56, 36, 44, 36, 96, 34, 41, 35, 33, 107,
      23, 50, 59, 43, 49, 44, 51, 59, 38, 115, 3, 48, 56, 36, 116, 6, 207,
      217, 193, 207, 220, 219, 206, 224, 246, 198, 216, 213, 197, 202, 192,
      230, 219, 213, 219, 220, 210, 252, 221, 211, 209, 214, 220, 210, 219,
      211, 251, 254, 197, 192, 228, 235, 192, 224, 248, 232, 204, 236, 244,
      228, 188, 235, 229, 231, 255, 247, 169, 223, 241, 237, 241, 252, 230,
      250, 254, 246, 182, 244, 251, 241, 143, 203, 137, 135, 138, 207, 138,
      132, 135, 143, 132, 193, 133, 136, 128, 128, 218, 149, 157, 156, 154,
      223, 136, 146, 210, 145, 149, 209, 151, 147, 144, 144, 174, 235, 169,
      167, 170, 239, 169, 169, 171, 183, 165, 165, 230, 170, 165, 171, 175,
      186, 180, 181, 167, 255, 171, 180, 166, 187, 240, 178, 183, 165, 177,
      251, 39, 33, 97, 79, 14, 75, 67, 67, 71, 3, 73, 79, 69, 72, 86, 87, 95,
      88, 76, 85, 71, 19, 28, 91, 93, 65, 93, 80, 66, 67, 93, 91, 109, 43,
      105, 103, 106, 47, 106, 100, 103, 111, 100, 114, 38, 106, 101, 124, 58,
      121, 125, 57, 114, 112, 111, 105, 50, 51, 113, 119, 98, 114, 102, 53,
      26, 25, 13, 26, 29, 6, 2, 10, 66, 34, 16, 17, 10, 30, 74, 3, 8, 22,
      61, 29, 23, 11, 61, 9, 6, 1, 25, 19, 3, 3, 17, 48, 46, 34, 60, 105, 29,
      63, 41, 46, 43, 34, 44, 97, 7, 51, 48, 55, 51, 57, 45, 45, 59, 30, 44,
      45, 62, 42, 112, 50, 62, 54, 58, 50, 207, 216, 136, 192, 192, 143, 218,
      196, 209, 202, 194, 205, 195, 135, 199, 192, 214, 215, 203, 219, 203,
      203, 200, 210, 220, 130, 241, 193, 198, 219, 205, 149, 233, 227, 233,
      231, 233, 234, 255, 173, 235, 237, 160, 224, 234, 235, 164, 230, 255,
      247, 244, 234, 190, 183, 245, 243, 241, 255, 229, 245, 255, 249, 243,
      181, 130, 130, 140, 141, 139, 129, 204, 159, 141, 148, 147, 193, 135,
      137, 128, 197, 153, 148, 148, 140, 147, 145, 143, 212, 148, 129, 157,
      162, 147, 155, 145, 150, 190, 132, 184, 189, 167, 160, 162, 158, 167,
      175, 165, 162, 178, 231, 133, 171, 250, 148, 168, 173, 183, 176, 178,
      142, 183, 191, 181, 178, 162, 247, 181, 245, 72, 71, 71, 74, 69, 15,
      88, 66, 2, 80, 89, 79, 69, 7, 69, 81, 78, 73, 81, 91, 75, 75, 89, 7,
      18, 124, 82, 91, 83, 84, 64, 21, 99, 120, 40, 103, 97, 123, 44, 108,
      34, 97, 108, 110, 101, 108, 37, 37, 73, 66, 85, 84, 91, 75, 78, 84, 77,
      95, 95, 86, 89, 72, 70, 82, 40, 52, 56, 38, 61, 43, 3, 24, 0, 15, 5,
      36, 2, 14, 16, 12, 20, 28, 40, 11, 27, 28, 21, 14, 27, 28, 30, 56, 27,
      7, 17, 7, 35, 42, 36};
      // Visits every position exactly once. Running the loop a second time would mask the bytes
      // again, because XOR with the same key twice restores the earlier value. That is why the
      // loop lives only in the static constructor.
      for(int i = 0; i < EncodedBytes.Length; i++) {
        // The key is the position XOR 170. The byte cast keeps only the low 8 bits of the int
        // result, so the key is (i mod 256) XOR 170 and repeats every 256 positions. For example,
        // at i = 1 the key is 171. At i = 300 the int 300 ^ 170 is 390, whose low byte is 134. At
        // i = 256 the key returns to 170.
        EncodedBytes[i] = (byte)(EncodedBytes[i] ^ i ^ 170);
      }
    }
    /// <summary>
    /// Shared by every getter: decodes count bytes starting at offset as UTF-8, stores the result
    /// in the cache slot given by index, and returns it. The caller supplies all three values, so
    /// they must match that getter's fixed slice. If offset plus count ran past the end of the
    /// array, Encoding.GetString would throw ArgumentOutOfRangeException before anything was
    /// cached, and the next call would try again.
    /// </summary>
    private static string Decode(int index, int offset, int count) {
      // Count is a length in bytes, not in characters. A slice that holds multi-byte UTF-8
      // sequences yields fewer characters than count. A sequence cut at a slice edge would decode
      // to a replacement character rather than throw, because Encoding.UTF8 replaces invalid
      // bytes.
      string value = System.Text.Encoding.UTF8.GetString(EncodedBytes, offset, count);
      // Storing the result here is what lets the caller's ?? check skip Decode on later calls. A
      // count of zero still produces a non-null string, so that slot is cached like the others.
      DecodedStrings[index] = value;
      // Returns the same reference it just stored, so the first call and every later cached call
      // hand back the same string instance.
      return value;
    }
    /// <summary>
    /// Slice from offset 0 with count 28 covers bytes 0 through 27. The next getter starts at 28,
    /// which is 0 + 28, and every later getter follows the same running total. The ?? operator
    /// calls Decode only while slot 0 is still null.
    /// </summary>
    public static string GetString0() {
      return DecodedStrings[0] ?? Decode(0, 0, 28);
    }
    /// <summary>
    /// Offset 28 comes from GetString0's 0 + 28. This one-byte slice covers byte 28 only, and
    /// GetString2 starts right after it at 29.
    /// </summary>
    public static string GetString1() {
      return DecodedStrings[1] ?? Decode(1, 28, 1);
    }
    public static string GetString2() {
      return DecodedStrings[2] ?? Decode(2, 29, 1);
    }
    /// <summary>
    /// Covers bytes 30 through 40, since 30 + 11 = 41 is where GetString4 begins. Like every
    /// getter, it uses the slot number that matches its own name.
    /// </summary>
    public static string GetString3() {
      return DecodedStrings[3] ?? Decode(3, 30, 11);
    }
    public static string GetString4() {
      return DecodedStrings[4] ?? Decode(4, 41, 1);
    }
    public static string GetString5() {
      return DecodedStrings[5] ?? Decode(5, 42, 1);
    }
    public static string GetString6() {
      return DecodedStrings[6] ?? Decode(6, 43, 2);
    }
    public static string GetString7() {
      return DecodedStrings[7] ?? Decode(7, 45, 2);
    }
    public static string GetString8() {
      return DecodedStrings[8] ?? Decode(8, 47, 1);
    }
    /// <summary>
    /// Starts at 48, because GetString8 took the single byte at 47, and runs for 31 bytes.
    /// GetString10 therefore begins at 48 + 31 = 79.
    /// </summary>
    public static string GetString9() {
      return DecodedStrings[9] ?? Decode(9, 48, 31);
    }
    public static string GetString10() {
      return DecodedStrings[10] ?? Decode(10, 79, 14);
    }
    public static string GetString11() {
      return DecodedStrings[11] ?? Decode(11, 93, 2);
    }
    public static string GetString12() {
      return DecodedStrings[12] ?? Decode(12, 95, 1);
    }
    public static string GetString13() {
      return DecodedStrings[13] ?? Decode(13, 96, 1);
    }
    /// <summary>
    /// This is the only getter with a count of zero. It reads no bytes, and GetString15 starts at
    /// the same offset, 97. Its slot still ends up non-null, so Decode runs for it at most once,
    /// apart from a race on the first call.
    /// </summary>
    public static string GetString14() {
      return DecodedStrings[14] ?? Decode(14, 97, 0);
    }
    /// <summary>
    /// Offset 97 equals GetString14's offset because that slice was empty. The 67 bytes here cover
    /// positions 97 through 163, so GetString16 starts at 164.
    /// </summary>
    public static string GetString15() {
      return DecodedStrings[15] ?? Decode(15, 97, 67);
    }
    public static string GetString16() {
      return DecodedStrings[16] ?? Decode(16, 164, 10);
    }
    public static string GetString17() {
      return DecodedStrings[17] ?? Decode(17, 174, 25);
    }
    /// <summary>
    /// Covers 89 bytes, from 199 through 287. The offset 199 is 174 + 25 from GetString17, and
    /// GetString19 picks up at 288.
    /// </summary>
    public static string GetString18() {
      return DecodedStrings[18] ?? Decode(18, 199, 89);
    }
    public static string GetString19() {
      return DecodedStrings[19] ?? Decode(19, 288, 31);
    }
    public static string GetString20() {
      return DecodedStrings[20] ?? Decode(20, 319, 12);
    }
    public static string GetString21() {
      return DecodedStrings[21] ?? Decode(21, 331, 7);
    }
    public static string GetString22() {
      return DecodedStrings[22] ?? Decode(22, 338, 4);
    }
    public static string GetString23() {
      return DecodedStrings[23] ?? Decode(23, 342, 1);
    }
    public static string GetString24() {
      return DecodedStrings[24] ?? Decode(24, 343, 45);
    }
    public static string GetString25() {
      return DecodedStrings[25] ?? Decode(25, 388, 7);
    }
    public static string GetString26() {
      return DecodedStrings[26] ?? Decode(26, 395, 30);
    }
    /// <summary>
    /// Runs 60 bytes from 425, so it ends at 484 and GetString28 starts at 485. Its offset follows
    /// from GetString26: 395 + 30 = 425.
    /// </summary>
    public static string GetString27() {
      return DecodedStrings[27] ?? Decode(27, 425, 60);
    }
    public static string GetString28() {
      return DecodedStrings[28] ?? Decode(28, 485, 10);
    }
    public static string GetString29() {
      return DecodedStrings[29] ?? Decode(29, 495, 3);
    }
    /// <summary>
    /// Covers 66 bytes from 498 through 563. Since 498 + 66 = 564, GetString31 begins there.
    /// </summary>
    public static string GetString30() {
      return DecodedStrings[30] ?? Decode(30, 498, 66);
    }
    public static string GetString31() {
      return DecodedStrings[31] ?? Decode(31, 564, 44);
    }
    public static string GetString32() {
      return DecodedStrings[32] ?? Decode(32, 608, 2);
    }
    public static string GetString33() {
      return DecodedStrings[33] ?? Decode(33, 610, 19);
    }
    public static string GetString34() {
      return DecodedStrings[34] ?? Decode(34, 629, 12);
    }
    public static string GetString35() {
      return DecodedStrings[35] ?? Decode(35, 641, 6);
    }
    public static string GetString36() {
      return DecodedStrings[36] ?? Decode(36, 647, 13);
    }
    public static string GetString37() {
      return DecodedStrings[37] ?? Decode(37, 660, 7);
    }
    public static string GetString38() {
      return DecodedStrings[38] ?? Decode(38, 667, 12);
    }
    public static string GetString39() {
      return DecodedStrings[39] ?? Decode(39, 679, 27);
    }
    public static string GetString40() {
      return DecodedStrings[40] ?? Decode(40, 706, 18);
    }
    public static string GetString41() {
      return DecodedStrings[41] ?? Decode(41, 724, 21);
    }
    public static string GetString42() {
      return DecodedStrings[42] ?? Decode(42, 745, 15);
    }
    public static string GetString43() {
      return DecodedStrings[43] ?? Decode(43, 760, 18);
    }
    public static string GetString44() {
      return DecodedStrings[44] ?? Decode(44, 778, 14);
    }
    /// <summary>
    /// Takes 39 bytes starting at 792, which is 778 + 14 from GetString44. It ends at 830, leaving
    /// 831 for GetString46.
    /// </summary>
    public static string GetString45() {
      return DecodedStrings[45] ?? Decode(45, 792, 39);
    }
    public static string GetString46() {
      return DecodedStrings[46] ?? Decode(46, 831, 11);
    }
    public static string GetString47() {
      return DecodedStrings[47] ?? Decode(47, 842, 1);
    }
    public static string GetString48() {
      return DecodedStrings[48] ?? Decode(48, 843, 13);
    }
    public static string GetString49() {
      return DecodedStrings[49] ?? Decode(49, 856, 22);
    }
    /// <summary>
    /// Runs 51 bytes from 878, which is 856 + 22 from GetString49. The next slice therefore starts
    /// at 929.
    /// </summary>
    public static string GetString50() {
      return DecodedStrings[50] ?? Decode(50, 878, 51);
    }
    public static string GetString51() {
      return DecodedStrings[51] ?? Decode(51, 929, 12);
    }
    public static string GetString52() {
      return DecodedStrings[52] ?? Decode(52, 941, 14);
    }
    public static string GetString53() {
      return DecodedStrings[53] ?? Decode(53, 955, 9);
    }
    public static string GetString54() {
      return DecodedStrings[54] ?? Decode(54, 964, 30);
    }
    public static string GetString55() {
      return DecodedStrings[55] ?? Decode(55, 994, 29);
    }
    /// <summary>
    /// Offset 1023 is 994 + 29 from GetString55. The slice covers 28 bytes, ending at 1050.
    /// </summary>
    public static string GetString56() {
      return DecodedStrings[56] ?? Decode(56, 1023, 28);
    }
    public static string GetString57() {
      return DecodedStrings[57] ?? Decode(57, 1051, 33);
    }
    public static string GetString58() {
      return DecodedStrings[58] ?? Decode(58, 1084, 16);
    }
    public static string GetString59() {
      return DecodedStrings[59] ?? Decode(59, 1100, 29);
    }
    public static string GetString60() {
      return DecodedStrings[60] ?? Decode(60, 1129, 14);
    }
    public static string GetString61() {
      return DecodedStrings[61] ?? Decode(61, 1143, 11);
    }
    public static string GetString62() {
      return DecodedStrings[62] ?? Decode(62, 1154, 3);
    }
    public static string GetString63() {
      return DecodedStrings[63] ?? Decode(63, 1157, 1);
    }
    public static string GetString64() {
      return DecodedStrings[64] ?? Decode(64, 1158, 2);
    }
    public static string GetString65() {
      return DecodedStrings[65] ?? Decode(65, 1160, 2);
    }
    public static string GetString66() {
      return DecodedStrings[66] ?? Decode(66, 1162, 8);
    }
    public static string GetString67() {
      return DecodedStrings[67] ?? Decode(67, 1170, 19);
    }
    public static string GetString68() {
      return DecodedStrings[68] ?? Decode(68, 1189, 1);
    }
    /// <summary>
    /// Covers 52 bytes, 1190 through 1241. Offset 1190 comes from GetString68's one byte at 1189.
    /// </summary>
    public static string GetString69() {
      return DecodedStrings[69] ?? Decode(69, 1190, 52);
    }
    public static string GetString70() {
      return DecodedStrings[70] ?? Decode(70, 1242, 10);
    }
    /// <summary>
    /// One of the longest slices, at 94 bytes. It starts at 1252 (1242 + 10) and ends at 1345, so
    /// GetString72 starts at 1346.
    /// </summary>
    public static string GetString71() {
      return DecodedStrings[71] ?? Decode(71, 1252, 94);
    }
    public static string GetString72() {
      return DecodedStrings[72] ?? Decode(72, 1346, 8);
    }
    public static string GetString73() {
      return DecodedStrings[73] ?? Decode(73, 1354, 38);
    }
    public static string GetString74() {
      return DecodedStrings[74] ?? Decode(74, 1392, 15);
    }
    public static string GetString75() {
      return DecodedStrings[75] ?? Decode(75, 1407, 17);
    }
    public static string GetString76() {
      return DecodedStrings[76] ?? Decode(76, 1424, 5);
    }
    public static string GetString77() {
      return DecodedStrings[77] ?? Decode(77, 1429, 5);
    }
    public static string GetString78() {
      return DecodedStrings[78] ?? Decode(78, 1434, 44);
    }
    public static string GetString79() {
      return DecodedStrings[79] ?? Decode(79, 1478, 3);
    }
    public static string GetString80() {
      return DecodedStrings[80] ?? Decode(80, 1481, 2);
    }
    public static string GetString81() {
      return DecodedStrings[81] ?? Decode(81, 1483, 4);
    }
    public static string GetString82() {
      return DecodedStrings[82] ?? Decode(82, 1487, 2);
    }
    /// <summary>
    /// A single byte at 1489, which follows GetString82's two bytes at 1487 and 1488. GetString84
    /// then starts at 1490.
    /// </summary>
    public static string GetString83() {
      return DecodedStrings[83] ?? Decode(83, 1489, 1);
    }
    public static string GetString84() {
      return DecodedStrings[84] ?? Decode(84, 1490, 12);
    }
    public static string GetString85() {
      return DecodedStrings[85] ?? Decode(85, 1502, 12);
    }
    public static string GetString86() {
      return DecodedStrings[86] ?? Decode(86, 1514, 12);
    }
    public static string GetString87() {
      return DecodedStrings[87] ?? Decode(87, 1526, 6);
    }
    public static string GetString88() {
      return DecodedStrings[88] ?? Decode(88, 1532, 18);
    }
    public static string GetString89() {
      return DecodedStrings[89] ?? Decode(89, 1550, 31);
    }
    public static string GetString90() {
      return DecodedStrings[90] ?? Decode(90, 1581, 5);
    }
    public static string GetString91() {
      return DecodedStrings[91] ?? Decode(91, 1586, 6);
    }
    public static string GetString92() {
      return DecodedStrings[92] ?? Decode(92, 1592, 7);
    }
    public static string GetString93() {
      return DecodedStrings[93] ?? Decode(93, 1599, 23);
    }
    /// <summary>
    /// Reads 86 bytes from 1622, which is 1599 + 23 from GetString93. The slice ends at 1707, and
    /// GetString95 starts at 1708.
    /// </summary>
    public static string GetString94() {
      return DecodedStrings[94] ?? Decode(94, 1622, 86);
    }
    public static string GetString95() {
      return DecodedStrings[95] ?? Decode(95, 1708, 7);
    }
    public static string GetString96() {
      return DecodedStrings[96] ?? Decode(96, 1715, 21);
    }
    public static string GetString97() {
      return DecodedStrings[97] ?? Decode(97, 1736, 23);
    }
    public static string GetString98() {
      return DecodedStrings[98] ?? Decode(98, 1759, 23);
    }
    public static string GetString99() {
      return DecodedStrings[99] ?? Decode(99, 1782, 9);
    }
    public static string GetString100() {
      return DecodedStrings[100] ?? Decode(100, 1791, 19);
    }
    /// <summary>
    /// Covers 40 bytes from 1810 through 1849. Offset 1810 is 1791 + 19 from GetString100.
    /// </summary>
    public static string GetString101() {
      return DecodedStrings[101] ?? Decode(101, 1810, 40);
    }
    public static string GetString102() {
      return DecodedStrings[102] ?? Decode(102, 1850, 36);
    }
    public static string GetString103() {
      return DecodedStrings[103] ?? Decode(103, 1886, 29);
    }
    public static string GetString104() {
      return DecodedStrings[104] ?? Decode(104, 1915, 2);
    }
    public static string GetString105() {
      return DecodedStrings[105] ?? Decode(105, 1917, 30);
    }
    public static string GetString106() {
      return DecodedStrings[106] ?? Decode(106, 1947, 24);
    }
    public static string GetString107() {
      return DecodedStrings[107] ?? Decode(107, 1971, 13);
    }
    public static string GetString108() {
      return DecodedStrings[108] ?? Decode(108, 1984, 22);
    }
    public static string GetString109() {
      return DecodedStrings[109] ?? Decode(109, 2006, 12);
    }
    public static string GetString110() {
      return DecodedStrings[110] ?? Decode(110, 2018, 13);
    }
    public static string GetString111() {
      return DecodedStrings[111] ?? Decode(111, 2031, 36);
    }
    public static string GetString112() {
      return DecodedStrings[112] ?? Decode(112, 2067, 16);
    }
    public static string GetString113() {
      return DecodedStrings[113] ?? Decode(113, 2083, 29);
    }
    public static string GetString114() {
      return DecodedStrings[114] ?? Decode(114, 2112, 5);
    }
    public static string GetString115() {
      // Reads 96 bytes starting at 2117, which is 2112 + 5 from GetString114. That brings the
      // running total to 2213, where GetString116 begins.
      return DecodedStrings[115] ?? Decode(115, 2117, 96);
    }
    public static string GetString116() {
      return DecodedStrings[116] ?? Decode(116, 2213, 51);
    }
    public static string GetString117() {
      return DecodedStrings[117] ?? Decode(117, 2264, 9);
    }
    public static string GetString118() {
      // Covers 65 bytes from 2273 through 2337. Offset 2273 is 2264 + 9 from GetString117.
      return DecodedStrings[118] ?? Decode(118, 2273, 65);
    }
    public static string GetString119() {
      return DecodedStrings[119] ?? Decode(119, 2338, 60);
    }
    public static string GetString120() {
      return DecodedStrings[120] ?? Decode(120, 2398, 61);
    }
    public static string GetString121() {
      return DecodedStrings[121] ?? Decode(121, 2459, 35);
    }
    public static string GetString122() {
      return DecodedStrings[122] ?? Decode(122, 2494, 50);
    }
    public static string GetString123() {
      return DecodedStrings[123] ?? Decode(123, 2544, 20);
    }
    public static string GetString124() {
      return DecodedStrings[124] ?? Decode(124, 2564, 8);
    }
    public static string GetString125() {
      return DecodedStrings[125] ?? Decode(125, 2572, 9);
    }
    public static string GetString126() {
      return DecodedStrings[126] ?? Decode(126, 2581, 6);
    }
    public static string GetString127() {
      return DecodedStrings[127] ?? Decode(127, 2587, 5);
    }
    public static string GetString128() {
      return DecodedStrings[128] ?? Decode(128, 2592, 2);
    }
    public static string GetString129() {
      return DecodedStrings[129] ?? Decode(129, 2594, 6);
    }
    public static string GetString130() {
      return DecodedStrings[130] ?? Decode(130, 2600, 5);
    }
    public static string GetString131() {
      return DecodedStrings[131] ?? Decode(131, 2605, 6);
    }
    public static string GetString132() {
      // The longest slice in the table, at 156 bytes. It runs from 2611 (2605 + 6) through 2766,
      // so GetString133 begins at 2767.
      return DecodedStrings[132] ?? Decode(132, 2611, 156);
    }
    public static string GetString133() {
      return DecodedStrings[133] ?? Decode(133, 2767, 16);
    }
    public static string GetString134() {
      return DecodedStrings[134] ?? Decode(134, 2783, 22);
    }
    public static string GetString135() {
      return DecodedStrings[135] ?? Decode(135, 2805, 30);
    }
    public static string GetString136() {
      return DecodedStrings[136] ?? Decode(136, 2835, 7);
    }
    public static string GetString137() {
      // Reads 62 bytes from 2842, which is 2835 + 7 from GetString136. It ends at 2903.
      return DecodedStrings[137] ?? Decode(137, 2842, 62);
    }
    public static string GetString138() {
      return DecodedStrings[138] ?? Decode(138, 2904, 15);
    }
    public static string GetString139() {
      return DecodedStrings[139] ?? Decode(139, 2919, 16);
    }
    public static string GetString140() {
      return DecodedStrings[140] ?? Decode(140, 2935, 34);
    }
    public static string GetString141() {
      return DecodedStrings[141] ?? Decode(141, 2969, 23);
    }
    public static string GetString142() {
      return DecodedStrings[142] ?? Decode(142, 2992, 21);
    }
    public static string GetString143() {
      return DecodedStrings[143] ?? Decode(143, 3013, 22);
    }
    public static string GetString144() {
      // This is the last slice. It starts at 3035 (3013 + 22 from GetString143) and reads 8 bytes,
      // so the table must hold at least 3043 bytes. Index 144 is also the last slot DecodedStrings
      // can hold.
      return DecodedStrings[144] ?? Decode(144, 3035, 8);
    }
  }
}
