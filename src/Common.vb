' Shared helpers for converting integer timecodes to and from strings such as "H:m:s.f", drawing
' centered GDI+ text, reading integers from bytes, deriving colors and showing modal dialogs. The
' integer timecodes count units of 1/punc second. analyzeStringToTimeCode and
' getUnitsTimeCodeString both format through timeCodeIntegerToString, and timeCodeStringToInteger
' reads that method's four-field output back. The lookup tables filled by the shared constructor
' back getCircleTime, getPaletteType and getAnotherColor. The byte readers share a ByRef cursor
' that each call advances, so consecutive calls walk one buffer in order.
Imports System.Drawing
Imports System.IO

Public Class Common

    ''' <summary>
    ''' u[b`ԗp
    ''' </summary>
    'Color
    Public Shared PrimaryColorTable() As Color
    ''' <summary>
    ''' Holds four names for entries 0 to 3 of PrimaryColorTable, in the same index order that
    ''' getAnotherColor uses to read the color table.
    ''' </summary>
    Public Shared PrimaryColorName() As String
    ''' <summary>
    ''' Indexed by group id through getPaletteType; its values 0 to 4 are the same type codes that
    ''' putColorData switches on.
    ''' </summary>
    Public Shared PaletteTypeTable() As Integer


    ''' <summary>
    ''' ^CoΏۂƂ
    ''' </summary>
    Public Shared timePatternTable() As Integer
    Public Shared TimecodeUnits() As String

    ''' <summary>
    ''' Runs once, before any shared member of Common is first used, so every table is filled before
    ''' getCircleTime, getPaletteType or getAnotherColor reads it. PrimaryColorTable matters only
    ''' through which of its R, G and B channels are zero, because that is all getAnotherColor
    ''' checks.
    ''' </summary>
    Shared Sub New()
        '' Primary Color Table
        PrimaryColorTable = New Color() {Color.FromArgb(255, 255, 255), Color.FromArgb(0, 255, 255), Color.FromArgb(255, 0, 255), Color.FromArgb(255, 255, 0), Color.FromArgb(255, 255, 0)}
        PrimaryColorName = New String() {"White", "Cyan", "Magenta", "Yellow"}
        '' [Wb[^Cv
        PaletteTypeTable = New Integer() {1, 1, 0, 3, 2, 4}
        'Timecode
        timePatternTable = New Integer() {86400, 43200, 21600, 10800, 3600, 1800, 720, 360, 180, 60, 12, 3}
        TimecodeUnits = New String() {"f", "s", "m", "h"}
    End Sub

    ''' <summary>
    ''' Normalizes typed time text into carried fields, returning an empty string when the text
    ''' cannot be read. The fields stay strings, and VB converts them for the \, Mod and +
    ''' arithmetic, so a non-numeric field throws an InvalidCastException.
    ''' </summary>
    Public Shared Function analyzeStringToTimeCode(ByVal str As String, ByVal punc As Integer) As String
        Dim celNum As Integer = inStrNum(str, ":")
        Dim splN() As String
        Dim ret As String = ""

        splN = str.Split(New Char() {":"c})
        Dim eachNum As New List(Of String)
        Dim i, j As Integer

        ' A field containing '.' adds each of its parts, so "1:2:5.10" yields four fields: 1, 2,
        ' 5, 10.
        For i = 0 To splN.Count - 1
            If splN(i).IndexOf("."c) = -1 Then
                eachNum.Add(splN(i))
            Else
                Dim tempNum() As String = splN(i).Split(New Char() {"."c})
                For j = 0 To tempNum.Length - 1
                    eachNum.Add(tempNum(j))
                Next
            End If
        Next

        ' Any empty field, as from "1::2", "1:" or empty text, makes the whole result empty.
        For i = 0 To eachNum.Count - 1
            If eachNum(i).Length = 0 Then Return ""
        Next

        'Xv[͋Ȃ
        Select Case eachNum.Count
            ' A single field is a plain count of seconds, scaled by punc and formatted. With punc
            ' 10, "90" becomes 900 and then "00:01:30.0". The Double product is rounded when
            ' passed as the Integer parameter.
            Case 1
                'b
                ret = timeCodeIntegerToString(CDbl(str) * punc, punc, "H:m:s:f")
            ' Two fields: the second carries by 60 into the first and ":0.0" is appended, so
            ' "2:75" becomes "3:15:0.0". Because one operand is numeric, + adds instead of
            ' concatenating.
            Case 2
                'bs
                eachNum(0) += eachNum(1) \ 60
                eachNum(1) = eachNum(1) Mod 60
                ret = eachNum(0) & ":" & eachNum(1) & ":0.0"
            ' Three fields carry by 60 from right to left and get ".0" appended, so "1:59:61"
            ' becomes "2:0:1.0".
            Case 3
                'bsf
                eachNum(1) += eachNum(2) \ 60
                eachNum(2) = eachNum(2) Mod 60
                eachNum(0) += eachNum(1) \ 60
                eachNum(1) = eachNum(1) Mod 60
                ret = eachNum(0) & ":" & eachNum(1) & ":" & eachNum(2) & ".0"

            ' Four fields: the last carries by punc, then the rest by 60. With punc 30,
            ' "0:59:59.45" becomes "1:0:0.15". No field is zero-padded.
            Case 4
                'bsff
                eachNum(2) += eachNum(3) \ punc
                eachNum(3) = eachNum(3) Mod punc
                eachNum(1) += eachNum(2) \ 60
                eachNum(2) = eachNum(2) Mod 60
                eachNum(0) += eachNum(1) \ 60
                eachNum(1) = eachNum(1) Mod 60
                ret = eachNum(0) & ":" & eachNum(1) & ":" & eachNum(2) & "." & eachNum(3)

            ' More than four fields cannot be interpreted and give an empty string.
            Case Else
                ret = ""
        End Select

        Return ret
    End Function
    ''' <summary>
    ''' ^Rool𕶎ɕϊB
    ''' ύXɂeRndv̐؂o͂o
    ''' </summary>
    ''' <param name="timeNum">^Rool</param>
    ''' <param name="punc">ϊtH[}bg</param>
    ''' <param name="format">RndvpɎgguL  :}</param>
    ''' <param name="fFramePadLeft">TruȅBuʂ0Ŗ߂</param>
    ''' <returns>tH[}bg</returns>
    ''' <remarks>
    ''' format YyyyyNMMMMwwwwDdddHHmFssfŎw
    ''' yyyy 4
    ''' M 
    ''' MMMM {̂
    ''' w {
    ''' MMMM {̂
    ''' d  
    ''' H  (24)
    ''' m  
    ''' s 
    ''' f RndvF1/punc
    ''' </remarks>
    Public Shared Function timeCodeIntegerToString(ByVal timeNum As Integer, ByVal punc As Integer, ByVal format As String, Optional ByVal fFramePadLeft As Boolean = False) As String
        ' A negative time or a non-positive punc short-circuits to a zero timecode. fFramePadLeft
        ' picks two sub-second digits instead of one.
        If timeNum < 0 Or punc <= 0 Then
            Return If(fFramePadLeft, "00:00:00.00", "00:00:00.0")
        End If

        ' With punc 30, 111765 splits into 3725 whole seconds and remainder 15, which renders as
        ' "01:02:05.15".
        Dim flame As Integer = timeNum Mod punc
        Dim fixNum As Integer = timeNum \ punc

        Dim fmt As String
        Dim str As String
        Dim dt As DateTime
        Dim spare As New DateTime(1, 1, 1)
        Dim fRand As Boolean = False

        ' Adding the seconds to 1 January of year 1 lets DateTime split hours, minutes and
        ' seconds. Day exceeds 1 once fixNum reaches 86400.
        dt = spare.AddSeconds(fixNum)

        fmt = format
        ' Any 'f' is taken to mean the format ends in a two-character part such as ":f". That part
        ' is cut off, so the remaining letters pick the clock fields, and fRand appends the
        ' remainder after a '.'.
        If fmt.IndexOf("f"c) >= 0 Then
            fmt = format.Substring(0, fmt.Length - 2)
            fRand = True
        End If
        ' Whole seconds of one day or more are capped at "24:00:00" plus a zero remainder,
        ' whatever the format.
        If dt.Day - 1 >= 1 Then
            Return If(fFramePadLeft, "24:00:00.00", "24:00:00.0")
        End If
        ' This format shows the remainder only when it is non-zero, so 3725 seconds with remainder
        ' 0 gives "01:02:05".
        If format = "H:m:s:x" Then
            fmt = format.Substring(0, format.Length - 2)
            fRand = If(flame = 0, False, True)
        End If

        str = ""
        ' Each clock field is found by its letter anywhere in fmt and is always two digits,
        ' emitted in fixed H, m, s order and joined by ':'. For example, "m:s" gives "02:05".
        If fmt.IndexOf("H"c) >= 0 Then str = dt.Hour.ToString.PadLeft(2, "0")
        If fmt.IndexOf("m"c) >= 0 Then
            If Not str.Equals("") Then str &= ":"
            str &= dt.Minute.ToString.PadLeft(2, "0")
        End If
        If fmt.IndexOf("s"c) >= 0 Then
            If Not str.Equals("") Then str &= ":"
            str &= dt.Second.ToString.PadLeft(2, "0")
        End If

        ' Without fFramePadLeft the remainder is unpadded, so 5 prints as "5" rather than "05".
        If fRand Then
            If Not str.Equals("") Then str &= "."
            str &= If(fFramePadLeft, flame.ToString.PadLeft(2, "0"), flame)
        End If

        Return str
    End Function

    ''' <summary>
    ''' RndvTimeCodȌ`Ƃic̏ڍׂ͂m[g
    ''' </summary>
    ''' <param name="str">@Rndv̗</param>
    ''' <param name="punc">@1b̃Rndv</param>
    ''' <returns>࣐^CR[h</returns>
    ''' <remarks>̊֐HH:mm:ss.XXȌ`̕ύX</remarks>
    Public Shared Function timeCodeStringToInteger(ByVal str As String, ByVal punc As Integer) As Integer
        ' Inverse of timeCodeIntegerToString's "H:m:s.f" output. With punc 30, "01:02:05.15" gives
        ' 1*3600*30 + 2*60*30 + 5*30 + 15 = 111765. The text needs at least four numeric fields
        ' after splitting on ':' and '.'. With fewer, the fourth list lookup throws
        ' ArgumentOutOfRangeException; non-numeric fields make Integer.Parse throw; fields past
        ' the fourth are ignored.
        Dim i, j As Object
        Dim eachNum As New List(Of String)
        Dim spareN() As String

        spareN = str.Split(New Char() {":"c})

        ' Empty text is time zero.
        If str = "" Then Return 0

        For i = 0 To spareN.Length - 1
            If spareN(i).IndexOf("."c) = -1 Then
                'HH.mm.ss -> okg
                eachNum.Add(spareN(i))
            Else
                'HH.mm.ss.ff -> okg
                Dim tempNum() As String = spareN(i).Split(New Char() {"."c})
                For j = 0 To tempNum.Length - 1
                    eachNum.Add(tempNum(j))
                Next
            End If
        Next

        'smowAOʂ{}@Vt[ʂāAm̂{}
        Return Integer.Parse(eachNum(0)) * 60 * 60 * punc _
             + Integer.Parse(eachNum(1)) * 60 * punc _
             + Integer.Parse(eachNum(2)) * punc _
             + Integer.Parse(eachNum(3))

    End Function

    ''' <summary>
    ''' Works in whole seconds with no sub-second part. Negative input gives a zero string, and one
    ''' day or more gives "24:00:00.00". Other formats go to DateTime.ToString, so the default
    ''' "H:m:s" prints unpadded fields: 3725 becomes "1:2:5".
    ''' </summary>
    Public Shared Function eventTimeCodeIntegerToString(ByVal timeNum As Integer, Optional ByVal format As String = "H:m:s") As String
        If timeNum < 0 Then
            Return "00:00:00.00"
        End If


        Dim dt As DateTime
        Dim spare As New DateTime(1, 1, 1)

        dt = spare.AddSeconds(timeNum)

        If dt.Day - 1 >= 1 Then
            Return "24:00:00.00"
        End If
        ' On its own, "H" would be read by DateTime.ToString as a standard format specifier, which
        ' it is not, and would throw a FormatException. The hour is therefore printed directly.
        If format = "H" Then
            Return dt.Hour.ToString
        End If

        Return dt.ToString(format)
    End Function
    ''' <summary>
    ''' Reads "h:m:s" as seconds, so "1:2:5" gives 3725. It needs at least three numeric fields;
    ''' empty text gives 0.
    ''' </summary>
    Public Shared Function eventTimeCodeStringToInteger(ByVal str As String) As Integer
        Dim spareN() As String

        spareN = str.Split(New Char() {":"c})

        If str = "" Then Return 0

        Return Integer.Parse(spareN(0)) * 60 * 60 + Integer.Parse(spareN(1)) * 60 + Integer.Parse(spareN(2))
    End Function
    ''' <summary>
    ''' VcŞ𒆉㑵ŕ`_ɍ킹
    ''' </summary>
    Public Shared Sub drawStringTopCenter(ByVal g As Graphics, ByVal ft As Font, ByVal brush As SolidBrush, ByVal str As String, ByVal x As Single, ByVal y As Single)
        ' Measures the drawn width of the whole text with one character range inside a 1000 by
        ' 1000 layout box. Drawing then starts half that width left of x, which centers the text
        ' on x with its top at y.
        If str = "" Then Return

        Dim st(0) As CharacterRange
        Dim sf As StringFormat
        Dim rtArr() As Region
        Dim rect As RectangleF

        st(0) = New CharacterRange(0, str.Length)
        sf = New StringFormat
        sf.SetMeasurableCharacterRanges(st)
        rtArr = g.MeasureCharacterRanges(str, ft, New RectangleF(0, 0, 1000, 1000), sf)
        rect = rtArr(0).GetBounds(g)
        g.DrawString(str, ft, brush, x - rect.Width / 2, y, sf)
        ' Each Region returned by MeasureCharacterRanges, and the StringFormat, hold GDI+
        ' resources that are released here.
        For Each rg As Region In rtArr
            rg.Dispose()
        Next
        sf.Dispose()
    End Sub

    Public Shared Sub drawStringMiddleCenter(ByVal g As Graphics, ByVal ft As Font, ByVal brush As SolidBrush, ByVal str As String, ByVal x As Single, ByVal y As Single)
        ' Center alignment on both axes makes DrawString at a point treat (x, y) as the middle of
        ' the text instead of its top-left corner.
        If str = "" Then Return

        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        g.DrawString(str, ft, brush, x, y, sf)
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Aۑfɂ݂߂̃pX
    ''' </summary>
    ''' <returns>݂̃A݂Ă̏ꏊ</returns>
    Public Shared Function GetExePath() As String
        ' Folder of the running executable, as opposed to GetAppPath's per-user data folder.
        Return My.Application.Info.DirectoryPath.ToString()
    End Function

    ''' <summary>
    ''' ߂Ńv`XĂ̏ꏊ
    ''' </summary>
    ''' <returns>݂ŊǗ̃ArP[Vf[^̏ꏊ</returns>
    Public Shared Function GetAppPath() As String
        ' Builds ApplicationData\CompanyName\ProductName for the current user; the folder is only
        ' named here, not created.
        Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.CompanyName & "\" & Application.ProductName)
    End Function

    ''' <summary>
    ''' GtFNg̎pኽA-1ŕԂ
    ''' </summary>
    ''' <param name="obj">ʏꂽIuWFNg</param>
    ''' <returns>IuWFNg^Cv</returns>
    Public Shared Function getEffectType(ByVal obj As Object) As Integer
        ' Nothing yields -1. Otherwise ObjectType is read by late binding, so an object without
        ' that member throws a MissingMemberException at run time.
        If obj Is Nothing Then Return -1
        Return CInt(obj.ObjectType)
    End Function

    Public Shared Function inStrNum(ByVal str As String, ByVal word As String) As Integer
        Dim startPos As Integer = 0
        Dim i As Integer = 0

        ' Counts non-overlapping matches by restarting just past each one, so ":" in "1:2:3"
        ' counts 2 and "aa" in "aaaa" counts 2. The loop stops once a match ends the string.
        startPos = str.IndexOf(word)
        While 0 <= startPos
            i += 1
            Dim temp As Integer = startPos + word.Length
            If temp >= str.Length Then Exit While

            startPos = str.IndexOf(word, temp)
        End While

        Return i
    End Function

    ''' <summary>
    ''' \OŗpɓXƂp]
    ''' </summary>
    ''' <param name="angle">p</param>
    ''' <returns>-90x</returns>
    Public Shared Function getAngleOfDrawing(ByVal angle As Double) As Single
        ' Adds 270 degrees, which is a -90 degree turn with one wrap. 0 becomes 270, 90 stays at
        ' 360, and 180 becomes 90.
        Return CSng(ConvAngle(angle, 270))
    End Function

    Public Shared Function ConvAngle(ByVal angle As Double, ByVal convNum As Double)
        ' Wraps by at most one turn, so only sums within one turn of 0 to 360 land in that range.
        ' Exactly 360 is kept, not turned into 0.
        ConvAngle = angle + convNum
        If ConvAngle < 0 Then
            ConvAngle += 360
        ElseIf ConvAngle > 360 Then
            ConvAngle -= 360
        End If
    End Function

    ''' <summary>
    ''' Splits a timecode into display pieces; each piece but the last is padded to two digits and
    ''' followed by a full-width colon. With cutFlag and a positive time under 36000, the hour field
    ''' is dropped, and under 600 the minute field too; both limits are compared against the raw
    ''' time value. Example: time 150, punc 10 and cutFlag True pick "s:f", which gives "15.0" and
    ''' then the pieces "15：" and "0".
    ''' </summary>
    Public Shared Function getUnitsTimeCodeString(ByVal time As Integer, ByVal punc As Integer, ByVal cutFlag As Boolean, Optional ByVal fmt As String = "H:m:s:f") As String()
        Dim cnt As Integer
        Dim format As String = fmt
        If time > 0 And cutFlag Then
            If time < 60 * 60 * 10 Then
                'Xb[^Cv
                If time >= 60 * 10 Then
                    format = "m:s:f"
                Else
                    format = "s:f"
                End If
            End If
        End If
        Dim ret As String = timeCodeIntegerToString(time, punc, format)
        ' Turning the '.' separator into ':' lets one Split return the clock fields and the
        ' remainder alike.
        ret = ret.Replace("."c, ":"c)

        Dim retList() As String = ret.Split(New Char() {":"c})
        Dim idx As Integer
        For idx = retList.Count - 1 To 0 Step -1
            If idx <> retList.Count - 1 Then
                retList(idx) = retList(idx).PadLeft(2, "0") & "："
            End If
            cnt += 1
        Next
        If Array.IndexOf(retList, "00f") <> -1 Then
            Array.Resize(retList, retList.Count - 1)
        End If

        Return retList
    End Function


    ''' <summary>
    ''' CӂÔ폜
    ''' </summary>
    ''' <param name="TargetArray">߂Ă悤Ȕz</param>
    ''' <param name="deleteIndex">Ԗڂ̗폜邩</param>
    Public Shared Sub ArrayRemove(ByRef TargetArray As Object, ByVal deleteIndex As Integer)
        'w肵ʒu̗v fBbNXő

        '@w肵ʒuɃfbNX̗̏ṽRs[ڂ߂Ă
        Dim targetIndex As Integer = deleteIndex
        ' Late-bound on Object, so any one-dimensional array works. Later elements move down one
        ' place and ReDim Preserve drops the last slot, so {a, b, c, d} with index 1 becomes {a,
        ' c, d]. ByRef is needed because ReDim Preserve allocates a new array that must reach the
        ' caller.
        For i As Integer = targetIndex To UBound(TargetArray) - 1
            TargetArray(i) = TargetArray(i + 1)
        Next i

        'vfKv
        ReDim Preserve TargetArray(UBound(TargetArray) - 1)
    End Sub

    ''' <summary>
    ''' Samples the Memory "Available KBytes" performance counter once, writes the value to debug
    ''' output, then releases the counter.
    ''' </summary>
    Public Shared Sub printMemoryInfo()
        '' dl
        Dim p_counter As New System.Diagnostics.PerformanceCounter

        ''Ip^̎w
        p_counter.CategoryName = "Memory"

        ' ̃IuWFNg
        p_counter.CounterName = "Available KBytes"

        ' JE^̏
        System.Diagnostics.Debug.WriteLine("Available KBytes: " & p_counter.NextValue().ToString())
        p_counter.Dispose()
    End Sub

    ''' <summary>
    ''' Reads two bytes at cnt and advances cnt by 2, little-endian by default and big-endian with
    ''' fBig. The high byte goes into ret(0), and a high byte of 128 or more subtracts 65536 for
    ''' two's complement. Little-endian bytes 254, 255 give 65534 - 65536 = -2.
    ''' </summary>
    Public Shared Function byteToInt16(ByVal dat() As Byte, ByRef cnt As Integer, Optional ByVal fBig As Boolean = False) As Int16
        Dim ret(1) As Byte
        ret(0) = If(fBig, dat(cnt), dat(cnt + 1))
        ret(1) = If(fBig, dat(cnt + 1), dat(cnt))
        cnt += 2
        Return CShort((((ret(0) And 255) << 8) Or (ret(1) And 255)) - If(ret(0) >= 128, 65536, 0))
    End Function
    ''' <summary>
    ''' Same byte order and cursor step as byteToInt16 but without the sign step, so little-endian
    ''' bytes 52, 18 give 18*256 + 52 = 4660.
    ''' </summary>
    Public Shared Function byteToUInt16(ByVal dat() As Byte, ByRef cnt As Integer, Optional ByVal fBig As Boolean = False) As UInt16
        Dim ret(1) As Byte
        ret(0) = If(fBig, dat(cnt), dat(cnt + 1))
        ret(1) = If(fBig, dat(cnt + 1), dat(cnt))
        cnt += 2
        Return CInt(((ret(0) And 255) << 8) Or (ret(1) And 255))
    End Function

    ''' <summary>
    ''' Reads four bytes at cnt and advances cnt by 4; v1 is the most significant byte in either
    ''' order. Shifting v1 left by 24 puts its top bit in the Integer's sign bit, so values of 2^31
    ''' or more come out negative. Big-endian bytes 0, 0, 1, 2 give 258.
    ''' </summary>
    Public Shared Function byteToInt32(ByVal dat() As Byte, ByRef cnt As Integer, Optional ByVal fBig As Boolean = False) As Integer
        Dim ret As Integer = 0
        Dim v1, v2, v3, v4 As Byte
        v1 = If(fBig, dat(cnt), dat(cnt + 3))
        v2 = If(fBig, dat(cnt + 1), dat(cnt + 2))
        v3 = If(fBig, dat(cnt + 2), dat(cnt + 1))
        v4 = If(fBig, dat(cnt + 3), dat(cnt))
        cnt += 4
        Return ((v1 And 255) << 24) Or ((v2 And 255) << 16) Or ((v3 And 255) << 8) Or (v4 And 255)
    End Function

    ''' <summary>
    ''' Picks black or white to contrast with Source, using luminance 0.299 R + 0.587 G + 0.114 B
    ''' against the midpoint 127.5. Yellow (255, 255, 0) scores about 225.9 and gets black; pure
    ''' blue scores about 29.1 and gets white.
    ''' </summary>
    Public Shared Function ToBackColor(ByVal Source As Color) As Color  'pɍ߂镪
        Dim Lum As Single  'Display Luminance
        Lum = (Source.R * 299 + Source.G * 587 + Source.B * 114) / 1000

        If Lum > 127.5 Then 'Light Color
            Return Color.Black
        Else    'Dark Color
            Return Color.White
        End If
    End Function

    ''' <summary>
    ''' Multiplies a timePatternTable entry by punc, the same per-second factor the timecode methods
    ''' use. Index 9 (60) with punc 30 gives 1800. tableIndex must be 0 to 11.
    ''' </summary>
    Public Shared Function getCircleTime(ByVal tableIndex As Integer, ByVal punc As Integer) As Integer
        Return timePatternTable(tableIndex) * punc
    End Function

    ''' <summary>
    ''' groupId must be 0 to 5, the table's range, or the lookup throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function getPaletteType(ByVal groupId As Integer) As Integer
        Return PaletteTypeTable(groupId)
    End Function

    ''' <summary>
    ''' Each channel that is zero in the chosen PrimaryColorTable entry stays 0; the other channels
    ''' take anotherValue. Cyan (index 1) with 128 gives (0, 128, 128). A value outside 0 to 255
    ''' makes Color.FromArgb throw ArgumentException.
    ''' </summary>
    Public Shared Function getAnotherColor(ByVal anotherType As Integer, ByVal anotherValue As Integer) As Color
        '«WF脊R͂Ȃ
        Dim r As Integer = If(PrimaryColorTable(anotherType).R = 0, 0, anotherValue)
        Dim g As Integer = If(PrimaryColorTable(anotherType).G = 0, 0, anotherValue)
        Dim b As Integer = If(PrimaryColorTable(anotherType).B = 0, 0, anotherValue)

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Unpacks the RectangleF into the Single overload. Angles are in degrees, measured clockwise
    ''' from the x-axis.
    ''' </summary>
    Public Shared Sub FillPie(ByVal g As Graphics, ByVal s As SolidBrush, ByVal rectF As RectangleF, ByVal startAngle As Single, ByVal sweepAngle As Single)
        'GAS
        g.FillPie(s, rectF.X, rectF.Y, rectF.Width, rectF.Height, startAngle, sweepAngle)
    End Sub

    ''' <summary>
    ''' Each show*Dialog method builds its dialog, passes title and message, shows it modally and
    ''' returns its result. Using disposes the form even if ShowDialog throws.
    ''' </summary>
    Public Shared Function showOkDialog(ByVal title As String, ByVal message As String) As DialogResult
        Dim ret As DialogResult = DialogResult.None
        Using dlg As New OkDialog
            dlg.setParameter(title, message, 0)
            ret = dlg.ShowDialog()
        End Using

        Return ret
    End Function
    Public Shared Function showOkCancelDialog(ByVal title As String, ByVal message As String) As DialogResult
        Dim ret As DialogResult = DialogResult.None
        Using dlg As New OkCancelDialog
            dlg.setParameter(title, message)
            ret = dlg.ShowDialog()
        End Using
        Return ret
    End Function
    Public Shared Function showRichTextOkCancelDialog(ByVal title As String, ByVal message As String) As DialogResult
        Dim ret As DialogResult = DialogResult.None
        Using dlg As New RichTextOkCancelDialog
            dlg.setParameter(title, message)
            ret = dlg.ShowDialog()
        End Using
        Return ret
    End Function
    Public Shared Function showRichTextOkDialog(ByVal title As String, ByVal message As String) As DialogResult
        Dim ret As DialogResult = DialogResult.None
        Using dlg As New RichTextOkDialog
            dlg.setParameter(title, message)
            ret = dlg.ShowDialog()
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Packs a color into four bytes whose layout depends on the type code. Code 1 stores R, G, B
    ''' and another; 2 stores R, G and another; 0 and 3 store only another; 4 stores R and G; other
    ''' codes give zeros. CByte throws OverflowException if another is outside 0 to 255.
    ''' </summary>
    Public Shared Function putColorData(ByVal type As Integer, ByVal col As Color, ByVal another As Integer) As Byte()
        Dim out(3) As Byte
        Select Case type
            Case 1  'Solid
                out(0) = col.R
                out(1) = col.G
                out(2) = col.B
                out(3) = CByte(another)
            Case 2  'TwoColor
                out(0) = col.R
                out(1) = col.G
                out(2) = CByte(another)
                out(3) = 0
            Case 0, 3   'Rainbow
                out(0) = CByte(another)
                out(1) = 0
                out(2) = 0
                out(3) = 0
            Case 4   'Circle
                out(0) = col.R
                out(1) = col.G
                out(2) = 0
                out(3) = 0
            Case Else
                out(0) = 0
                out(1) = 0
                out(2) = 0
                out(3) = 0
        End Select
        Return out
    End Function

    Public Shared Sub putLog(Str As String)

    End Sub
    ''' <summary>
    ''' xɂ RGB ð Value ܂B
    ''' </summary>
    ''' <param name="color">@Color</param>
    ''' <param name="level">@x</param>
    ''' <returns>x(level)̈͂ɊۂȂF</returns>
    Public Shared Function getColorFromLavel(color As System.Drawing.Color, level As Integer) As System.Drawing.Color
        ' Scales each channel by level/255 with CInt rounding, so (255, 128, 0) at level 128
        ' becomes (128, 64, 0). Alpha is always 255. A level above 255 can push a channel past 255
        ' and make FromArgb throw.
        Dim red As Integer = CInt(color.R / 255 * level)
        Dim green As Integer = CInt(color.G / 255 * level)
        Dim blue As Integer = CInt(color.B / 255 * level)

        Return Drawing.Color.FromArgb(red, green, blue)
    End Function

    ''' <summary>
    ''' Color col oCōޯ baseCol̗ with Ɉ level *̗
    ''' </summary>
    Public Shared Function getLevelFromColor(baseCol As System.Drawing.Color, col As System.Drawing.Color) As Integer
        ' Inverts getColorFromLavel from the red channel alone. It tries every level from 0 to 255
        ' and keeps the one whose scaled base red is nearest col.R; strict < keeps the lower level
        ' on a tie. With base red 200 and col.R 50, level 64 gives about 50.2 and wins. A base red
        ' of 0 makes every level tie, so the result is 0.
        Dim level As Integer = 0
        Dim minBox As Double
        Dim dif As Double

        Dim div As Double = baseCol.R / 255
        Dim cand As Double = col.R
        minBox = System.Math.Abs(div * level - cand)

        For i As Integer = Byte.MinValue + 1 To Byte.MaxValue
            dif = System.Math.Abs(div * i - cand)
            If dif < minBox Then
                level = i
                minBox = System.Math.Abs(div * i - cand)
            End If
        Next

        Return level
    End Function

    Public Shared Function getUmberColor() As Color
        Return Color.FromArgb(170, 122, 64)
    End Function


End Class
