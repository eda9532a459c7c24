' Holds 72 strings as one UTF-8 byte block, which the shared constructor transforms in place
' before any member can be used. Each GetStringNN accessor names a fixed slot, byte offset and
' byte count. On its first call, DecodeString turns that slice into a String and stores it in
' CachedStrings; later calls return the stored value without touching the bytes. The slices are
' laid end to end in slot order, so the offsets, the counts and the array contents must change
' together.
Imports System.Runtime.InteropServices

Namespace App.Strings
''' <summary>
''' LayoutKind.Auto lets the runtime order the fields; the class holds only Shared fields, and
''' nothing in the shown code depends on their order.
''' </summary>
<StructLayoutAttribute(LayoutKind.Auto, CharSet:=CharSet.Auto)> _
Friend Class StringTable
    ''' <summary>
    ''' Holds the bytes only after the shared constructor's loop has rewritten them, and the
    ''' accessors' offsets index into that rewritten form. Replacing this array from elsewhere in
    ''' the assembly changes what any slot not yet cached decodes to.
    ''' </summary>
    Friend Shared EncodedData() As Byte
    ''' <summary>
    ''' Has one slot per accessor, indices 0 to 71, and Nothing marks a slot not yet decoded. Once a
    ''' slot is filled, its bytes in EncodedData are never read again.
    ''' </summary>
    Friend Shared CachedStrings() As String

    ''' <summary>
    ''' Reads count bytes as UTF-8, so count is a byte count, and a slice holding multi-byte
    ''' sequences yields fewer characters than count. Storing into the cache before returning is
    ''' what lets the accessor's If skip this method next time. No lock guards the store, so two
    ''' threads making a first call together can both decode; each builds an equal string from the
    ''' same bytes, and the later store replaces the earlier.
    ''' </summary>
    Private Shared Function DecodeString(ByVal index As Integer, ByVal offset As Integer, ByVal count As Integer) As String
        ' If offset plus count ran past EncodedData.Length, GetString would raise
        ' ArgumentOutOfRangeException; every existing entry ends within the array.
        Dim text As String = System.Text.Encoding.UTF8.GetString(EncodedData, offset, count)
        CachedStrings(index) = text
        Return text
    End Function

    Public Shared Function GetString00() As String
        ' The two-argument If returns CachedStrings(0) when it is not Nothing, and only otherwise
        ' evaluates DecodeString, so bytes 0 to 5 are decoded once. Every accessor below follows
        ' this pattern, and its slot, offset and count must agree with each other and with the
        ' neighbouring entries.
        Return If(CachedStrings(0), DecodeString(0, 0, 6))
    End Function

    Public Shared Function GetString01() As String
        ' Offsets chain from one slice to the next: slot 0 covers bytes 0 to 5, so slot 1 starts
        ' at 0 + 6 = 6 and covers 6 to 11, and slot 2 starts at 12. Inserting or resizing a slice
        ' means shifting every later offset by the same amount.
        Return If(CachedStrings(1), DecodeString(1, 6, 6))
    End Function

    Public Shared Function GetString02() As String
        Return If(CachedStrings(2), DecodeString(2, 12, 1))
    End Function

    Public Shared Function GetString03() As String
        ' Starts at 13 = 12 + 1, right after the one-byte slice of slot 2, and ends at 21, so slot
        ' 4 begins at 22.
        Return If(CachedStrings(3), DecodeString(3, 13, 9))
    End Function

    Public Shared Function GetString04() As String
        Return If(CachedStrings(4), DecodeString(4, 22, 10))
    End Function

    Public Shared Function GetString05() As String
        Return If(CachedStrings(5), DecodeString(5, 32, 4))
    End Function

    Public Shared Function GetString06() As String
        ' Takes 26 bytes from 36, ending at 61, so slot 7 begins at 62.
        Return If(CachedStrings(6), DecodeString(6, 36, 26))
    End Function

    Public Shared Function GetString07() As String
        Return If(CachedStrings(7), DecodeString(7, 62, 13))
    End Function

    Public Shared Function GetString08() As String
        Return If(CachedStrings(8), DecodeString(8, 75, 13))
    End Function

    Public Shared Function GetString09() As String
        Return If(CachedStrings(9), DecodeString(9, 88, 9))
    End Function

    Public Shared Function GetString10() As String
        Return If(CachedStrings(10), DecodeString(10, 97, 9))
    End Function

    Public Shared Function GetString11() As String
        Return If(CachedStrings(11), DecodeString(11, 106, 12))
    End Function

    Public Shared Function GetString12() As String
        Return If(CachedStrings(12), DecodeString(12, 118, 9))
    End Function

    Public Shared Function GetString13() As String
        Return If(CachedStrings(13), DecodeString(13, 127, 6))
    End Function

    Public Shared Function GetString14() As String
        Return If(CachedStrings(14), DecodeString(14, 133, 5))
    End Function

    Public Shared Function GetString15() As String
        Return If(CachedStrings(15), DecodeString(15, 138, 2))
    End Function

    Public Shared Function GetString16() As String
        Return If(CachedStrings(16), DecodeString(16, 140, 10))
    End Function

    Public Shared Function GetString17() As String
        Return If(CachedStrings(17), DecodeString(17, 150, 13))
    End Function

    Public Shared Function GetString18() As String
        Return If(CachedStrings(18), DecodeString(18, 163, 13))
    End Function

    Public Shared Function GetString19() As String
        Return If(CachedStrings(19), DecodeString(19, 176, 14))
    End Function

    Public Shared Function GetString20() As String
        Return If(CachedStrings(20), DecodeString(20, 190, 16))
    End Function

    Public Shared Function GetString21() As String
        Return If(CachedStrings(21), DecodeString(21, 206, 3))
    End Function

    Public Shared Function GetString22() As String
        Return If(CachedStrings(22), DecodeString(22, 209, 6))
    End Function

    Public Shared Function GetString23() As String
        Return If(CachedStrings(23), DecodeString(23, 215, 15))
    End Function

    Public Shared Function GetString24() As String
        Return If(CachedStrings(24), DecodeString(24, 230, 13))
    End Function

    Public Shared Function GetString25() As String
        Return If(CachedStrings(25), DecodeString(25, 243, 11))
    End Function

    Public Shared Function GetString26() As String
        Return If(CachedStrings(26), DecodeString(26, 254, 8))
    End Function

    Public Shared Function GetString27() As String
        Return If(CachedStrings(27), DecodeString(27, 262, 13))
    End Function

    Public Shared Function GetString28() As String
        Return If(CachedStrings(28), DecodeString(28, 275, 6))
    End Function

    Public Shared Function GetString29() As String
        ' Even this 97-byte slice is read whole in one GetString call; the next slot starts at 281
        ' + 97 = 378.
        Return If(CachedStrings(29), DecodeString(29, 281, 97))
    End Function

    Public Shared Function GetString30() As String
        Return If(CachedStrings(30), DecodeString(30, 378, 16))
    End Function

    Public Shared Function GetString31() As String
        Return If(CachedStrings(31), DecodeString(31, 394, 23))
    End Function

    Public Shared Function GetString32() As String
        Return If(CachedStrings(32), DecodeString(32, 417, 12))
    End Function

    Public Shared Function GetString33() As String
        Return If(CachedStrings(33), DecodeString(33, 429, 10))
    End Function

    Public Shared Function GetString34() As String
        Return If(CachedStrings(34), DecodeString(34, 439, 4))
    End Function

    Public Shared Function GetString35() As String
        Return If(CachedStrings(35), DecodeString(35, 443, 9))
    End Function

    Public Shared Function GetString36() As String
        Return If(CachedStrings(36), DecodeString(36, 452, 10))
    End Function

    Public Shared Function GetString37() As String
        Return If(CachedStrings(37), DecodeString(37, 462, 6))
    End Function

    Public Shared Function GetString38() As String
        ' A zero count makes GetString return a zero-length string, which is not Nothing, so the
        ' cache still short-circuits later calls. Because this slice takes no bytes, slot 39
        ' starts at the same offset, 468.
        Return If(CachedStrings(38), DecodeString(38, 468, 0))
    End Function

    Public Shared Function GetString39() As String
        ' Begins at 468 because the previous slice is empty, runs through byte 519, and slot 40
        ' starts at 520.
        Return If(CachedStrings(39), DecodeString(39, 468, 52))
    End Function

    Public Shared Function GetString40() As String
        Return If(CachedStrings(40), DecodeString(40, 520, 65))
    End Function

    Public Shared Function GetString41() As String
        Return If(CachedStrings(41), DecodeString(41, 585, 109))
    End Function

    Public Shared Function GetString42() As String
        Return If(CachedStrings(42), DecodeString(42, 694, 2))
    End Function

    Public Shared Function GetString43() As String
        Return If(CachedStrings(43), DecodeString(43, 696, 31))
    End Function

    Public Shared Function GetString44() As String
        Return If(CachedStrings(44), DecodeString(44, 727, 19))
    End Function

    Public Shared Function GetString45() As String
        Return If(CachedStrings(45), DecodeString(45, 746, 26))
    End Function

    Public Shared Function GetString46() As String
        Return If(CachedStrings(46), DecodeString(46, 772, 70))
    End Function

    Public Shared Function GetString47() As String
        Return If(CachedStrings(47), DecodeString(47, 842, 7))
    End Function

    Public Shared Function GetString48() As String
        Return If(CachedStrings(48), DecodeString(48, 849, 3))
    End Function

    Public Shared Function GetString49() As String
        Return If(CachedStrings(49), DecodeString(49, 852, 68))
    End Function

    Public Shared Function GetString50() As String
        Return If(CachedStrings(50), DecodeString(50, 920, 7))
    End Function

    Public Shared Function GetString51() As String
        ' Covers bytes 927 through 1054, the longest slice; 927 + 128 = 1055 is where slot 52
        ' begins.
        Return If(CachedStrings(51), DecodeString(51, 927, 128))
    End Function

    Public Shared Function GetString52() As String
        Return If(CachedStrings(52), DecodeString(52, 1055, 14))
    End Function

    Public Shared Function GetString53() As String
        Return If(CachedStrings(53), DecodeString(53, 1069, 16))
    End Function

    Public Shared Function GetString54() As String
        Return If(CachedStrings(54), DecodeString(54, 1085, 32))
    End Function

    Public Shared Function GetString55() As String
        Return If(CachedStrings(55), DecodeString(55, 1117, 23))
    End Function

    Public Shared Function GetString56() As String
        Return If(CachedStrings(56), DecodeString(56, 1140, 4))
    End Function

    Public Shared Function GetString57() As String
        ' Slots 57 and 58 each take one byte, at 1144 and 1145, so slot 59 starts at 1146.
        Return If(CachedStrings(57), DecodeString(57, 1144, 1))
    End Function

    Public Shared Function GetString58() As String
        Return If(CachedStrings(58), DecodeString(58, 1145, 1))
    End Function

    Public Shared Function GetString59() As String
        Return If(CachedStrings(59), DecodeString(59, 1146, 13))
    End Function

    Public Shared Function GetString60() As String
        Return If(CachedStrings(60), DecodeString(60, 1159, 17))
    End Function

    Public Shared Function GetString61() As String
        Return If(CachedStrings(61), DecodeString(61, 1176, 6))
    End Function

    Public Shared Function GetString62() As String
        Return If(CachedStrings(62), DecodeString(62, 1182, 11))
    End Function

    Public Shared Function GetString63() As String
        Return If(CachedStrings(63), DecodeString(63, 1193, 12))
    End Function

    Public Shared Function GetString64() As String
        Return If(CachedStrings(64), DecodeString(64, 1205, 6))
    End Function

    Public Shared Function GetString65() As String
        Return If(CachedStrings(65), DecodeString(65, 1211, 8))
    End Function

    Public Shared Function GetString66() As String
        Return If(CachedStrings(66), DecodeString(66, 1219, 6))
    End Function

    Public Shared Function GetString67() As String
        Return If(CachedStrings(67), DecodeString(67, 1225, 9))
    End Function

    Public Shared Function GetString68() As String
        Return If(CachedStrings(68), DecodeString(68, 1234, 8))
    End Function

    Public Shared Function GetString69() As String
        Return If(CachedStrings(69), DecodeString(69, 1242, 8))
    End Function

    Public Shared Function GetString70() As String
        Return If(CachedStrings(70), DecodeString(70, 1250, 8))
    End Function

    Public Shared Function GetString71() As String
        ' This is the last slice, and 1258 + 8 = 1266 equals the length of EncodedData, so the
        ' slices together cover every byte with no gap or overlap. Adding a slot means appending
        ' bytes, giving it the next offset and enlarging CachedStrings in the shared constructor.
        Return If(CachedStrings(71), DecodeString(71, 1258, 8))
    End Function

    ''' <summary>
    ''' Runs once, before the first access to any Shared member of the class, so every accessor sees
    ''' both the rewritten bytes and an allocated cache.
    ''' </summary>
    Shared Sub New()
        ' Upper bound 71 gives 72 elements, all Nothing, one for each of GetString00 through
        ' GetString71.
        CachedStrings = New String(71) {}
        ' The literal holds the bytes before transformation. The loop below rewrites each element
        ' where it stands and moves none, so the accessors' offsets refer to positions in this
        ' literal.
        EncodedData = New Byte() {128, 131, 208, 145, 152, 134, 140, 133, 218, 155, 150, 136, 138, 137, 214, 192, 201, 212, 205, 203, 221, 218, 146, 207, 215, 192, 223, 196, 196, 212, 209, 198, 164, 239, 228, 229, 221, 231, 237, 255, 231, 231, 160, 199, 239, 235, 225, 246, 186, 215, 247, 250, 255, 235, 245, 242, 252, 224, 190, 248, 248, 254, 177, 229,
            152, 132, 143, 155, 143, 130, 136, 140, 150, 130, 197, 196, 150, 149, 139, 130, 136, 154, 149, 159, 151, 147, 153, 216, 215, 146, 128, 129, 146, 150, 128, 148, 239, 129, 156, 139, 238, 152, 163, 191, 174, 167, 147, 169, 167, 181, 161, 161, 250, 157, 177, 181, 187, 172, 191, 176, 182, 144, 177, 191, 181, 178, 184, 150,
            75, 69, 75, 76, 66, 76, 65, 73, 109, 104, 111, 106, 66, 64, 119, 74, 72, 79, 123, 86, 82, 76, 111, 88, 94, 86, 83, 69, 22, 116, 91, 89, 127, 102, 102, 106, 97, 99, 95, 98, 112, 119, 67, 110, 106, 114, 105, 107, 73, 116, 106, 109, 62, 91, 117, 111, 119, 112, 100, 120, 121, 121, 119, 122,
            6, 56, 7, 27, 26, 43, 5, 31, 7, 0, 20, 8, 9, 9, 16, 4, 29, 24, 23, 21, 42, 30, 27, 16, 28, 6, 35, 20, 26, 18, 23, 1, 9, 36, 36, 60, 35, 33, 33, 35, 55, 16, 37, 45, 35, 36, 48, 22, 53, 41, 44, 58, 51, 59, 29, 62, 38, 58, 38, 48, 34, 50, 21, 54,
            222, 194, 222, 200, 218, 202, 217, 206, 241, 198, 204, 196, 197, 211, 246, 196, 212, 220, 221, 245, 223, 221, 217, 209, 131, 225, 223, 198, 197, 151, 221, 219, 170, 248, 237, 229, 235, 236, 248, 232, 230, 163, 227, 228, 234, 235, 247, 165, 237, 242, 244, 245, 190, 253, 249, 189, 225, 252, 226, 229, 243, 243, 180, 247,
            147, 203, 142, 134, 130, 131, 131, 154, 139, 141, 135, 193, 133, 136, 136, 144, 151, 149, 139, 244, 244, 177, 147, 137, 151, 201, 208, 151, 159, 133, 135, 129, 234, 168, 167, 165, 187, 162, 162, 237, 170, 162, 179, 225, 160, 174, 182, 182, 174, 251, 168, 171, 183, 176, 174, 180, 166, 170, 179, 185, 152, 182, 160, 160,
            88, 74, 68, 122, 65, 93, 88, 68, 76, 68, 110, 64, 82, 82, 86, 68, 86, 27, 118, 76, 83, 90, 78, 84, 81, 19, 99, 94, 68, 67, 93, 91, 109, 109, 122, 100, 93, 96, 126, 121, 86, 98, 98, 109, 99, 84, 107, 119, 110, 59, 76, 120, 124, 115, 121, 83, 125, 125, 117, 80, 101, 116, 113, 123,
            14, 2, 6, 14, 42, 10, 31, 14, 7, 13, 4, 8, 8, 0, 45, 11, 9, 30, 10, 13, 61, 30, 18, 93, 28, 28, 4, 81, 5, 24, 6, 1, 100, 107, 11, 44, 34, 35, 63, 109, 35, 49, 37, 97, 42, 40, 39, 46, 63, 63, 116, 121, 49, 45, 124, 62, 61, 61, 36, 48, 63, 57, 116, 49,
            203, 223, 201, 197, 199, 193, 199, 131, 225, 194, 206, 129, 200, 200, 208, 133, 201, 212, 202, 205, 144, 159, 255, 216, 222, 223, 195, 145, 215, 197, 209, 149, 230, 228, 235, 226, 235, 235, 160, 173, 237, 241, 160, 243, 227, 230, 224, 234, 244, 247, 225, 181, 190, 240, 238, 189, 241, 252, 254, 229, 247, 254, 250, 181,
            142, 138, 156, 136, 130, 134, 130, 134, 204, 238, 234, 181, 142, 130, 150, 128, 218, 154, 138, 156, 222, 153, 149, 152, 158, 151, 131, 209, 159, 153, 212, 129, 171, 169, 164, 172, 226, 239, 187, 165, 171, 160, 168, 225, 167, 181, 161, 229, 180, 180, 172, 249, 184, 170, 176, 177, 171, 243, 163, 164, 166, 167, 187, 167,
            94, 78, 76, 9, 76, 86, 12, 126, 77, 81, 84, 117, 71, 69, 72, 64, 20, 27, 104, 85, 91, 94, 79, 88, 18, 80, 88, 84, 85, 92, 20, 65, 98, 110, 40, 123, 107, 124, 121, 97, 118, 35, 109, 96, 104, 114, 101, 105, 118, 98, 54, 57, 19, 21, 88, 55, 35, 32, 81, 36, 65, 36, 33, 33,
            57, 45, 80, 94, 90, 56, 41, 63, 81, 86, 84, 32, 85, 83, 85, 34, 73, 63, 74, 77, 79, 56, 79, 79, 70, 66, 65, 49, 38, 31, 21, 24, 28, 62, 0, 38, 32, 40, 0, 36, 44, 43, 10, 21, 4, 16, 105, 117, 98, 105, 107, 31, 103, 111, 25, 25, 99, 17, 105, 105, 96, 21, 99, 97,
            155, 234, 158, 234, 163, 165, 161, 167, 143, 142, 141, 140, 139, 138, 137, 136, 151, 150, 149, 148, 147, 146, 145, 144, 159, 158, 157, 156, 155, 154, 153, 152, 167, 166, 165, 164, 163, 162, 161, 160, 175, 174, 173, 172, 171, 170, 169, 168, 183, 182, 181, 180, 179, 178, 177, 176, 191, 190, 189, 188, 187, 186, 185, 184,
            199, 198, 197, 196, 195, 194, 193, 192, 239, 233, 192, 157, 198, 177, 129, 151, 218, 219, 132, 217, 243, 245, 209, 208, 223, 222, 221, 220, 219, 218, 217, 216, 231, 230, 229, 228, 227, 226, 225, 224, 239, 238, 237, 236, 235, 234, 233, 232, 247, 246, 245, 244, 243, 242, 241, 240, 255, 254, 253, 252, 251, 250, 249, 248,
            7, 6, 5, 4, 3, 2, 1, 0, 15, 14, 13, 12, 11, 10, 9, 8, 23, 22, 21, 20, 19, 18, 49, 55, 115, 112, 113, 117, 96, 114, 102, 97, 98, 110, 40, 96, 96, 124, 120, 108, 110, 111, 101, 101, 38, 113, 97, 119, 105, 114, 119, 119, 62, 112, 122, 61, 88, 71, 82, 49, 69, 120, 102, 97,
            74, 63, 9, 11, 2, 10, 76, 30, 23, 19, 16, 14, 20, 19, 23, 69, 15, 11, 88, 13, 17, 95, 61, 8, 6, 28, 51, 48, 50, 87, 70, 69, 120, 126, 104, 38, 32, 35, 53, 99, 79, 73, 11, 40, 40, 35, 40, 60, 122, 56, 55, 55, 42, 62, 63, 41, 114, 58, 62, 55, 57, 23, 62, 33,
            200, 220, 199, 219, 194, 203, 130, 206, 205, 206, 128, 199, 201, 213, 132, 200, 213, 201, 221, 153, 223, 204, 207, 212, 193, 199, 209, 223, 213, 210, 154, 255, 222, 201, 168, 218, 225, 253, 248, 173, 214, 226, 226, 237, 227, 212, 225, 233, 255, 248, 236, 185, 255, 191, 232, 252, 240, 255, 245, 171, 182, 196, 241, 249,
            143, 136, 156, 140, 138, 207, 131, 143, 136, 134, 131, 149, 198, 142, 151, 197, 148, 148, 140, 217, 159, 223, 136, 156, 144, 159, 149, 223, 214, 162, 154, 144, 178, 187, 173, 170, 186, 170, 168, 237, 167, 177, 178, 174, 180, 231, 171, 166, 185, 174, 170, 170, 244, 248, 246, 255, 255, 241, 183, 163, 133, 178, 184, 176,
            73, 95, 122, 72, 64, 72, 73, 126, 71, 79, 69, 66, 82, 7, 103, 64, 86, 87, 75, 25, 127, 77, 89, 92, 126, 82, 82, 84, 90, 3, 120, 84, 121, 127, 40, 74, 97, 99, 121, 96, 108, 69, 105, 115, 117, 115, 36, 70, 117, 119, 109, 116, 112, 83, 125, 127, 119, 127, 35, 93, 119, 100, 96, 53,
            56, 4, 31, 37, 15, 13, 9, 1, 80, 37, 9, 19, 21, 19, 68, 55, 21, 12, 27, 27, 76, 17, 24, 62, 29, 31, 19, 19, 71, 4, 0, 54, 37, 39, 43, 43, 124, 33, 40, 31, 45, 52, 35, 35, 119, 52, 48, 23, 53, 44}
        ' Visits every index from 0 to Length - 1 in place. The index itself takes part in the
        ' transformation, so moving a literal byte to another position changes what it becomes.
        For Value As Integer = 0 To EncodedData.Length - 1
            ' Value is an Integer, so the Xor is computed as an Integer and can exceed 255 once
            ' the index passes 255; And &HFF keeps the low eight bits, so CByte never overflows.
            ' For index 300 (&H12C), the &H100 bit is dropped, and only &H2C and &HAA affect the
            ' byte.
            EncodedData(Value) = CByte((EncodedData(Value) Xor Value Xor &HAA) And &HFF)
        Next Value
    End Sub

End Class
End Namespace
