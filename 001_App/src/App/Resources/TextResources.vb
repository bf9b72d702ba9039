Option Strict On
Option Explicit On

Namespace App.Resources
''' <summary>
''' Serves a fixed set of 193 strings, each stored as a slice of one byte array that the shared
''' constructor unmasks once, in place, before any member can be used. Each GetTextN accessor checks
''' its own slot in CachedStrings. Only while that slot is still Nothing does it call DecodeString
''' with the slot number plus the slice's byte offset and byte length. DecodeString reads the slice
''' as UTF-8 and stores the result in that slot. The slices are laid end to end: every offset equals
''' the previous accessor's offset plus its length, running from 0 up to 2578 at the end of the last
''' slice. The accessor number, the cache slot and the hard-coded index argument must agree, or one
''' accessor would fill or return another accessor's string.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto,
                                             CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
Friend Class TextResources
    ''' <summary>
    ''' Holds masked bytes only until the shared constructor finishes; after that, every element is
    ''' plain UTF-8 that DecodeString reads without further unmasking. Every slice named by the
    ''' accessors must lie inside this array, so it must hold at least 2578 bytes, which is where
    ''' GetText192's slice ends (2562 + 16).
    ''' </summary>
    Friend Shared EncodedBytes() As Byte
    ''' <summary>
    ''' One slot per accessor, indexed 0 through 192, where Nothing means not yet decoded. A slot
    ''' holding any string, even a zero-length one, counts as filled, so its accessor never decodes
    ''' again. Setting a slot back to Nothing makes the next call rebuild it from EncodedBytes.
    ''' </summary>
    Friend Shared CachedStrings() As String

    ''' <summary>
    ''' Builds a string from a byte range and records it in the given slot before returning it, so
    ''' the caller's If operator finds it on the next call. Offset and length count bytes, not
    ''' characters, so a slice holding multi-byte UTF-8 characters decodes to fewer characters than
    ''' its length. A range running past the array's end makes GetString throw
    ''' ArgumentOutOfRangeException, and nothing is cached.
    ''' </summary>
    Private Shared Function DecodeString(ByVal index As Integer, ByVal offset As Integer, ByVal length As Integer) As String
        ' Encoding.UTF8 replaces bytes that do not form valid UTF-8 with the replacement character
        ' instead of throwing. A slice that starts or stops inside a multi-byte sequence therefore
        ' yields altered text rather than an error, which makes wrong offsets easy to miss.
        Dim text As String = System.Text.Encoding.UTF8.GetString(EncodedBytes, offset, length)
        ' Storing here means each accessor only passes its slot number and never touches the cache
        ' itself. If two threads request the same uncached string at once, both may decode and
        ' both store. Both results come from identical bytes, so later calls see the same text
        ' either way.
        CachedStrings(index) = text
        Return text
    End Function

    ''' <summary>
    ''' The If operator evaluates its second argument only when the slot is Nothing, so DecodeString
    ''' runs on the first call alone. With length 0 the slice is empty and the result has no
    ''' characters. It is still cached, because a zero-length string is not Nothing.
    ''' </summary>
    Public Shared Function GetText0() As String
        Return If(CachedStrings(0), DecodeString(0, 0, 0))
    End Function

    ''' <summary>
    ''' First non-empty slice, bytes 0 through 4. It shares offset 0 with GetText0 only because
    ''' GetText0 takes no bytes.
    ''' </summary>
    Public Shared Function GetText1() As String
        Return If(CachedStrings(1), DecodeString(1, 0, 5))
    End Function

    ''' <summary>
    ''' Starts at 5 = 0 + 5, directly after GetText1. This chaining holds for every later accessor,
    ''' so changing one slice's length means shifting the offset of every accessor after it by the
    ''' same amount.
    ''' </summary>
    Public Shared Function GetText2() As String
        Return If(CachedStrings(2), DecodeString(2, 5, 5))
    End Function

    Public Shared Function GetText3() As String
        ' Two bytes, 10 and 11, since 5 + 5 = 10; the next slice therefore starts at 12.
        Return If(CachedStrings(3), DecodeString(3, 10, 2))
    End Function

    Public Shared Function GetText4() As String
        ' Covers bytes 12 through 32 (21 bytes), so GetText5 begins at 33.
        Return If(CachedStrings(4), DecodeString(4, 12, 21))
    End Function

    Public Shared Function GetText5() As String
        ' Three bytes from 33; 33 + 3 = 36 is where GetText6 starts.
        Return If(CachedStrings(5), DecodeString(5, 33, 3))
    End Function

    Public Shared Function GetText6() As String
        Return If(CachedStrings(6), DecodeString(6, 36, 9))
    End Function

    Public Shared Function GetText7() As String
        Return If(CachedStrings(7), DecodeString(7, 45, 5))
    End Function

    Public Shared Function GetText8() As String
        Return If(CachedStrings(8), DecodeString(8, 50, 3))
    End Function

    Public Shared Function GetText9() As String
        ' A one-byte slice at 53 yields one character only if the unmasked byte is below 128. Any
        ' higher lone byte is not valid UTF-8 and decodes to the replacement character.
        Return If(CachedStrings(9), DecodeString(9, 53, 1))
    End Function

    Public Shared Function GetText10() As String
        ' Seven bytes from 54 through 60, so the single-byte GetText11 sits at 61.
        Return If(CachedStrings(10), DecodeString(10, 54, 7))
    End Function

    Public Shared Function GetText11() As String
        Return If(CachedStrings(11), DecodeString(11, 61, 1))
    End Function

    Public Shared Function GetText12() As String
        Return If(CachedStrings(12), DecodeString(12, 62, 6))
    End Function

    Public Shared Function GetText13() As String
        Return If(CachedStrings(13), DecodeString(13, 68, 5))
    End Function

    Public Shared Function GetText14() As String
        ' Fourteen bytes from 73; 73 + 14 = 87 is GetText15's offset.
        Return If(CachedStrings(14), DecodeString(14, 73, 14))
    End Function

    Public Shared Function GetText15() As String
        Return If(CachedStrings(15), DecodeString(15, 87, 12))
    End Function

    Public Shared Function GetText16() As String
        ' Same length as GetText15 but a separate range: 87 + 12 = 99, so the two slices never
        ' overlap.
        Return If(CachedStrings(16), DecodeString(16, 99, 12))
    End Function

    Public Shared Function GetText17() As String
        Return If(CachedStrings(17), DecodeString(17, 111, 8))
    End Function

    Public Shared Function GetText18() As String
        Return If(CachedStrings(18), DecodeString(18, 119, 8))
    End Function

    Public Shared Function GetText19() As String
        ' GetText19 and GetText20 are both 14 bytes: 127 + 14 = 141 for the second, and 141 + 14 =
        ' 155 for GetText21.
        Return If(CachedStrings(19), DecodeString(19, 127, 14))
    End Function

    Public Shared Function GetText20() As String
        Return If(CachedStrings(20), DecodeString(20, 141, 14))
    End Function

    Public Shared Function GetText21() As String
        Return If(CachedStrings(21), DecodeString(21, 155, 10))
    End Function

    Public Shared Function GetText22() As String
        ' Longest slice in the table, 146 bytes from 165 through 310. GetText23 begins at 311 =
        ' 165 + 146.
        Return If(CachedStrings(22), DecodeString(22, 165, 146))
    End Function

    Public Shared Function GetText23() As String
        Return If(CachedStrings(23), DecodeString(23, 311, 1))
    End Function

    Public Shared Function GetText24() As String
        ' Two bytes, 312 and 313. The one-byte GetText23 before it ends at 311, and 314 follows
        ' for GetText25.
        Return If(CachedStrings(24), DecodeString(24, 312, 2))
    End Function

    Public Shared Function GetText25() As String
        Return If(CachedStrings(25), DecodeString(25, 314, 5))
    End Function

    Public Shared Function GetText26() As String
        ' 137 bytes from 319 through 455. A character count well below 137 means multi-byte
        ' characters, not a wrong length.
        Return If(CachedStrings(26), DecodeString(26, 319, 137))
    End Function

    Public Shared Function GetText27() As String
        ' Starts at 456 = 319 + 137; its 19 bytes end at 474, and GetText28 takes 32 bytes from
        ' 475.
        Return If(CachedStrings(27), DecodeString(27, 456, 19))
    End Function

    Public Shared Function GetText28() As String
        Return If(CachedStrings(28), DecodeString(28, 475, 32))
    End Function

    Public Shared Function GetText29() As String
        Return If(CachedStrings(29), DecodeString(29, 507, 4))
    End Function

    Public Shared Function GetText30() As String
        ' 49 bytes from 511, ending at 559; GetText31 starts at 560.
        Return If(CachedStrings(30), DecodeString(30, 511, 49))
    End Function

    Public Shared Function GetText31() As String
        Return If(CachedStrings(31), DecodeString(31, 560, 40))
    End Function

    Public Shared Function GetText32() As String
        ' 22 bytes from 600 = 560 + 40, the end of GetText31's slice.
        Return If(CachedStrings(32), DecodeString(32, 600, 22))
    End Function

    Public Shared Function GetText33() As String
        Return If(CachedStrings(33), DecodeString(33, 622, 27))
    End Function

    Public Shared Function GetText34() As String
        Return If(CachedStrings(34), DecodeString(34, 649, 29))
    End Function

    Public Shared Function GetText35() As String
        Return If(CachedStrings(35), DecodeString(35, 678, 29))
    End Function

    Public Shared Function GetText36() As String
        ' 38 bytes from 707 through 744, followed by four one-byte slices.
        Return If(CachedStrings(36), DecodeString(36, 707, 38))
    End Function

    Public Shared Function GetText37() As String
        ' GetText37 through GetText40 each read one byte, at 745, 746, 747 and 748. Each has its
        ' own slot, so they are decoded and cached independently.
        Return If(CachedStrings(37), DecodeString(37, 745, 1))
    End Function

    Public Shared Function GetText38() As String
        Return If(CachedStrings(38), DecodeString(38, 746, 1))
    End Function

    Public Shared Function GetText39() As String
        Return If(CachedStrings(39), DecodeString(39, 747, 1))
    End Function

    Public Shared Function GetText40() As String
        Return If(CachedStrings(40), DecodeString(40, 748, 1))
    End Function

    Public Shared Function GetText41() As String
        ' 48 bytes from 749 = 748 + 1; 749 + 48 = 797 is GetText42's offset.
        Return If(CachedStrings(41), DecodeString(41, 749, 48))
    End Function

    Public Shared Function GetText42() As String
        Return If(CachedStrings(42), DecodeString(42, 797, 16))
    End Function

    Public Shared Function GetText43() As String
        Return If(CachedStrings(43), DecodeString(43, 813, 13))
    End Function

    Public Shared Function GetText44() As String
        ' Two bytes at 826 and 827, after GetText43's 13 bytes from 813.
        Return If(CachedStrings(44), DecodeString(44, 826, 2))
    End Function

    Public Shared Function GetText45() As String
        Return If(CachedStrings(45), DecodeString(45, 828, 11))
    End Function

    Public Shared Function GetText46() As String
        Return If(CachedStrings(46), DecodeString(46, 839, 2))
    End Function

    Public Shared Function GetText47() As String
        Return If(CachedStrings(47), DecodeString(47, 841, 14))
    End Function

    Public Shared Function GetText48() As String
        Return If(CachedStrings(48), DecodeString(48, 855, 5))
    End Function

    Public Shared Function GetText49() As String
        Return If(CachedStrings(49), DecodeString(49, 860, 7))
    End Function

    Public Shared Function GetText50() As String
        ' GetText50 and GetText51 are adjacent long slices: 867 + 38 = 905, and 905 + 37 = 942 for
        ' GetText52.
        Return If(CachedStrings(50), DecodeString(50, 867, 38))
    End Function

    Public Shared Function GetText51() As String
        Return If(CachedStrings(51), DecodeString(51, 905, 37))
    End Function

    Public Shared Function GetText52() As String
        Return If(CachedStrings(52), DecodeString(52, 942, 8))
    End Function

    Public Shared Function GetText53() As String
        Return If(CachedStrings(53), DecodeString(53, 950, 6))
    End Function

    Public Shared Function GetText54() As String
        Return If(CachedStrings(54), DecodeString(54, 956, 5))
    End Function

    Public Shared Function GetText55() As String
        Return If(CachedStrings(55), DecodeString(55, 961, 2))
    End Function

    Public Shared Function GetText56() As String
        Return If(CachedStrings(56), DecodeString(56, 963, 7))
    End Function

    Public Shared Function GetText57() As String
        Return If(CachedStrings(57), DecodeString(57, 970, 14))
    End Function

    Public Shared Function GetText58() As String
        ' 28 bytes from 984; 984 + 28 = 1012, where GetText59 starts.
        Return If(CachedStrings(58), DecodeString(58, 984, 28))
    End Function

    Public Shared Function GetText59() As String
        Return If(CachedStrings(59), DecodeString(59, 1012, 19))
    End Function

    Public Shared Function GetText60() As String
        ' Same length as GetText59, starting where it ends: 1012 + 19 = 1031.
        Return If(CachedStrings(60), DecodeString(60, 1031, 19))
    End Function

    Public Shared Function GetText61() As String
        ' 44 bytes from 1050 through 1093; GetText62 starts at 1094.
        Return If(CachedStrings(61), DecodeString(61, 1050, 44))
    End Function

    Public Shared Function GetText62() As String
        Return If(CachedStrings(62), DecodeString(62, 1094, 4))
    End Function

    Public Shared Function GetText63() As String
        Return If(CachedStrings(63), DecodeString(63, 1098, 28))
    End Function

    Public Shared Function GetText64() As String
        Return If(CachedStrings(64), DecodeString(64, 1126, 7))
    End Function

    Public Shared Function GetText65() As String
        Return If(CachedStrings(65), DecodeString(65, 1133, 10))
    End Function

    Public Shared Function GetText66() As String
        Return If(CachedStrings(66), DecodeString(66, 1143, 4))
    End Function

    Public Shared Function GetText67() As String
        ' GetText67 (44 bytes from 1147) and GetText68 (45 bytes from 1191 = 1147 + 44) run back
        ' to back, ending at 1235.
        Return If(CachedStrings(67), DecodeString(67, 1147, 44))
    End Function

    Public Shared Function GetText68() As String
        Return If(CachedStrings(68), DecodeString(68, 1191, 45))
    End Function

    Public Shared Function GetText69() As String
        Return If(CachedStrings(69), DecodeString(69, 1236, 4))
    End Function

    Public Shared Function GetText70() As String
        Return If(CachedStrings(70), DecodeString(70, 1240, 5))
    End Function

    Public Shared Function GetText71() As String
        Return If(CachedStrings(71), DecodeString(71, 1245, 5))
    End Function

    Public Shared Function GetText72() As String
        ' One byte at 1250, after GetText71's five bytes from 1245; GetText73 starts at 1251.
        Return If(CachedStrings(72), DecodeString(72, 1250, 1))
    End Function

    Public Shared Function GetText73() As String
        Return If(CachedStrings(73), DecodeString(73, 1251, 2))
    End Function

    Public Shared Function GetText74() As String
        Return If(CachedStrings(74), DecodeString(74, 1253, 12))
    End Function

    Public Shared Function GetText75() As String
        Return If(CachedStrings(75), DecodeString(75, 1265, 10))
    End Function

    Public Shared Function GetText76() As String
        Return If(CachedStrings(76), DecodeString(76, 1275, 12))
    End Function

    Public Shared Function GetText77() As String
        ' 18 bytes from 1287, ending at 1304, then one byte at 1305 for GetText78.
        Return If(CachedStrings(77), DecodeString(77, 1287, 18))
    End Function

    Public Shared Function GetText78() As String
        Return If(CachedStrings(78), DecodeString(78, 1305, 1))
    End Function

    Public Shared Function GetText79() As String
        Return If(CachedStrings(79), DecodeString(79, 1306, 15))
    End Function

    Public Shared Function GetText80() As String
        ' 25 bytes from 1321 = 1306 + 15, ending at 1345.
        Return If(CachedStrings(80), DecodeString(80, 1321, 25))
    End Function

    Public Shared Function GetText81() As String
        Return If(CachedStrings(81), DecodeString(81, 1346, 21))
    End Function

    Public Shared Function GetText82() As String
        Return If(CachedStrings(82), DecodeString(82, 1367, 12))
    End Function

    Public Shared Function GetText83() As String
        ' 50 bytes from 1379 through 1428, the longest after GetText22 and GetText26; GetText84
        ' begins at 1429.
        Return If(CachedStrings(83), DecodeString(83, 1379, 50))
    End Function

    Public Shared Function GetText84() As String
        Return If(CachedStrings(84), DecodeString(84, 1429, 47))
    End Function

    Public Shared Function GetText85() As String
        ' GetText85 through GetText90 are six consecutive five-byte slices, at 1476, 1481, 1486,
        ' 1491, 1496 and 1501. GetText91 follows at 1506.
        Return If(CachedStrings(85), DecodeString(85, 1476, 5))
    End Function

    Public Shared Function GetText86() As String
        Return If(CachedStrings(86), DecodeString(86, 1481, 5))
    End Function

    Public Shared Function GetText87() As String
        Return If(CachedStrings(87), DecodeString(87, 1486, 5))
    End Function

    Public Shared Function GetText88() As String
        Return If(CachedStrings(88), DecodeString(88, 1491, 5))
    End Function

    Public Shared Function GetText89() As String
        Return If(CachedStrings(89), DecodeString(89, 1496, 5))
    End Function

    Public Shared Function GetText90() As String
        Return If(CachedStrings(90), DecodeString(90, 1501, 5))
    End Function

    Public Shared Function GetText91() As String
        ' 13 bytes from 1506; 1506 + 13 = 1519 for GetText92.
        Return If(CachedStrings(91), DecodeString(91, 1506, 13))
    End Function

    Public Shared Function GetText92() As String
        Return If(CachedStrings(92), DecodeString(92, 1519, 6))
    End Function

    Public Shared Function GetText93() As String
        Return If(CachedStrings(93), DecodeString(93, 1525, 16))
    End Function

    Public Shared Function GetText94() As String
        Return If(CachedStrings(94), DecodeString(94, 1541, 9))
    End Function

    Public Shared Function GetText95() As String
        Return If(CachedStrings(95), DecodeString(95, 1550, 5))
    End Function

    Public Shared Function GetText96() As String
        Return If(CachedStrings(96), DecodeString(96, 1555, 5))
    End Function

    Public Shared Function GetText97() As String
        Return If(CachedStrings(97), DecodeString(97, 1560, 13))
    End Function

    Public Shared Function GetText98() As String
        Return If(CachedStrings(98), DecodeString(98, 1573, 4))
    End Function

    Public Shared Function GetText99() As String
        ' 12 bytes from 1577 = 1573 + 4, the end of GetText98's slice.
        Return If(CachedStrings(99), DecodeString(99, 1577, 12))
    End Function

    Public Shared Function GetText100() As String
        Return If(CachedStrings(100), DecodeString(100, 1589, 5))
    End Function

    Public Shared Function GetText101() As String
        Return If(CachedStrings(101), DecodeString(101, 1594, 8))
    End Function

    Public Shared Function GetText102() As String
        Return If(CachedStrings(102), DecodeString(102, 1602, 14))
    End Function

    Public Shared Function GetText103() As String
        ' 19 bytes from 1616 = 1602 + 14; the next slice starts at 1635.
        Return If(CachedStrings(103), DecodeString(103, 1616, 19))
    End Function

    Public Shared Function GetText104() As String
        Return If(CachedStrings(104), DecodeString(104, 1635, 17))
    End Function

    Public Shared Function GetText105() As String
        Return If(CachedStrings(105), DecodeString(105, 1652, 2))
    End Function

    Public Shared Function GetText106() As String
        ' Three bytes from 1654, after GetText105's two bytes at 1652 and 1653.
        Return If(CachedStrings(106), DecodeString(106, 1654, 3))
    End Function

    Public Shared Function GetText107() As String
        Return If(CachedStrings(107), DecodeString(107, 1657, 5))
    End Function

    Public Shared Function GetText108() As String
        Return If(CachedStrings(108), DecodeString(108, 1662, 3))
    End Function

    Public Shared Function GetText109() As String
        ' 32 bytes from 1665 through 1696; GetText110 starts at 1697.
        Return If(CachedStrings(109), DecodeString(109, 1665, 32))
    End Function

    Public Shared Function GetText110() As String
        Return If(CachedStrings(110), DecodeString(110, 1697, 26))
    End Function

    Public Shared Function GetText111() As String
        ' 38 bytes from 1723 = 1697 + 26, ending at 1760.
        Return If(CachedStrings(111), DecodeString(111, 1723, 38))
    End Function

    Public Shared Function GetText112() As String
        Return If(CachedStrings(112), DecodeString(112, 1761, 6))
    End Function

    Public Shared Function GetText113() As String
        Return If(CachedStrings(113), DecodeString(113, 1767, 5))
    End Function

    Public Shared Function GetText114() As String
        Return If(CachedStrings(114), DecodeString(114, 1772, 8))
    End Function

    Public Shared Function GetText115() As String
        Return If(CachedStrings(115), DecodeString(115, 1780, 21))
    End Function

    Public Shared Function GetText116() As String
        ' A single byte at 1801, between GetText115 (21 bytes from 1780) and GetText117 at 1802.
        Return If(CachedStrings(116), DecodeString(116, 1801, 1))
    End Function

    Public Shared Function GetText117() As String
        Return If(CachedStrings(117), DecodeString(117, 1802, 4))
    End Function

    Public Shared Function GetText118() As String
        Return If(CachedStrings(118), DecodeString(118, 1806, 18))
    End Function

    Public Shared Function GetText119() As String
        Return If(CachedStrings(119), DecodeString(119, 1824, 22))
    End Function

    Public Shared Function GetText120() As String
        ' 24 bytes from 1846 = 1824 + 22; 1846 + 24 = 1870.
        Return If(CachedStrings(120), DecodeString(120, 1846, 24))
    End Function

    Public Shared Function GetText121() As String
        Return If(CachedStrings(121), DecodeString(121, 1870, 8))
    End Function

    Public Shared Function GetText122() As String
        Return If(CachedStrings(122), DecodeString(122, 1878, 19))
    End Function

    Public Shared Function GetText123() As String
        Return If(CachedStrings(123), DecodeString(123, 1897, 23))
    End Function

    Public Shared Function GetText124() As String
        ' 25 bytes from 1920 = 1897 + 23, ending at 1944.
        Return If(CachedStrings(124), DecodeString(124, 1920, 25))
    End Function

    Public Shared Function GetText125() As String
        Return If(CachedStrings(125), DecodeString(125, 1945, 19))
    End Function

    Public Shared Function GetText126() As String
        Return If(CachedStrings(126), DecodeString(126, 1964, 3))
    End Function

    Public Shared Function GetText127() As String
        Return If(CachedStrings(127), DecodeString(127, 1967, 5))
    End Function

    Public Shared Function GetText128() As String
        Return If(CachedStrings(128), DecodeString(128, 1972, 7))
    End Function

    Public Shared Function GetText129() As String
        Return If(CachedStrings(129), DecodeString(129, 1979, 4))
    End Function

    Public Shared Function GetText130() As String
        Return If(CachedStrings(130), DecodeString(130, 1983, 7))
    End Function

    Public Shared Function GetText131() As String
        ' GetText131 and GetText132 are both 15 bytes, at 1990 and 2005 = 1990 + 15.
        Return If(CachedStrings(131), DecodeString(131, 1990, 15))
    End Function

    Public Shared Function GetText132() As String
        Return If(CachedStrings(132), DecodeString(132, 2005, 15))
    End Function

    Public Shared Function GetText133() As String
        Return If(CachedStrings(133), DecodeString(133, 2020, 5))
    End Function

    Public Shared Function GetText134() As String
        Return If(CachedStrings(134), DecodeString(134, 2025, 5))
    End Function

    Public Shared Function GetText135() As String
        Return If(CachedStrings(135), DecodeString(135, 2030, 8))
    End Function

    Public Shared Function GetText136() As String
        Return If(CachedStrings(136), DecodeString(136, 2038, 4))
    End Function

    Public Shared Function GetText137() As String
        Return If(CachedStrings(137), DecodeString(137, 2042, 12))
    End Function

    Public Shared Function GetText138() As String
        ' 17 bytes from 2054 = 2042 + 12, ending at 2070.
        Return If(CachedStrings(138), DecodeString(138, 2054, 17))
    End Function

    Public Shared Function GetText139() As String
        Return If(CachedStrings(139), DecodeString(139, 2071, 4))
    End Function

    Public Shared Function GetText140() As String
        Return If(CachedStrings(140), DecodeString(140, 2075, 8))
    End Function

    Public Shared Function GetText141() As String
        Return If(CachedStrings(141), DecodeString(141, 2083, 10))
    End Function

    Public Shared Function GetText142() As String
        Return If(CachedStrings(142), DecodeString(142, 2093, 6))
    End Function

    Public Shared Function GetText143() As String
        Return If(CachedStrings(143), DecodeString(143, 2099, 6))
    End Function

    Public Shared Function GetText144() As String
        Return If(CachedStrings(144), DecodeString(144, 2105, 16))
    End Function

    Public Shared Function GetText145() As String
        ' One byte at 2121 = 2105 + 16, following GetText144.
        Return If(CachedStrings(145), DecodeString(145, 2121, 1))
    End Function

    Public Shared Function GetText146() As String
        Return If(CachedStrings(146), DecodeString(146, 2122, 17))
    End Function

    Public Shared Function GetText147() As String
        Return If(CachedStrings(147), DecodeString(147, 2139, 15))
    End Function

    Public Shared Function GetText148() As String
        Return If(CachedStrings(148), DecodeString(148, 2154, 10))
    End Function

    Public Shared Function GetText149() As String
        ' One byte at 2164 = 2154 + 10; GetText150 starts at 2165.
        Return If(CachedStrings(149), DecodeString(149, 2164, 1))
    End Function

    Public Shared Function GetText150() As String
        Return If(CachedStrings(150), DecodeString(150, 2165, 9))
    End Function

    Public Shared Function GetText151() As String
        Return If(CachedStrings(151), DecodeString(151, 2174, 3))
    End Function

    Public Shared Function GetText152() As String
        Return If(CachedStrings(152), DecodeString(152, 2177, 6))
    End Function

    Public Shared Function GetText153() As String
        Return If(CachedStrings(153), DecodeString(153, 2183, 18))
    End Function

    Public Shared Function GetText154() As String
        Return If(CachedStrings(154), DecodeString(154, 2201, 2))
    End Function

    Public Shared Function GetText155() As String
        ' 32 bytes from 2203 = 2183 + 18 + 2, after GetText153 and GetText154. It ends at 2234.
        Return If(CachedStrings(155), DecodeString(155, 2203, 32))
    End Function

    Public Shared Function GetText156() As String
        Return If(CachedStrings(156), DecodeString(156, 2235, 10))
    End Function

    Public Shared Function GetText157() As String
        Return If(CachedStrings(157), DecodeString(157, 2245, 3))
    End Function

    Public Shared Function GetText158() As String
        Return If(CachedStrings(158), DecodeString(158, 2248, 12))
    End Function

    Public Shared Function GetText159() As String
        Return If(CachedStrings(159), DecodeString(159, 2260, 6))
    End Function

    Public Shared Function GetText160() As String
        Return If(CachedStrings(160), DecodeString(160, 2266, 11))
    End Function

    Public Shared Function GetText161() As String
        Return If(CachedStrings(161), DecodeString(161, 2277, 2))
    End Function

    Public Shared Function GetText162() As String
        Return If(CachedStrings(162), DecodeString(162, 2279, 12))
    End Function

    Public Shared Function GetText163() As String
        ' GetText163 and GetText164 are 12 bytes each, at 2291 and 2303. They follow GetText162,
        ' which also starts 12 bytes earlier at 2279.
        Return If(CachedStrings(163), DecodeString(163, 2291, 12))
    End Function

    Public Shared Function GetText164() As String
        Return If(CachedStrings(164), DecodeString(164, 2303, 12))
    End Function

    Public Shared Function GetText165() As String
        Return If(CachedStrings(165), DecodeString(165, 2315, 11))
    End Function

    Public Shared Function GetText166() As String
        Return If(CachedStrings(166), DecodeString(166, 2326, 14))
    End Function

    Public Shared Function GetText167() As String
        Return If(CachedStrings(167), DecodeString(167, 2340, 14))
    End Function

    Public Shared Function GetText168() As String
        Return If(CachedStrings(168), DecodeString(168, 2354, 7))
    End Function

    Public Shared Function GetText169() As String
        ' 20 bytes from 2361 = 2354 + 7; GetText170 starts at 2381.
        Return If(CachedStrings(169), DecodeString(169, 2361, 20))
    End Function

    Public Shared Function GetText170() As String
        Return If(CachedStrings(170), DecodeString(170, 2381, 5))
    End Function

    Public Shared Function GetText171() As String
        Return If(CachedStrings(171), DecodeString(171, 2386, 7))
    End Function

    Public Shared Function GetText172() As String
        Return If(CachedStrings(172), DecodeString(172, 2393, 6))
    End Function

    Public Shared Function GetText173() As String
        Return If(CachedStrings(173), DecodeString(173, 2399, 10))
    End Function

    Public Shared Function GetText174() As String
        ' GetText174 and GetText175 both take nine bytes, at 2409 and 2418 = 2409 + 9.
        Return If(CachedStrings(174), DecodeString(174, 2409, 9))
    End Function

    Public Shared Function GetText175() As String
        Return If(CachedStrings(175), DecodeString(175, 2418, 9))
    End Function

    Public Shared Function GetText176() As String
        Return If(CachedStrings(176), DecodeString(176, 2427, 5))
    End Function

    Public Shared Function GetText177() As String
        Return If(CachedStrings(177), DecodeString(177, 2432, 7))
    End Function

    Public Shared Function GetText178() As String
        Return If(CachedStrings(178), DecodeString(178, 2439, 11))
    End Function

    Public Shared Function GetText179() As String
        Return If(CachedStrings(179), DecodeString(179, 2450, 6))
    End Function

    Public Shared Function GetText180() As String
        Return If(CachedStrings(180), DecodeString(180, 2456, 12))
    End Function

    Public Shared Function GetText181() As String
        ' 16 bytes from 2468 = 2456 + 12, ending at 2483.
        Return If(CachedStrings(181), DecodeString(181, 2468, 16))
    End Function

    Public Shared Function GetText182() As String
        Return If(CachedStrings(182), DecodeString(182, 2484, 12))
    End Function

    Public Shared Function GetText183() As String
        Return If(CachedStrings(183), DecodeString(183, 2496, 5))
    End Function

    Public Shared Function GetText184() As String
        ' Five bytes at 2501, one of three five-byte slices (2496, 2501, 2506) from GetText183 to
        ' GetText185.
        Return If(CachedStrings(184), DecodeString(184, 2501, 5))
    End Function

    Public Shared Function GetText185() As String
        Return If(CachedStrings(185), DecodeString(185, 2506, 5))
    End Function

    Public Shared Function GetText186() As String
        Return If(CachedStrings(186), DecodeString(186, 2511, 10))
    End Function

    Public Shared Function GetText187() As String
        Return If(CachedStrings(187), DecodeString(187, 2521, 6))
    End Function

    Public Shared Function GetText188() As String
        Return If(CachedStrings(188), DecodeString(188, 2527, 9))
    End Function

    Public Shared Function GetText189() As String
        Return If(CachedStrings(189), DecodeString(189, 2536, 6))
    End Function

    Public Shared Function GetText190() As String
        ' Four bytes from 2542 = 2536 + 6, ending at 2545.
        Return If(CachedStrings(190), DecodeString(190, 2542, 4))
    End Function

    Public Shared Function GetText191() As String
        ' 16 bytes from 2546, so GetText192 begins at 2562.
        Return If(CachedStrings(191), DecodeString(191, 2546, 16))
    End Function

    Public Shared Function GetText192() As String
        ' Last accessor, using slot 192, the highest index CachedStrings has. Its slice runs from
        ' 2562 through 2577. Adding another accessor requires both a larger cache array in the
        ' shared constructor and more bytes in the table.
        Return If(CachedStrings(192), DecodeString(192, 2562, 16))
    End Function

    ''' <summary>
    ''' Runs once, before the first access to any shared member of the class. No accessor can
    ''' therefore see an unsized cache or still-masked bytes. If this constructor throws, the type
    ''' fails to initialize and every later use raises TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        ' An upper bound of 192 gives 193 slots, all Nothing, matching GetText0 through
        ' GetText192. A smaller bound would make the higher accessors throw
        ' IndexOutOfRangeException.
        CachedStrings = New String(192) {}
        ' Each value is masked with a key that depends on its position in the array. Bytes
        ' therefore cannot be moved, inserted or removed without re-masking every later byte and
        ' shifting every later accessor's offset.
        EncodedBytes =
            {
                195, 223, 133, 224, 250, 234, 222, 223, 205, 209, 239, 242, 134, 138, 132, 245, 200, 212, 219, 220, 205,
                204, 213, 211, 213, 147, 226, 212, 198, 216, 198, 193, 170, 165, 166, 167, 205, 224, 225, 253, 247, 247,
                229, 243, 245, 210, 247, 224, 232, 232, 214, 252, 233, 175, 206, 248, 255, 252, 230, 244, 242, 166, 199,
                187, 171, 197, 165, 199, 175, 154, 136, 132, 150, 166, 146, 147, 137, 149, 196, 166, 149, 150, 149, 152,
                144, 155, 220, 158, 157, 158, 128, 132, 130, 146, 134, 187, 171, 166, 173, 132, 161, 161, 165, 185, 173,
                177, 224, 133, 131, 148, 135, 144, 169, 190, 170, 151, 191, 178, 185, 168, 161, 182, 162, 191, 183, 186,
                177, 245, 69, 89, 76, 76, 92, 15, 78, 84, 2, 109, 65, 76, 67, 9, 11, 73, 85, 92, 87, 102, 92, 86, 91, 19,
                66, 93, 87, 91, 104, 67, 80, 85, 102, 109, 96, 121, 46, 109, 99, 107, 123, 45, 100, 110, 104, 104, 108,
                100, 105, 111, 110, 106, 120, 121, 123, 123, 97, 36, 127, 98, 124, 115, 124, 119, 8, 94, 9, 91, 92, 92,
                51, 27, 13, 11, 8, 9, 21, 3, 29, 4, 12, 26, 11, 29, 10, 75, 12, 69, 7, 177, 192, 28, 7, 181, 211, 19,
                46, 47, 44, 38, 63, 56, 34, 115, 50, 51, 97, 46, 42, 46, 38, 42, 60, 60, 42, 40, 38, 43, 37, 115, 62, 34,
                52, 43, 32, 98, 11, 58, 198, 205, 207, 206, 193, 220, 194, 195, 205, 201, 254, 213, 194, 199, 200, 195,
                210, 203, 215, 205, 217, 199, 197, 206, 199, 157, 192, 213, 136, 193, 220, 218, 238, 252, 233, 231, 246,
                227, 227, 247, 188, 231, 248, 245, 234, 244, 240, 234, 232, 255, 236, 243, 192, 249, 239, 242, 224, 245,
                229, 245, 246, 251, 242, 230, 128, 143, 128, 139, 140, 135, 132, 158, 134, 154, 129, 151, 211, 134, 214,
                148, 141, 149, 198, 137, 142, 222, 147, 145, 155, 145, 159, 195, 197, 168, 130, 154, 162, 170, 187, 173,
                186, 251, 188, 245, 183, 1, 112, 172, 183, 5, 99, 163, 190, 191, 188, 182, 184, 184, 174, 172, 170, 167,
                169, 255, 186, 166, 176, 175, 92, 30, 119, 70, 66, 73, 75, 74, 77, 80, 78, 79, 73, 77, 122, 81, 94, 91,
                84, 95, 86, 79, 83, 73, 85, 75, 73, 66, 67, 25, 68, 81, 52, 125, 96, 102, 106, 120, 109, 101, 99, 112,
                116, 114, 49, 104, 106, 125, 118, 116, 98, 39, 122, 103, 104, 113, 97, 103, 127, 99, 114, 99, 126, 75,
                12, 24, 30, 26, 8, 9, 11, 11, 12, 12, 20, 9, 15, 9, 3, 37, 20, 20, 12, 17, 23, 17, 27, 83, 17, 28, 29,
                81, 91, 87, 38, 16, 58, 36, 58, 61, 110, 28, 47, 37, 39, 39, 53, 45, 35, 103, 13, 17, 122, 26, 43, 42,
                59, 43, 124, 9, 61, 60, 60, 5, 51, 36, 32, 117, 135, 139, 250, 204, 222, 192, 222, 217, 130, 240, 195,
                201, 195, 195, 209, 201, 223, 155, 241, 237, 158, 254, 207, 206, 215, 199, 144, 229, 217, 216, 216, 155,
                170, 216, 237, 236, 174, 238, 248, 249, 227, 224, 232, 236, 227, 233, 240, 171, 206, 243, 241, 234, 190,
                246, 239, 189, 243, 179, 196, 244, 229, 227, 180, 208, 135, 138, 129, 133, 206, 137, 158, 130, 143, 195,
                169, 181, 198, 166, 151, 150, 159, 143, 216, 173, 145, 144, 144, 211, 179, 159, 156, 148, 145, 150, 128,
                154, 234, 165, 167, 167, 238, 187, 190, 162, 180, 162, 180, 174, 252, 231, 129, 168, 187, 178, 180, 249,
                173, 170, 191, 190, 183, 160, 163, 183, 163, 187, 184, 172, 10, 88, 77, 71, 90, 15, 88, 66, 2, 3, 13, 1,
                99, 85, 86, 74, 72, 27, 107, 92, 80, 91, 85, 83, 85, 19, 125, 80, 95, 91, 20, 116, 102, 110, 122, 125,
                52, 47, 73, 127, 112, 108, 114, 33, 98, 114, 118, 108, 116, 124, 56, 124, 115, 126, 117, 113, 50, 96,
                117, 127, 114, 126, 122, 114, 80, 75, 72, 44, 28, 29, 3, 31, 7, 67, 14, 4, 10, 11, 5, 69, 10, 9, 29, 9,
                31, 13, 29, 7, 27, 28, 30, 20, 86, 19, 17, 25, 38, 42, 104, 36, 47, 38, 32, 119, 98, 49, 121, 31, 54,
                103, 9, 10, 20, 18, 12, 22, 12, 127, 97, 125, 99, 115, 112, 16, 24, 19, 116, 6, 197, 205, 220, 222, 207,
                221, 201, 227, 195, 206, 197, 129, 232, 232, 240, 133, 246, 242, 243, 252, 158, 152, 153, 149, 249, 241,
                149, 150, 150, 196, 192, 212, 254, 254, 251, 169, 179, 168, 201, 227, 227, 225, 236, 228, 161, 167, 197,
                203, 222, 187, 176, 185, 208, 208, 200, 189, 186, 179, 185, 177, 182, 214, 218, 209, 202, 165, 167, 189,
                206, 199, 204, 205, 203, 176, 143, 135, 146, 144, 133, 151, 159, 169, 157, 137, 145, 141, 136, 187, 189,
                161, 179, 180, 164, 130, 154, 155, 163, 165, 175, 154, 161, 169, 184, 186, 163, 177, 165, 147, 163, 183,
                171, 183, 174, 251, 136, 171, 177, 188, 185, 174, 161, 243, 145, 189, 164, 178, 181, 177, 83, 11, 122,
                92, 64, 65, 69, 67, 69, 3, 13, 1, 116, 66, 84, 74, 72, 79, 24, 80, 77, 31, 93, 81, 64, 86, 81, 85, 79,
                23, 70, 64, 100, 101, 97, 103, 105, 33, 44, 72, 122, 106, 116, 104, 104, 96, 84, 70, 92, 114, 116, 109,
                123, 109, 90, 116, 126, 103, 117, 99, 54, 118, 122, 113, 74, 75, 72, 40, 10, 25, 13, 3, 1, 6, 50, 4, 22,
                8, 22, 17, 41, 20, 30, 13, 9, 30, 14, 24, 49, 28, 29, 1, 3, 3, 17, 7, 6, 34, 59, 61, 13, 58, 62, 40, 48,
                45, 52, 45, 63, 14, 42, 54, 46, 58, 52, 53, 29, 48, 49, 45, 39, 39, 53, 35, 26, 62, 39, 33, 227, 197,
                219, 221, 207, 195, 192, 238, 205, 206, 208, 212, 210, 194, 214, 233, 211, 200, 204, 235, 219, 210, 211,
                203, 215, 215, 144, 210, 217, 211, 209, 149, 183, 171, 175, 218, 225, 233, 248, 250, 227, 241, 229, 211,
                227, 247, 235, 247, 238, 188, 184, 248, 240, 251, 188, 219, 251, 246, 252, 245, 182, 170, 180, 178, 186,
                142, 154, 138, 201, 207, 188, 136, 144, 128, 179, 149, 135, 149, 144, 197, 169, 148, 158, 141, 137, 158,
                142, 152, 160, 150, 128, 158, 132, 131, 212, 133, 184, 164, 171, 172, 189, 188, 190, 184, 172, 173, 169,
                175, 161, 136, 170, 169, 163, 152, 176, 184, 176, 184, 185, 142, 166, 188, 160, 241, 251, 247, 153, 180,
                68, 94, 73, 69, 14, 77, 64, 66, 65, 72, 73, 79, 65, 7, 75, 67, 26, 104, 87, 95, 74, 72, 93, 79, 87, 97,
                85, 65, 89, 69, 64, 21, 122, 121, 103, 106, 107, 124, 127, 64, 99, 109, 117, 96, 106, 39, 102, 105, 117,
                120, 115, 112, 112, 120, 60, 114, 116, 51, 100, 121, 115, 55, 71, 122, 12, 31, 31, 8, 28, 10, 62, 8, 18,
                12, 18, 21, 70, 23, 22, 10, 25, 30, 11, 10, 45, 43, 51, 45, 17, 28, 5, 31, 2, 52, 27, 0, 36, 63, 52, 0,
                42, 12, 35, 32, 50, 54, 52, 36, 52, 41, 37, 40, 63, 21, 61, 46, 23, 49, 47, 41, 51, 63, 60, 50, 57, 58,
                36, 32, 222, 206, 218, 199, 207, 194, 201, 141, 143, 131, 243, 206, 192, 211, 211, 196, 200, 222, 234,
                220, 206, 208, 206, 201, 146, 156, 227, 222, 208, 195, 195, 212, 248, 238, 218, 236, 254, 224, 254, 249,
                162, 163, 173, 161, 213, 232, 226, 241, 237, 250, 234, 252, 204, 250, 236, 242, 224, 231, 176, 177, 208,
                254, 250, 252, 153, 131, 187, 134, 136, 155, 155, 140, 144, 134, 178, 132, 150, 136, 150, 145, 218, 189,
                145, 151, 151, 140, 148, 143, 151, 131, 159, 131, 130, 146, 154, 146, 163, 165, 173, 233, 227, 239, 158,
                168, 178, 172, 178, 181, 230, 160, 161, 171, 191, 169, 185, 173, 183, 176, 178, 253, 179, 191, 162, 180,
                183, 179, 173, 245, 67, 69, 8, 89, 92, 64, 75, 95, 71, 80, 83, 15, 6, 98, 92, 76, 78, 82, 86, 94, 30,
                109, 89, 77, 93, 65, 68, 17, 81, 82, 90, 80, 120, 106, 124, 96, 97, 97, 44, 108, 110, 113, 101, 96, 98,
                126, 36, 108, 116, 59, 104, 107, 113, 120, 110, 120, 97, 96, 62, 49, 83, 111, 125, 97, 3, 5, 15, 73, 89,
                65, 89, 14, 15, 91, 78, 81, 5, 10, 80, 75, 74, 24, 21, 76, 80, 79, 31, 16, 65, 93, 64, 18, 27, 70, 90,
                64, 41, 38, 27, 38, 40, 59, 59, 44, 48, 38, 96, 15, 39, 42, 33, 19, 63, 53, 60, 54, 44, 12, 51, 59, 38,
                36, 49, 35, 51, 119, 2, 48, 216, 216, 193, 198, 192, 236, 217, 223, 208, 198, 206, 213, 202, 222, 151,
                139, 143, 216, 213, 139, 144, 138, 223, 208, 241, 220, 221, 193, 195, 195, 209, 199, 170, 197, 233, 228,
                235, 218, 255, 232, 240, 206, 225, 239, 243, 225, 229, 230, 238, 238, 234, 252, 236, 210, 243, 249, 247,
                255, 209, 225, 230, 229, 251, 227, 143, 143, 129, 141, 177, 172, 131, 128, 146, 150, 148, 132, 148, 199,
                217, 197, 218, 186, 182, 189, 222, 182, 152, 162, 161, 156, 150, 133, 129, 150, 134, 144, 234, 246, 232,
                154, 129, 137, 152, 154, 131, 145, 133, 158, 135, 151, 148, 151, 149, 141, 157, 157, 144, 144, 133, 152,
                129, 131, 177, 182, 248, 247, 244, 137, 10, 121, 77, 89, 65, 93, 88, 13, 77, 69, 0, 111, 67, 80, 4, 108,
                84, 72, 76, 88, 82, 83, 89, 89, 18, 96, 95, 87, 66, 64, 85, 71, 111, 89, 109, 121, 97, 125, 120, 45, 109,
                101, 32, 83, 99, 106, 107, 115, 127, 127, 56, 74, 113, 121, 104, 106, 115, 97, 117, 67, 115, 103, 123,
                103, 30, 75, 7, 15, 78, 44, 25, 31, 16, 6, 14, 21, 10, 30, 68, 44, 20, 8, 12, 24, 18, 19, 25, 25, 82,
                32, 31, 23, 2, 0, 21, 7, 47, 15, 41, 61, 43, 117, 108, 109, 3, 13, 4, 97, 0, 46, 40, 49, 63, 41, 98, 121,
                12, 58, 44, 50, 32, 39, 19, 57, 55, 57, 51, 48, 249, 196, 206, 221, 217, 206, 222, 200, 253, 252, 142,
                209, 194, 193, 246, 192, 202, 212, 202, 205, 240, 218, 203, 238, 221, 213, 196, 198, 215, 197, 209, 234,
                216, 238, 248, 230, 252, 251, 222, 232, 239, 236, 246, 228, 226, 212, 235, 227, 238, 236, 249, 235, 251,
                192, 206, 248, 226, 252, 226, 229, 223, 249, 231, 225, 139, 135, 132, 140, 138, 188, 131, 139, 150, 148,
                129, 147, 131, 184, 182, 128, 138, 148, 138, 141, 141, 163, 174, 152, 130, 156, 130, 133, 214, 185, 145,
                130, 234, 152, 167, 175, 186, 184, 173, 191, 167, 145, 165, 177, 169, 181, 176, 229, 136, 190, 181, 182,
                168, 186, 184, 253, 129, 188, 182, 165, 161, 182, 166, 176, 120, 78, 88, 70, 92, 91, 12, 100, 76, 80, 84,
                64, 74, 75, 65, 65, 26, 104, 87, 95, 74, 72, 93, 79, 87, 118, 66, 67, 89, 69, 20, 102, 111, 101, 108, 96,
                96, 104, 44, 64, 99, 106, 108, 33, 74, 72, 67, 49, 52, 46, 123, 116, 72, 122, 110, 110, 123, 124, 126,
                85, 119, 99, 113, 88, 5, 5, 1, 29, 1, 29, 62, 8, 18, 12, 18, 21, 70, 52, 11, 3, 14, 12, 25, 11, 27, 45,
                25, 13, 29, 1, 4, 34, 25, 17, 0, 2, 43, 57, 45, 22, 119, 97, 121, 46, 47, 113, 110, 113, 37, 42, 23, 4,
                23, 123, 22, 56, 51, 58, 8, 36, 34, 54, 0, 36, 36, 52, 60, 52, 217, 206, 235, 198, 221, 219, 237, 195,
                204, 214, 193, 205, 134, 234, 197, 203, 206, 222, 214, 216, 208, 220, 217, 232, 193, 214, 212, 253, 223,
                212, 209, 219, 233, 238, 236, 202, 225, 226, 252, 228, 238, 226, 238, 226, 227, 200, 215, 203, 251, 246,
                253, 221, 251, 233, 245, 254, 247, 179, 217, 213, 201, 228, 251, 243, 158, 156, 137, 155, 139, 207, 209,
                205, 197, 196, 163, 177, 179, 199, 167, 138, 136, 158, 216, 181, 151, 156, 153, 147, 145, 150, 148, 209,
                159, 147, 171, 150, 165, 166, 184, 188, 186, 170, 190, 237, 255, 227, 169, 165, 153, 148, 165, 168, 250,
                230, 248, 254, 254, 138, 178, 177, 187, 190, 185, 165, 179, 179, 248, 229, 26, 11, 115, 7, 0, 1, 113,
                13, 97, 76, 77, 81, 83, 83, 65, 87, 116, 90, 85, 92, 30, 2, 28, 29, 21, 20, 16, 99, 83, 71, 91, 71, 126,
                43, 91, 102, 104, 123, 123, 108, 112, 102, 32, 64, 117, 116, 97, 113, 58, 86, 121, 119, 127, 120, 121,
                112, 119, 125, 100, 67, 115, 103, 123, 103, 30, 56, 41, 36, 49, 60, 45, 32, 33, 12, 13, 17, 19, 19, 1,
                23, 52, 26, 21, 28, 58, 16, 17, 28, 27, 29, 60, 30, 21, 22, 24, 85, 13, 57, 39, 60, 62, 6, 28, 31, 39,
                51, 47, 51, 50, 103, 17, 54, 63, 41, 43, 11, 59, 47, 51, 47, 38, 6, 35, 52, 36, 36, 11, 5, 216, 196,
                203, 204, 221, 220, 140, 227, 195, 206, 197, 236, 195, 202, 203, 215, 195, 155, 144, 242, 220, 150, 238,
                216, 194, 220, 194, 197, 150, 231, 198, 218, 233, 238, 251, 250, 220, 234, 252, 226, 240, 247, 208, 243,
                233, 228, 225, 246, 233, 196, 200, 235, 241, 252, 249, 238, 225, 212, 245, 255, 243, 229, 245, 225, 131,
                133, 143, 201, 161, 188, 204, 191, 135, 147, 143, 147, 146, 208, 202, 213, 153, 150, 183, 170, 222, 177,
                157, 144, 151, 188, 163, 209, 180, 158, 128, 186, 153, 235, 158, 172, 188, 188, 165, 162, 172, 145, 165,
                177, 169, 181, 176, 229, 149, 136, 138, 188, 174, 176, 174, 169, 157, 128, 143, 224, 248, 231, 183, 184,
                99, 79, 109, 95, 75, 65, 88, 105, 71, 80, 67, 83, 79, 87, 80, 76, 85, 85, 107, 86, 75, 77, 95, 88, 96,
                86, 64, 94, 68, 67, 20, 116, 127, 111, 97, 125, 79, 107, 104, 75, 109, 113, 109, 96, 114, 115, 97, 97,
                78, 126, 96, 109, 76, 122, 108, 114, 96, 103, 81, 100, 114, 126, 96, 74, 89, 69, 80, 10, 3, 91, 66, 90,
                1, 14, 81, 79, 80, 4, 9, 54, 3, 8, 12, 28, 19, 43, 5, 13, 23, 62, 21, 28, 25, 5, 13, 52, 36, 63, 33, 63,
                39, 61, 57, 62, 13, 37, 38, 40, 37, 34, 31, 107, 116, 6, 10, 60, 46, 48, 46, 41, 114, 16, 63, 60, 38, 34,
                32, 48, 216, 216, 250, 204, 222, 192, 222, 217, 225, 204, 205, 209, 211, 211, 193, 215, 201, 228
            }
        ' Unmasks in place, overwriting the array. The loop must run exactly once, because
        ' applying the same Xor a second time would restore the masked bytes. It must also finish
        ' before any accessor reads the array, which placing it in the shared constructor ensures.
        For index As Integer = 0 To EncodedBytes.Length - 1
            ' Each byte is combined with its own index and then with 170. The byte is widened with
            ' CInt first so the Xor works on Integers. Because indexes pass 255, the result can
            ' exceed a byte: a stored 0 at index 256 gives 0 Xor 256 Xor 170 = 426, and And &HFF
            ' keeps the low eight bits, 170. Without the mask, CByte(426) would throw
            ' OverflowException whenever integer overflow checks are on.
            EncodedBytes(index) = CByte((CInt(EncodedBytes(index)) Xor index Xor 170) And &HFF)
        Next
    End Sub
End Class
End Namespace
