' Calls the unmanaged RugCalc routine in Rug520.dll once, with a fixed test record, and prints the
' strings it returns. Main fills in the inputs: a 59-entry Double table and space-filled output
' strings, whose lengths set how much text the routine can hand back. It then makes the single
' call, writes four returned strings to the console and never exits. All data crosses into native
' code through the marshalling attributes on the declaration, so those attributes and the buffer
' sizes in Main must match what the export expects.
Imports System.Runtime.InteropServices

Module Module1
    <DllImport("Rug520.dll", EntryPoint:="_RugCalc@64", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function RugCalc(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef sMdsRecord As String, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sRehabType As String, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sModel As String, _
                ByVal iQuarterlyFlag As Integer, _
                ByRef nCmiArray As Double, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sRugHier As String, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sRugMax As String, _
                ByRef iRugHier As Integer, _
                ByRef iRugMax As Integer, _
                ByRef nCmiValueHier As Double, _
                ByRef nCmiValueMax As Double, _
                ByRef iAdlSum As Integer, _
                ByRef iCpsCode As Integer, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sRugsVersion As String, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sDllVersion As String, _
                ByRef iError As Integer) As Integer

    End Function

    Sub Main()
        Dim iCpsCode As Integer
        Dim iRugHier As Integer
        Dim iRugMax As Integer
        Dim iAdlSum As Integer
        Dim iRet As Integer
        Dim iErr As Integer
        ' The bounds 0 To 58 give 59 Doubles. Only the first element is passed, ByRef, so the
        ' native side gets a pointer to the start of this contiguous block.
        Dim nCmiArray(0 To 58) As Double
        Dim nCmiValueMax, nCmiValueHier As Double
        Dim sDllVersion As String
        ' The record is also passed as a VBByRefStr buffer, so any change the native call makes to
        ' it is copied back into sMdsRecord.
        Dim sMdsRecord As String = "B0OM1996090119960907                2.0B 2.0B               RUGS01                                                                           3           FIRSTNAME   MM3PI TESTREC 1    SUF1194401011100000001000000000001111111111111111222222222222              00420040818-0-----000001----------------------0         01     200408201000000010001000001000000111S 200408250         1            000000000010000001000000000001111000000000000010000001000000010000000000000000000000000000000000001000000010001-00000000000000000000000000000000000000010000010000010000000100000000010000000000000000000000000000000000000000000010000000000001                                   00000000000000010           000010001000165145000001000000001  0000001000000000000001000000000100000011110000001000000000000100000000000000000000000000000100000000000000000000000000000010000000000000000000000000000000020040901          04                                                                                                                                                                                                                                                                                                          00000       00000PA107PA107PA1PA1    0.5900    0.5900D0108PA1PA1    0.5100    0.5100D0207PA1PA1    1.0000    1.0000C0309 40                                                                                                                                                                                                                                                                                                                                                                                                                                                                            PA108       PA108         %"

        ' The flag goes by value, while the two strings go by reference like the outputs.
        Dim sRehabType As String = "other"
        Dim sModel As String = "34"
        Dim iQuarterlyFlag As Integer = 0
        ' Entries 0 to 23 are zero and entries 24 to 58 hold nonzero values. The native side
        ' receives them in exactly this index order.
        nCmiArray(0) = 0
        nCmiArray(1) = 0
        nCmiArray(2) = 0
        nCmiArray(3) = 0
        nCmiArray(4) = 0
        nCmiArray(5) = 0
        nCmiArray(6) = 0
        nCmiArray(7) = 0
        nCmiArray(8) = 0
        nCmiArray(9) = 0
        nCmiArray(10) = 0
        nCmiArray(11) = 0
        nCmiArray(12) = 0
        nCmiArray(13) = 0
        nCmiArray(14) = 0
        nCmiArray(15) = 0
        nCmiArray(16) = 0
        nCmiArray(17) = 0
        nCmiArray(18) = 0
        nCmiArray(19) = 0
        nCmiArray(20) = 0
        nCmiArray(21) = 0
        nCmiArray(22) = 0
        nCmiArray(23) = 0
        nCmiArray(24) = 2.1
        nCmiArray(25) = 1.79
        nCmiArray(26) = 1.54
        nCmiArray(27) = 1.66
        nCmiArray(28) = 1.31
        nCmiArray(29) = 1.24
        nCmiArray(30) = 1.07
        nCmiArray(31) = 1.44
        nCmiArray(32) = 1.33
        nCmiArray(33) = 1.28
        nCmiArray(34) = 1.42
        nCmiArray(35) = 1.25
        nCmiArray(36) = 1.15
        nCmiArray(37) = 1.07
        nCmiArray(38) = 1.06
        nCmiArray(39) = 0.95
        nCmiArray(40) = 0.88
        nCmiArray(41) = 0.85
        nCmiArray(42) = 0.72
        nCmiArray(43) = 0.67
        nCmiArray(44) = 0.86
        nCmiArray(45) = 0.82
        nCmiArray(46) = 0.71
        nCmiArray(47) = 0.6
        nCmiArray(48) = 1
        nCmiArray(49) = 0.97
        nCmiArray(50) = 0.91
        nCmiArray(51) = 0.89
        nCmiArray(52) = 0.83
        nCmiArray(53) = 0.81
        nCmiArray(54) = 0.65
        nCmiArray(55) = 0.63
        nCmiArray(56) = 0.62
        nCmiArray(57) = 0.59
        nCmiArray(58) = 0.59
        ' VBByRefStr passes each string as a writable ANSI buffer of its current length and copies
        ' it back after the call. These space-filled strings therefore fix how many characters can
        ' come back: three each for sRugHier and sRugMax, two for sRugsVersion and four for
        ' sDllVersion.
        Dim sRugHier As String = "   "
        Dim sRugMax As String = "   "
        Dim sRugsVersion As String = "  "
        sDllVersion = "    "
        Console.WriteLine("sRehabType = " & sRehabType)
        Console.WriteLine("sModel = " & sModel)

        ' Passing nCmiArray(0) ByRef hands over the address of that element rather than a copy of
        ' its value. Every ByRef scalar here receives whatever the native call writes.
        iRet = RugCalc(sMdsRecord, sRehabType, sModel, iQuarterlyFlag, _
                       nCmiArray(0), sRugHier, sRugMax, _
                       iRugHier, iRugMax, _
                       nCmiValueHier, nCmiValueMax, _
                       iAdlSum, iCpsCode, _
                       sRugsVersion, sDllVersion, iErr)

        ' Each printed string shows what the call left in its preset buffer, so any position it
        ' did not overwrite still holds a space.
        Console.WriteLine("Result after call RugCala")
        Console.WriteLine("sRugHier = " & sRugHier)
        Console.WriteLine("sRugMax = " & sRugMax)
        Console.WriteLine("RugVersion = " & sRugsVersion)
        Console.WriteLine("sDllVersion = " & sDllVersion)

        ' The process never ends on its own: it spins here until it is terminated, which keeps the
        ' console output on screen.
        While True
            ' loop forever
        End While

    End Sub

End Module
