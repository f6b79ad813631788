''' <summary>
''' Shared helpers for subtitle editing forms: timecode arithmetic, alignment and cue-string
''' conversions, list filling, and line and word editing on TextBox and RichTextBox controls.
''' Timecode text goes through CalculateFrames to a frame count and back out through CalculateSMPTE,
''' and FeetToSMPTE feeds feet-and-frames input into the same formatter. Both directions read the
''' shared gbTCFrameRate and gbDropFrame settings, so they must match between a conversion and its
''' reverse. The line helpers query the Windows edit control behind each control directly, using
''' SendMessage with EM_ message codes on its handle. The TextBox and RichTextBox overloads repeat
''' the same steps and must be changed together.
''' </summary>
Module Utils

    ''' <summary>
    ''' Every edit-control query below goes through this call, passing the control's handle and
    ''' returning the message's result as an Integer.
    ''' </summary>
    Public Declare Function SendMessage _
            Lib "user32" Alias "SendMessageA" _
            (ByVal hwnd As Integer, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Win32 edit-control message codes; the values are fixed by the Windows API, not chosen here.
    ''' </summary>
    Private Const EM_GETLINECOUNT As Int32 = &HBA
    Private Const EM_GETLINE As Int32 = &HC4
    Private Const EM_LINELENGTH As Int32 = &HC1
    Private Const EM_LINEFROMCHAR As Int32 = &HC9
    Private Const EM_LINEINDEX As Int32 = &HBB

    ''' <summary>
    ''' Converts a position in the same unit as FrameLength into a whole frame count, rounding down.
    ''' </summary>
    Public Function PositionToFrames(ByVal Position As Double, ByVal FrameLength As Double) As Integer
        ' The 0.001 allowance keeps a quotient that lands just under a whole number because of
        ' floating-point error (such as 2.9999999) at 3 rather than 2.
        Return Int(Position / FrameLength + 0.001)
    End Function

    ''' <summary>
    ''' Reverse of PositionToFrames without the rounding allowance; for example, 3 frames of length
    ''' 0.04 give 0.12.
    ''' </summary>
    Public Function FramesToPosition(ByVal Frames As Integer, ByVal FrameLength As Double) As Double
        Return (Frames * FrameLength)
    End Function

    ''' <summary>
    ''' Parses an HH MM SS FF timecode, with or without colons, into a frame count; any text it
    ''' cannot parse returns 0 instead of raising an error.
    ''' </summary>
    Public Function CalculateFrames(ByVal SMPTE As String) As Integer

        Dim NumberOfFrames As Integer
        Dim Seconds As Integer
        Dim Hours, Minutes, Frames As Integer

        ' Format values
        If SMPTE.Length < 8 Then
            ' Fewer than 8 characters cannot hold two digits each for hours, minutes, seconds and
            ' frames.
            Return 0
        End If

        ' Colons are removed so that "01:02:03:04" and "01020304" parse the same way.
        SMPTE = Replace(SMPTE, ":", "")

        ' InStr returns the position of the space, and a nonzero position counts as True, so a
        ' space anywhere rejects the input.
        If InStr(SMPTE, " ") Then
            Return 0
        End If

        If IsNumeric(SMPTE) = False Then
            Return 0
        End If

        ' The fields are cut by fixed position and converted implicitly from string to Integer;
        ' frames are taken from the last two characters.
        Hours = Left(SMPTE, 2)
        Minutes = Mid(SMPTE, 3, 2)
        Seconds = Mid(SMPTE, 5, 2)
        Frames = Right(SMPTE, 2)

        ' Return the number of frames
        Dim Total As Integer

        ' Total whole seconds; for example, "01:02:03:04" gives 3600 + 120 + 3 = 3723.
        Total = Hours * 3600 + _
            Minutes * 60 + _
            Seconds

        If gbDropFrame = False Then

            ' For example, at 25 fps, "01:00:00:10" gives 3600 * 25 + 10 = 90010.
            NumberOfFrames = (Total * gbTCFrameRate) + Frames
            Return NumberOfFrames

        Else
            ' Drop-frame counts at a fixed 30 fps (108000 per hour, 1800 per minute), then removes
            ' 2 frame numbers for each elapsed minute except every tenth. For example, 00:01:00:02
            ' gives 1800 + 2 - 2 = 1800, and 00:10:00:00 gives 18000 - 2 * (10 - 1) = 17982.
            Dim OneMinuteTotal As Int32
            OneMinuteTotal = Minutes + (60 * Hours)
            ' 2 if we have passed and multiple of ten minutes,otherwise 0,10,20,30,40
            NumberOfFrames = (108000 * Hours + _
                1800 * Minutes + _
                30 * Seconds + _
                Frames) - ((2 * (OneMinuteTotal - (OneMinuteTotal \ 10))))
            Return NumberOfFrames

        End If

    End Function

    ''' <summary>
    ''' Turns a frame count into an 8-digit HH MM SS FF string, optionally with colons, or into a
    ''' shorter seconds-and-frames form. It is the reverse of CalculateFrames under the same
    ''' settings.
    ''' </summary>
    Public Function CalculateSMPTE(ByVal TotalFrames As Integer, _
            Optional ByVal Formatted As Boolean = False, _
            Optional ByVal FourDigitsOnly As Boolean = False) As String

        Dim Frames As Integer
        Dim Seconds As Integer
        Dim Minutes As Integer
        Dim Hours As Integer
        Dim szFormatted As String

        szFormatted = ""

        ' The drop-frame adjustment applies only to 30 fps with drop-frame on; every other rate is
        ' split directly.
        If gbTCFrameRate = 30 And gbDropFrame = True Then

            ' Each ten-minute drop-frame block holds 17982 real frames, which matches what
            ' CalculateFrames returns for 00:10:00:00.
            Dim iNum10Minutes As Int32 = (TotalFrames \ (17982))
            Dim NumExtra As Int32 = (TotalFrames Mod (17982))

            ' This adds back the skipped frame numbers: 18 for each full block, plus 2 for each
            ' 1798-frame minute past the first in the block. For example, 1800 becomes 1802, which
            ' displays as 00:01:00:02, and 17982 becomes 18000, which displays as 00:10:00:00.
            TotalFrames = TotalFrames + ((18 * iNum10Minutes) + (2 * ((NumExtra - 2) \ 1798)))

            gbTCFrameRate = 30
        End If
        ' gbTCFrameRate must be nonzero here, or Mod and \ raise DivideByZeroException.
        Frames = (TotalFrames Mod gbTCFrameRate)
        Seconds = (TotalFrames \ gbTCFrameRate) Mod 60
        Minutes = (TotalFrames \ gbTCFrameRate \ 60) Mod 60
        ' Hours wrap at 24; for example, 2160000 frames at 25 fps is 24 hours and displays as hour
        ' 00.
        Hours = (TotalFrames \ gbTCFrameRate \ 60 \ 60) Mod 24

        ' Formatted only chooses the separator; the digits are the same either way.
        If Formatted Then
            szFormatted = ":"
        Else
            szFormatted = ""
        End If

        If (FourDigitsOnly = False) Then
            Return Format(Hours, "00") & szFormatted & _
                Format(Minutes, "00") & szFormatted & _
                Format(Seconds, "00") & szFormatted & _
                Format(Frames, "00")
        End If

        ' Minutes and seconds are folded into one seconds count padded to at least two digits; for
        ' example, 5 minutes 3 seconds and 12 frames gives "303" then "12".
        Return (Format(((Minutes * 60) + Seconds), "00") & szFormatted & _
            Format(Frames, "00"))

    End Function

    ''' <summary>
    ''' Reads a feet-and-frames value such as "10.04" (slashes removed) and formats it as an
    ''' unformatted timecode using 16 frames per foot.
    ''' </summary>
    Public Function FeetToSMPTE(ByVal szFeet As String) As String

        Dim szFeetOnly As String = ""
        Dim szFramesOnly As String = ""

        Dim iDecipointIndex As Integer
        Dim iTotalFrames As Integer

        szFeet = Replace(szFeet, "/", "")

        ' Only the first "." splits feet from frames; with no "." the whole text is treated as
        ' feet with 0 frames.
        iDecipointIndex = InStr(szFeet, ".")

        If (iDecipointIndex > 0) Then
            szFeetOnly = Left(szFeet, iDecipointIndex - 1)
            szFramesOnly = Right(szFeet, Len(szFeet) - iDecipointIndex)
        Else
            szFeetOnly = szFeet
            szFramesOnly = "0"
        End If

        ' Val returns 0 for text that does not start with a number, so malformed parts count as 0.
        ' For example, "10.04" gives 10 * 16 + 4 = 164 frames, which is "00000614" at 25 fps.
        iTotalFrames = Val(szFeetOnly) * 16 + Val(szFramesOnly)

        Return CalculateSMPTE(iTotalFrames)

    End Function

    ''' <summary>
    ''' Maps alignment codes 1, 2 and 3 to 2, 0 and 1; any other value returns the Integer default
    ''' 0.
    ''' </summary>
    Public Function SpotAlignToWinAlign(ByVal align As Integer) As Integer

        Select Case align
            Case 1
                SpotAlignToWinAlign = 2
            Case 2
                SpotAlignToWinAlign = 0
            Case 3
                SpotAlignToWinAlign = 1
        End Select

    End Function

    ''' <summary>
    ''' Reverse of SpotAlignToWinAlign: 2, 0 and 1 map back to 1, 2 and 3, and any other value
    ''' returns 0.
    ''' </summary>
    Public Function WinAlignToSpotAlign(ByVal align As Integer) As Integer

        Select Case align
            Case 2
                WinAlignToSpotAlign = 1
            Case 0
                WinAlignToSpotAlign = 2
            Case 1
                WinAlignToSpotAlign = 3
        End Select

    End Function

    ''' <summary>
    ''' Codes 1 to 4 have names; any other code gives "None", which StringToHAlign reads back as 1.
    ''' </summary>
    Public Function HAlignToString(ByVal iAlign As Integer) As String

        Select Case iAlign
            Case 1
                HAlignToString = "Centre"
            Case 2
                HAlignToString = "Left"
            Case 3
                HAlignToString = "Right"
            Case 4
                HAlignToString = "Centre left"
            Case Else
                HAlignToString = "None"
        End Select

    End Function

    ''' <summary>
    ''' The result type is String, so the numeric codes come back as the text "1" to "4"; an unknown
    ''' name maps to 1, the same as "Centre".
    ''' </summary>
    Public Function StringToHAlign(ByVal sAlign As String) As String

        Select Case sAlign
            Case "Centre"
                StringToHAlign = 1
            Case "Left"
                StringToHAlign = 2
            Case "Right"
                StringToHAlign = 3
            Case "Centre left"
                StringToHAlign = 4
            Case Else
                StringToHAlign = 1
        End Select

    End Function

    ''' <summary>
    ''' 0, 1 and 2 name top, middle and bottom; any other value gives "None".
    ''' </summary>
    Public Function VAlignmentToString(ByVal iAlign As Integer) As String

        Select Case iAlign
            Case 0
                VAlignmentToString = "Top"
            Case 1
                VAlignmentToString = "Middle"
            Case 2
                VAlignmentToString = "Bottom"
            Case Else
                VAlignmentToString = "None"
        End Select

    End Function

    ''' <summary>
    ''' An unknown name, including "None", falls back to 0, so an unknown value does not survive a
    ''' round trip through VAlignmentToString.
    ''' </summary>
    Public Function StringToVAlignment(ByVal szAlign As String) As Integer

        Select Case szAlign
            Case "Top"
                StringToVAlignment = 0
            Case "Middle"
                StringToVAlignment = 1
            Case "Bottom"
                StringToVAlignment = 2
            Case Else
                StringToVAlignment = 0
        End Select

    End Function

    ''' <summary>
    ''' Removes every colon from a cue time; Nothing or text shorter than 8 characters gives "".
    ''' </summary>
    Public Function UnformatCues(ByVal szTime As String) As String

        If szTime Is Nothing Then
            Return ""
        End If

        If szTime.Length < 8 Then
            Return ""
        End If

        szTime = Replace(szTime, ":", "")

        Return szTime

    End Function

    ''' <summary>
    ''' Inserts colons into an 8-digit cue time; Nothing or text shorter than 8 characters gives "".
    ''' </summary>
    Public Function FormatCues(ByVal szTime As String) As String

        Dim szFinalString As String

        If szTime Is Nothing Then
            Return ""
        End If

        If szTime.Length < 8 Then
            Return ""
        End If

        ' For example, "01020304" becomes "01:02:03:04"; the middle fields always come from
        ' positions 3 to 6 and the frames from the last two characters.
        szFinalString = Left(szTime, 2) & ":" & Mid(szTime, 3, 2) & _
            ":" & Mid(szTime, 5, 2) & ":" & Right(szTime, 2)

        Return szFinalString

    End Function

    ''' <summary>
    ''' Multiplies a frame count by a fixed per-frame factor chosen by gbTCFrameRate, then pads the
    ''' result to at least three digits. Rates not listed use the same factor as 25.
    ''' </summary>
    Public Function FramesToMilliseconds(ByVal frames As Int32) As String


        On Error Resume Next

        Select Case gbTCFrameRate
            Case 0
                ' With rate 0, Exit Function leaves the String result at Nothing.
                Exit Function
            Case 24
                Return Format(CInt(frames * 41.708), "000")
            Case 25
                ' For example, 3 frames at 25 gives 120 and returns "120"; 1 frame gives "040".
                Return Format(CInt(frames * 40), "000")
            Case 30
                Return Format(CInt(frames * 33.333), "000")
            Case 60
                Return Format(CInt(frames * 16.683), "000")
            Case Else
                Return Format(CInt(frames * 40), "000")
        End Select

    End Function

    ''' <summary>
    ''' Linear scan that returns True on the first item equal to szItem; an empty list returns
    ''' False.
    ''' </summary>
    Public Function ComboItemExists(ByVal szItem As String, _
            ByVal cbo As ComboBox) As Boolean

        Dim index As Int32

        For index = 0 To cbo.Items.Count - 1
            If cbo.Items(index) = szItem Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Copies, in order, the elements whose Length is greater than emptyThreshold into a new String
    ''' array.
    ''' </summary>
    Public Function RemoveEmptyArrayElements(ByVal arrayIn As Array, _
            Optional ByVal emptyThreshold As Int32 = 0) As Array

        Dim index As Int32
        Dim arrayOut() As String
        Dim arrayOutIndex As Int32

        For index = 0 To arrayIn.Length - 1
            If arrayIn(index).Length > emptyThreshold Then
                ' The output grows by one slot for each element kept. If nothing is kept, arrayOut
                ' is never dimensioned and Nothing is returned.
                ReDim Preserve arrayOut(arrayOutIndex)
                arrayOut(arrayOutIndex) = arrayIn(index)
                arrayOutIndex += 1
            End If
        Next

        Return arrayOut

    End Function

    ''' <summary>
    ''' Splits text on spaces and tabs, treating a run of them as one break; any "|" already in the
    ''' text also splits it.
    ''' </summary>
    Public Function RemoveSpacesAndTabs(ByVal stringIn As String) As Array

        Dim newArray() As String

        stringIn = Replace(stringIn, " ", "|")
        stringIn = Replace(stringIn, vbTab, "|")

        ' For example, "a  b" & vbTab & "c" becomes "a||b|c", splits to {"a","","b","c"}, and the
        ' empty piece is dropped.
        newArray = Split(stringIn, "|")
        newArray = RemoveEmptyArrayElements(newArray, 0)

        Return newArray

    End Function

    ''' <summary>
    ''' Decides whether a one- or two-line string is wrapped in angle-bracket markers; only the
    ''' first vbCrLf is considered.
    ''' </summary>
    Public Function IsAllItalic(ByVal SomeString As String) As Boolean

        Dim szLt, szGt As String
        Dim iLt, iGt As Int32
        Dim iCrLf As Int32

        szLt = "<"
        szGt = ">"

        iLt = InStr(SomeString, szLt)
        iGt = InStr(SomeString, szGt)

        iCrLf = InStr(SomeString, vbCrLf)

        ' Text with neither "<" nor ">" is never italic.
        If (iLt = 0 AndAlso iGt = 0) Then
            Return False
        End If

        ' When a ">" exists, each line must begin with "<" and end with ">".
        If iGt > 0 Then
            If iCrLf = 0 Then
                If Left(SomeString, 1) = szLt And Right(SomeString, 1) = szGt Then
                    Return True
                Else
                    Return False
                End If
            Else
                If Left(SomeString, 1) = szLt And Right(SomeString, 1) = szGt Then
                    ' The characters on either side of the CR LF pair must be ">" and "<". For
                    ' example, "<a>" & vbCrLf & "<b>" gives True, and "<a" & vbCrLf & "<b>" gives
                    ' False.
                    If Mid(SomeString, iCrLf - 1, 1) = szGt And _
                            Mid(SomeString, iCrLf + 2, 1) = szLt Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        Else
            '<blah
            If iCrLf = 0 Then
                ' With no ">" anywhere, an opening "<" at the start of each line is enough.
                If Left(SomeString, 1) = szLt Then
                    Return True
                Else
                    Return False
                End If
            Else
                If Left(SomeString, 1) = szLt And Mid(SomeString, iCrLf + 2, 1) = szLt Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Keeps the first 8 characters as hh:mm:ss, then turns the last 3 characters (milliseconds)
    ''' into frames by dividing by OneFrame, which must be in the same unit. For example,
    ''' "00:00:01,520" with 40 gives "00:00:01:13".
    ''' </summary>
    Public Function SubripMSToFrames(ByVal Cue As String, ByVal OneFrame As Single) As String
        '00:00:01:123'

        SubripMSToFrames = Left(Cue, 8) & ":" & Format(Val(Right(Cue, 3)) / OneFrame, "00")

    End Function

    ''' <summary>
    ''' Builds a file-dialog Filter string of description|pattern pairs; the order of the pairs
    ''' fixes each format's 1-based FilterIndex.
    ''' </summary>
    Public Function GetFileOpenFilterList() As String

        Dim filterList As New System.Text.StringBuilder

        filterList.Append("Spot 5 subtitle file (*.spt)|*.spt|")
        filterList.Append("Screen Subtitling Systems PAC file (*.pac)|*.pac|")
        filterList.Append("EBU STL file (*.ebu)|*.stl|")
        filterList.Append("Scantitling 890 file (*.890)|*.890|")
        filterList.Append("Text file (*.txt)|*.txt|")
        filterList.Append("SubRip text file (*.srt)|*.srt|")
        ' The last pair has no trailing "|", which the Filter format requires.
        filterList.Append("MicroDVD text files (*.sub, *.txt)|*.sub;*.txt")

        Return filterList.ToString

    End Function

    ''' <summary>
    ''' Appends the fixed language names without clearing the control first, so a second call
    ''' duplicates them, then selects Index.
    ''' </summary>
    Public Sub FillLanguageToolStripCombo(ByVal combo As ToolStripComboBox, _
                Optional ByVal Index As Int32 = 0)

        combo.Items.Add("Albanian")
        combo.Items.Add("Arabic (Saudia Arabia)")
        combo.Items.Add("Arabic (Algeria)")
        combo.Items.Add("Arabic (Bahrain)")
        combo.Items.Add("Arabic (Egypt)")
        combo.Items.Add("Arabic (Iraq)")
        combo.Items.Add("Arabic (Jordan)")
        combo.Items.Add("Arabic (Kuwait)")
        combo.Items.Add("Arabic (Lebanon)")
        combo.Items.Add("Arabic (Libya)")
        combo.Items.Add("Arabic (Morocco)")
        combo.Items.Add("Arabic (Oman)")
        combo.Items.Add("Arabic (Qatar)")
        combo.Items.Add("Arabic (Syria)")
        combo.Items.Add("Arabic (Tunisia)")
        combo.Items.Add("Arabic (UAE)")
        combo.Items.Add("Arabic (Yemen)")
        combo.Items.Add("Basque")
        combo.Items.Add("Belarusian")
        combo.Items.Add("Bulgarian")
        combo.Items.Add("Catalan")
        combo.Items.Add("Chinese PRC")
        combo.Items.Add("Chinese Singapore")
        combo.Items.Add("Chinese Taiwan")
        combo.Items.Add("Chinese Hong Kong")
        combo.Items.Add("Chinese Macao")
        combo.Items.Add("Croatian")
        combo.Items.Add("Czech")
        combo.Items.Add("Danish")
        combo.Items.Add("Dutch (Netherlands)")
        combo.Items.Add("Dutch (Belgium)")
        combo.Items.Add("English (SDH)")
        combo.Items.Add("English (Template)")
        combo.Items.Add("English (UK)")
        combo.Items.Add("English (US)")
        combo.Items.Add("Estonian")
        combo.Items.Add("Faroese")
        combo.Items.Add("Farsi")
        combo.Items.Add("Filipino")
        combo.Items.Add("Finnish")
        combo.Items.Add("French")
        combo.Items.Add("French (Belgium)")
        combo.Items.Add("French (Canada)")
        combo.Items.Add("French (Luxembourg")
        combo.Items.Add("French (Switzerland)")
        combo.Items.Add("Frisian (Netherlands)")
        combo.Items.Add("FYRO Macedonian")
        combo.Items.Add("Galician")
        combo.Items.Add("German")
        combo.Items.Add("German (Austria)")
        combo.Items.Add("German (Luxembourg)")
        combo.Items.Add("German (Switzerland)")
        combo.Items.Add("Greek")
        combo.Items.Add("Hebrew")
        combo.Items.Add("Hindi")
        combo.Items.Add("Hungarian")
        combo.Items.Add("Icelandic")
        combo.Items.Add("Indonesian")
        combo.Items.Add("Italian")
        combo.Items.Add("Italian (Switzerland)")
        combo.Items.Add("Japanese")
        combo.Items.Add("Korean")
        combo.Items.Add("Latvian")
        combo.Items.Add("Lithuanian")
        combo.Items.Add("Mongolian")
        combo.Items.Add("Norwegian (Bokmal)")
        combo.Items.Add("Norwegian (Nynorsk)")
        combo.Items.Add("Polish")
        combo.Items.Add("Portuguese (Portugal)")
        combo.Items.Add("Portuguese (Brazil)")
        combo.Items.Add("Romanian")
        combo.Items.Add("Russian")
        combo.Items.Add("Serbian")
        combo.Items.Add("Serbo-Croatian")
        combo.Items.Add("Slovak")
        combo.Items.Add("Slovenian")
        combo.Items.Add("Spanish (Spain)")
        combo.Items.Add("Spanish (Latin America)")
        combo.Items.Add("Swedish")
        combo.Items.Add("Swedish (Finland)")
        combo.Items.Add("Thai")
        combo.Items.Add("Turkish")
        combo.Items.Add("Ukrainian")
        combo.Items.Add("Urdu")
        combo.Items.Add("Uzbec (Cyrillic)")
        combo.Items.Add("Uzbec (Latin)")
        combo.Items.Add("Vietnamese")
        combo.Items.Add("Yiddish")

        ' An Index outside the list raises ArgumentOutOfRangeException.
        combo.SelectedIndex = Index

    End Sub

    ''' <summary>
    ''' Holds the same entries in the same order as FillLanguageToolStripCombo, so an index names
    ''' the same language in either control; edit both lists together.
    ''' </summary>
    Public Sub FillLanguageList(ByVal list As ListBox, _
            Optional ByVal Index As Int32 = 0)

        list.Items.Add("Albanian")
        list.Items.Add("Arabic (Saudia Arabia)")
        list.Items.Add("Arabic (Algeria)")
        list.Items.Add("Arabic (Bahrain)")
        list.Items.Add("Arabic (Egypt)")
        list.Items.Add("Arabic (Iraq)")
        list.Items.Add("Arabic (Jordan)")
        list.Items.Add("Arabic (Kuwait)")
        list.Items.Add("Arabic (Lebanon)")
        list.Items.Add("Arabic (Libya)")
        list.Items.Add("Arabic (Morocco)")
        list.Items.Add("Arabic (Oman)")
        list.Items.Add("Arabic (Qatar)")
        list.Items.Add("Arabic (Syria)")
        list.Items.Add("Arabic (Tunisia)")
        list.Items.Add("Arabic (UAE)")
        list.Items.Add("Arabic (Yemen)")
        list.Items.Add("Basque")
        list.Items.Add("Belarusian")
        list.Items.Add("Bulgarian")
        list.Items.Add("Catalan")
        list.Items.Add("Chinese PRC")
        list.Items.Add("Chinese Singapore")
        list.Items.Add("Chinese Taiwan")
        list.Items.Add("Chinese Hong Kong")
        list.Items.Add("Chinese Macao")
        list.Items.Add("Croatian")
        list.Items.Add("Czech")
        list.Items.Add("Danish")
        list.Items.Add("Dutch (Netherlands)")
        list.Items.Add("Dutch (Belgium)")
        list.Items.Add("English (SDH)")
        list.Items.Add("English (Template)")
        list.Items.Add("English (UK)")
        list.Items.Add("English (US)")
        list.Items.Add("Estonian")
        list.Items.Add("Faroese")
        list.Items.Add("Farsi")
        list.Items.Add("Filipino")
        list.Items.Add("Finnish")
        list.Items.Add("French")
        list.Items.Add("French (Belgium)")
        list.Items.Add("French (Canada)")
        list.Items.Add("French (Luxembourg")
        list.Items.Add("French (Switzerland)")
        list.Items.Add("Frisian (Netherlands)")
        list.Items.Add("FYRO Macedonian")
        list.Items.Add("Galician")
        list.Items.Add("German")
        list.Items.Add("German (Austria)")
        list.Items.Add("German (Luxembourg)")
        list.Items.Add("German (Switzerland)")
        list.Items.Add("Greek")
        list.Items.Add("Hebrew")
        list.Items.Add("Hindi")
        list.Items.Add("Hungarian")
        list.Items.Add("Icelandic")
        list.Items.Add("Indonesian")
        list.Items.Add("Italian")
        list.Items.Add("Italian (Switzerland)")
        list.Items.Add("Japanese")
        list.Items.Add("Korean")
        list.Items.Add("Latvian")
        list.Items.Add("Lithuanian")
        list.Items.Add("Mongolian")
        list.Items.Add("Norwegian (Bokmal)")
        list.Items.Add("Norwegian (Nynorsk)")
        list.Items.Add("Polish")
        list.Items.Add("Portuguese (Portugal)")
        list.Items.Add("Portuguese (Brazil)")
        list.Items.Add("Romanian")
        list.Items.Add("Russian")
        list.Items.Add("Serbian")
        list.Items.Add("Serbo-Croatian")
        list.Items.Add("Slovak")
        list.Items.Add("Slovenian")
        list.Items.Add("Spanish (Spain)")
        list.Items.Add("Spanish (Latin America)")
        list.Items.Add("Swedish")
        list.Items.Add("Swedish (Finland)")
        list.Items.Add("Thai")
        list.Items.Add("Turkish")
        list.Items.Add("Ukrainian")
        list.Items.Add("Urdu")
        list.Items.Add("Uzbec (Cyrillic)")
        list.Items.Add("Uzbec (Latin)")
        list.Items.Add("Vietnamese")
        list.Items.Add("Yiddish")

        list.SelectedIndex = Index

    End Sub

    ''' <summary>
    ''' Selects the first item whose ToString equals entry; with no match, the selection is left
    ''' unchanged.
    ''' </summary>
    Public Sub SetListIndexFromString(ByVal list As ListBox, ByVal entry As String)

        Dim index As Integer

        For index = 0 To list.Items.Count - 1
            If list.Items(index).ToString = entry Then
                list.SelectedIndex = index
                Exit For
            End If
        Next

    End Sub

    Public Sub SetListIndexFromString(ByVal list As ComboBox, ByVal entry As String)

        Dim index As Integer

        For index = 0 To list.Items.Count - 1
            If list.Items(index).ToString = entry Then
                list.SelectedIndex = index
                Exit For
            End If
        Next

    End Sub

    Public Sub SetListIndexFromString(ByVal list As ToolStripComboBox, ByVal entry As String)

        Dim index As Integer

        For index = 0 To list.Items.Count - 1
            If list.Items(index).ToString = entry Then
                list.SelectedIndex = index
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' The position of each entry is what Index and SelectedIndex refer to, so inserting or
    ''' reordering entries changes what callers select.
    ''' </summary>
    Public Sub FillVideoStandardList(ByVal Combo As ComboBox, _
        Optional ByVal Index As Int32 = 0)

        Combo.Items.Add("23.976 fps")
        Combo.Items.Add("24 fps")
        Combo.Items.Add("PAL")
        Combo.Items.Add("NTSC DF")
        Combo.Items.Add("NTSC NDF")
        Combo.Items.Add("59.94 fps")
        Combo.Items.Add("60 fps")

        Combo.SelectedIndex = Index

    End Sub

    ''' <summary>
    ''' Maps 0, 1 and 2 to left, right and centre ContentAlignment values, returned as integers; any
    ''' other value returns 0.
    ''' </summary>
    Public Function labelAlign(ByVal tbAlign As Int32) As Int32

        Select Case tbAlign
            Case 0 : Return ContentAlignment.MiddleLeft
            Case 1 : Return ContentAlignment.MiddleRight
            Case 2 : Return ContentAlignment.MiddleCenter
        End Select

    End Function

    Public Sub SetTextboxHeight(ByVal tb As TextBox, ByVal f As Font, ByVal numberOfLines As Int32)

        ' Adds one pixel per line to the font's line height; for example, height 15 with 3 lines
        ' gives 48.
        tb.Height = CSng(f.GetHeight * numberOfLines + 1 * numberOfLines)

    End Sub

    ''' <summary>
    ''' Reads one line's text by finding its first character, then asking the edit control for the
    ''' length of the line containing that character.
    ''' </summary>
    Public Function GetTextBoxLine(ByVal tb As TextBox, ByVal lineIndex As Int32) As String

        If tb.Text.Length < 1 Then
            Return ""
        End If

        Dim numberOfChars As Int32
        Dim charIndex As Int32

        charIndex = tb.GetFirstCharIndexFromLine(lineIndex)
        ' EM_LINELENGTH counts the line's characters without its line break.
        numberOfChars = SendMessage(tb.Handle, EM_LINELENGTH, charIndex, 0)

        ' Mid is 1-based while the control's character index is 0-based, hence the + 1.
        Return Mid(tb.Text, charIndex + 1, numberOfChars)

    End Function

    Public Function GetTextBoxLine(ByVal tb As RichTextBox, ByVal lineIndex As Int32) As String

        If tb.Text.Length < 1 Then
            Return ""
        End If

        Dim numberOfChars As Int32
        Dim charIndex As Int32

        charIndex = tb.GetFirstCharIndexFromLine(lineIndex)
        numberOfChars = SendMessage(tb.Handle, EM_LINELENGTH, charIndex, 0)

        Return Mid(tb.Text, charIndex + 1, numberOfChars)

    End Function

    ''' <summary>
    ''' Goes through GetTextBoxLine, so empty text gives 0.
    ''' </summary>
    Public Function GetTextBoxLineLength(ByVal tb As TextBox, ByVal lineIndex As Int32) As Int32

        Dim lineContent As String = GetTextBoxLine(tb, lineIndex)

        Return lineContent.Length

    End Function

    Public Function GetTextBoxLineLength(ByVal tb As RichTextBox, ByVal lineIndex As Int32) As Int32

        Dim lineContent As String = GetTextBoxLine(tb, lineIndex)

        Return lineContent.Length

    End Function

    ''' <summary>
    ''' Asks the edit control for its line count; Windows reports 1 for a control with no text.
    ''' </summary>
    Public Function GetTextBoxLineCount(ByVal tb As TextBox) As Int32

        Return SendMessage(tb.Handle, EM_GETLINECOUNT, 0, 0)

    End Function

    Public Function GetTextBoxLineCount(ByVal tb As RichTextBox) As Int32

        Return SendMessage(tb.Handle, EM_GETLINECOUNT, 0, 0)

    End Function

    ''' <summary>
    ''' Returns the 0-based character index where the line starts, or -1 if the line does not exist;
    ''' -1 as lineIndex means the line holding the caret.
    ''' </summary>
    Public Function GetTextBoxFirstCharIndexFromLine(ByVal tb As TextBox, ByVal lineIndex As Int32) As Int32

        Return SendMessage(tb.Handle, EM_LINEINDEX, lineIndex, 0)

    End Function

    Public Function GetTextBoxFirstCharIndexFromLine(ByVal tb As RichTextBox, ByVal lineIndex As Int32) As Int32

        Return SendMessage(tb.Handle, EM_LINEINDEX, lineIndex, 0)

    End Function

    ''' <summary>
    ''' Returns the 0-based line containing charIndex; -1 means the line holding the caret or
    ''' selection.
    ''' </summary>
    Public Function GetTextBoxLineNumberFromCharIndex(ByVal tb As TextBox, ByVal charIndex As Int32) As Int32

        Return SendMessage(tb.Handle, EM_LINEFROMCHAR, charIndex, 0)

    End Function

    Public Function GetTextBoxLineNumberFromCharIndex(ByVal tb As RichTextBox, ByVal charIndex As Int32) As Int32

        Return SendMessage(tb.Handle, EM_LINEFROMCHAR, charIndex, 0)

    End Function

    ''' <summary>
    ''' Counts occurrences of the character whose code is bChar; for example, "a,b,,c" with 44 gives
    ''' 3, and empty text gives 0.
    ''' </summary>
    Public Function GetCharCount(ByVal szText As String, ByVal bChar As Byte) As Int32

        Dim iFoundAt As Int32
        Dim iCount As Int32
        Dim iStartAt As Int32

        iStartAt = 1

        Do
            iFoundAt = InStr(iStartAt, szText, Chr(bChar))
            If iFoundAt = 0 Then
                Exit Do
            End If

            iCount = iCount + 1

            ' Each search restarts one past the last hit, so every occurrence is counted exactly
            ' once.
            iStartAt = iFoundAt + 1

        Loop

        GetCharCount = iCount

    End Function

    ''' <summary>
    ''' Deletes the line holding the caret by selecting it and replacing the selection with "", so
    ''' the change goes through the control's own editing.
    ''' </summary>
    Public Sub DeleteLine(ByVal tb As TextBox)

        Dim NumberOfChars As Int32
        Dim CharIndex As Int32
        Dim lineContent As String

        ' With -1, both messages act on the caret's line; with no selection, EM_LINELENGTH gives
        ' that line's length.
        CharIndex = SendMessage(tb.Handle, EM_LINEINDEX, -1, 0)
        NumberOfChars = SendMessage(tb.Handle, EM_LINELENGTH, -1, 0)
        tb.SelectionStart = CharIndex
        ' The two characters after the line decide whether its CR LF is removed too, so the next
        ' line moves up rather than leaving a blank line.
        lineContent = Mid(tb.Text, tb.SelectionStart + NumberOfChars + 1, 2)
        If lineContent = vbCrLf Then
            tb.SelectionLength = NumberOfChars + 2
        Else
            tb.SelectionLength = NumberOfChars
        End If
        tb.SelectedText = ""

        ' Deleting the last line leaves the previous line's break at the end; for example, "a" &
        ' vbCrLf & "b" with the caret in "b" ends as "a".
        If (Right(tb.Text, 2) = vbCrLf) Then
            tb.Text = Left(tb.Text, Len(tb.Text) - 2)
        End If

    End Sub

    ''' <summary>
    ''' Same steps as the TextBox overload.
    ''' </summary>
    Public Sub DeleteLine(ByVal tb As RichTextBox)

        Dim NumberOfChars As Int32
        Dim CharIndex As Int32
        Dim lineContent As String

        CharIndex = SendMessage(tb.Handle, EM_LINEINDEX, -1, 0)
        NumberOfChars = SendMessage(tb.Handle, EM_LINELENGTH, -1, 0)
        tb.SelectionStart = CharIndex
        lineContent = Mid(tb.Text, tb.SelectionStart + NumberOfChars + 1, 2)
        If lineContent = vbCrLf Then
            tb.SelectionLength = NumberOfChars + 2
        Else
            tb.SelectionLength = NumberOfChars
        End If
        tb.SelectedText = ""

        If (Right(tb.Text, 2) = vbCrLf) Then
            tb.Text = Left(tb.Text, Len(tb.Text) - 2)
        End If

    End Sub

    ''' <summary>
    ''' Deletes from the caret to the end of the word. Only SelectionLength is set here, so the
    ''' deletion starts at the control's current SelectionStart, which must equal CurPos. The scan
    ''' starts with the character at the caret, using a 1-based index of CurPos + 1.
    ''' </summary>
    Public Sub DeleteWord(ByVal tb As TextBox, ByVal CurPos As Int32)

        If (CurPos >= tb.Text.Length) Then
            Exit Sub
        End If

        Dim incr2, incr As Long


        For incr = (CurPos + 1) To Len(tb.Text())

        Select Case Asc(Mid(tb.Text(), incr, 1))

            ' Line feed and the punctuation . , ! ; : ? end the word and are kept. For example, in
            ' "one, two" from 0 the deletion is "one", and from 3 the zero length becomes 1, so
            ' the comma alone is deleted.
            Case 10, 46, 44, 33, 59, 58, 63
                tb.SelectionLength = incr - CurPos - 1
                If (tb.SelectionLength = 0) Then
                    tb.SelectionLength = 1
                End If

                Exit For

            ' The CR and the LF after it are included in the deletion.
            Case 13
                tb.SelectionLength = incr - CurPos + 1
                If (tb.SelectionLength = 0) Then
                    tb.SelectionLength = 1
                End If

                Exit For

            ' The space and any run of spaces after it are deleted with the word. Example: in "one
            ' two" from 0, the deletion is "one ". Spaces that end the text are deleted up to its end.
            Case 32
                For incr2 = 1 To Len(tb.Text())
                    If Mid(tb.Text(), incr + incr2, 1) <> " " Then
                        tb.SelectionLength = incr + incr2 - CurPos - 1
                        GoTo finished
                    End If
                Next
                Exit For

            ' Reaching the last character without a delimiter selects through the end of the text.
            Case Else : If (incr = Len(tb.Text())) Then
                    tb.SelectionLength = incr - CurPos
                    Exit For
                End If


        End Select

        Next

finished:
        tb.SelectedText = ""

    End Sub

    ''' <summary>
    ''' Same steps as the TextBox overload; keep the delimiter cases of both identical.
    ''' </summary>
    Public Sub DeleteWord(ByVal tb As RichTextBox, ByVal CurPos As Int32)

        If (CurPos >= tb.Text.Length) Then
            Exit Sub
        End If

        Dim incr2, incr As Long


        For incr = (CurPos + 1) To Len(tb.Text())

            Select Case Asc(Mid(tb.Text(), incr, 1))

                Case 10, 46, 44, 33, 59, 58, 63
                    tb.SelectionLength = incr - CurPos - 1
                    If (tb.SelectionLength = 0) Then
                        tb.SelectionLength = 1
                    End If

                    Exit For

                Case 13
                    tb.SelectionLength = incr - CurPos + 1
                    If (tb.SelectionLength = 0) Then
                        tb.SelectionLength = 1
                    End If

                    Exit For

                Case 32
                    For incr2 = 1 To Len(tb.Text())
                        If Mid(tb.Text(), incr + incr2, 1) <> " " Then
                            tb.SelectionLength = incr + incr2 - CurPos - 1
                            GoTo finished
                        End If
                    Next
                    Exit For

                Case Else : If (incr = Len(tb.Text())) Then
                        tb.SelectionLength = incr - CurPos
                        Exit For
                    End If


            End Select

        Next

finished:
        tb.SelectedText = ""

    End Sub

End Module
