''' <summary>
''' Reads subtitle files in three binary layouts into the shared m_Subtitle array and turns their
''' text into Unicode. ImportFile dispatches to one of two importers built on SPOTFILEHEADER
''' records, while FileImportEBUFile reads a 1024-byte EBU_FILE_HEADER followed by 128-byte EBU_FILE
''' blocks and passes each text line through ParseEBU. ParseEBU maps bytes through one of the
''' ANSI...ToUnicode tables, chosen by the header's CCT field. Every importer opens the file in
''' Binary mode, reads the header with FileGet, checks the subtitle count against the file length,
''' resizes m_Subtitle and then reads records strictly in sequence, so where each FileGet stops
''' decides what the next one reads. The two SPOTFILEHEADER importers also overwrite gbTCFrameRate,
''' gbDropFrame and FileCharset. CharsetTextToUnicode and UnicodeToCharsetText convert between
''' one-character-per-byte strings and Unicode, using the code pages that CharsetToCodepage assigns
''' to the CHARSET_ constants.
''' </summary>
Module files

    'Spot File Types
    Friend Structure SPOTFILEHEADER
        ''' <summary>
        ''' FileGet fills these fields in declaration order from the start of the file. Both
        ''' importers require HeaderLen to equal Len(SpotHeader), and only FileImportSpotXFile also
        ''' requires VersionNumber 7. FrameRate and DropFrame are copied to gbTCFrameRate and
        ''' gbDropFrame. FileCharSet picks the code page for plain-byte text, and TotalSubtitles
        ''' sets the size of m_Subtitle once it passes the length check.
        ''' </summary>
        Dim HeaderLen As Integer
        Dim VersionNumber As Integer
        Dim FileCharSet As Integer
        Dim FileLanguage As Integer
        Dim FrameRate As Integer
        Dim DropFrame As Boolean
        Dim TotalSubtitles As Integer
        Dim LastEditedTitle As Integer
        ''' <summary>
        ''' Reserved is read as part of the fixed header so that the first subtitle record starts
        ''' right after it; the importers never look at its contents.
        ''' </summary>
        <VBFixedString(128)> Dim Reserved As String
    End Structure

    ''' <summary>
    ''' Fixed part of each record read by FileImportSpotFile. In the file it is followed by
    ''' SubtitleLen text bytes and then CommentsLen comment bytes, which are read one byte at a
    ''' time, so the next record starts right after them. The SpotFile variable of this type also
    ''' supplies Len(SpotFile), the divisor in both importers' count checks: 8 + 8 characters, seven
    ''' Integers and one Double make 52 bytes.
    ''' </summary>
    Public Structure SPOTSUBTITLE
        ''' <summary>
        ''' Eight timecode characters without separators; AddTCSeparators inserts colons between the
        ''' pairs.
        ''' </summary>
        <VBFixedString(8)> Dim InCue As String
        <VBFixedString(8)> Dim OutCue As String
        ''' <summary>
        ''' Align, Row and Outline are copied to m_Subtitle unchanged. Italics becomes a Boolean
        ''' that is True for any non-zero value, and in FileImportSpotFile the value 1 also wraps
        ''' each text line in &lt; and &gt;.
        ''' </summary>
        Dim Align As Integer
        Dim Italics As Integer
        Dim Outline As Integer
        Dim Row As Integer
        Dim XOffset As Integer
        Dim SubtitleLen As Integer
        Dim CommentsLen As Integer
        ''' <summary>
        ''' Copied to m_Subtitle as the Double read from the file, with no conversion.
        ''' </summary>
        Dim Colour As Double
    End Structure


    ''' <summary>
    ''' Record layout read by FileImportSpotXFile. It has the same fixed fields as SPOTSUBTITLE, but
    ''' its text and comment are held in the SubtitleBytes and CommentBytes arrays that FileGet
    ''' fills as part of the record, and the importer decodes both arrays with Encoding.Unicode.
    ''' </summary>
    Public Structure SPOTXSUBTITLE
        <VBFixedString(8)> Dim InCue As String
        <VBFixedString(8)> Dim OutCue As String
        Dim Align As Integer
        Dim Italics As Integer
        Dim Outline As Integer
        Dim Row As Integer
        Dim XOffset As Integer
        Dim SubtitleLen As Integer
        Dim SubtitleBytes() As Byte
        Dim CommentsLen As Integer
        Dim CommentBytes() As Byte
        Dim Colour As Double
    End Structure

    'EBU File Types
    Private Structure EBU_FILE_HEADER
        ''' <summary>
        ''' The field widths add up to 3+8+1+2+2 bytes, six 32-character fields and the rest, 1024
        ''' bytes in all, so one FileGet of this structure leaves the read position at the first
        ''' 128-byte EBU_FILE block. The importer reads only two of these fields: CCT picks the
        ''' ParseEBU character branch, and TNS is the number of subtitles to store. The remaining
        ''' fields are read past.
        ''' </summary>
        <VBFixedString(03)> Dim CPN As String
        <VBFixedString(08)> Dim DFC As String
        Dim DSC As Byte
        ''' <summary>
        ''' Two characters such as "00" or "03". ParseEBU passes them through Int, so "03" selects
        ''' branch 3. A number outside 0 to 4 matches no branch, and then every character above 144
        ''' is dropped.
        ''' </summary>
        <VBFixedString(02)> Dim CCT As String
        <VBFixedString(02)> Dim LC As String
        <VBFixedString(32)> Dim OPT As String
        <VBFixedString(32)> Dim OET As String
        <VBFixedString(32)> Dim TPT As String
        <VBFixedString(32)> Dim TET As String
        <VBFixedString(32)> Dim TN As String
        <VBFixedString(32)> Dim TCD As String
        <VBFixedString(16)> Dim SLR As String
        <VBFixedString(06)> Dim CD As String
        <VBFixedString(06)> Dim RD As String
        <VBFixedString(02)> Dim RN As String
        <VBFixedString(05)> Dim TNB As String
        ''' <summary>
        ''' Five characters that FileImportEBUFile assigns to an Integer by implicit conversion, so
        ''' "00012" gives 12; text that is not a number makes that conversion throw.
        ''' </summary>
        <VBFixedString(05)> Dim TNS As String
        <VBFixedString(03)> Dim TNG As String
        <VBFixedString(02)> Dim MNC As String
        <VBFixedString(02)> Dim MNR As String
        <VBFixedString(01)> Dim TCS As String
        <VBFixedString(08)> Dim TCP As String
        <VBFixedString(08)> Dim TCF As String
        Dim TND As Byte
        Dim DSN As Byte
        <VBFixedString(03)> Dim CO As String
        <VBFixedString(32)> Dim PUB As String
        <VBFixedString(32)> Dim EN As String
        <VBFixedString(32)> Dim ECD As String
        <VBFixedString(75)> Dim SPARE As String
        <VBFixedString(576)> Dim UDA As String
    End Structure

    ''' <summary>
    ''' One 128-byte text block: 1 + 2 + 1 + 1 bytes, eight time bytes, three bytes for Row, Just
    ''' and Com, then 112 Title characters. EBN decides how FileImportEBUFile treats the block, mIn
    ''' and mOut hold &amp;HFF when that time is absent, and Just sets the alignment.
    ''' </summary>
    Private Structure EBU_FILE
        Dim SGN As Byte
        ''' <summary>
        ''' Num is a 16-bit value that FileImportEBUFile appends to its returned text as a decimal
        ''' number, once per stored subtitle.
        ''' </summary>
        Dim Num As Int16
        Dim EBN As Byte
        Dim CS As Byte
        ''' <summary>
        ''' The four In bytes and the four Out bytes are each formatted as two-digit groups joined
        ''' by colons, so 1, 2, 3, 4 becomes "01:02:03:04".
        ''' </summary>
        Dim hIn As Byte
        Dim mIn As Byte
        Dim sIn As Byte
        Dim fIn As Byte
        Dim hOut As Byte
        Dim mOut As Byte
        Dim sOut As Byte
        Dim fOut As Byte
        Dim Row As Byte
        Dim Just As Byte
        Dim Com As Byte
        ''' <summary>
        ''' Raw text of the block. FileImportEBUFile splits it on byte 138, and ParseEBU maps the
        ''' remaining bytes to characters.
        ''' </summary>
        <VBFixedString(112)> Dim Title As String
    End Structure


    ''' <summary>
    ''' Module-level buffers that FileGet fills, overwritten by each import. FileImportSpotXFile
    ''' fills SpotXFile but still uses SpotFile for its size in the count check.
    ''' </summary>
    Dim SpotHeader As SPOTFILEHEADER
    Dim SpotFile As SPOTSUBTITLE
    Dim SpotXFile As SPOTXSUBTITLE

    Public SubNr As Integer
    ''' <summary>
    ''' Holds the result of the latest import. Each importer that passes its checks resizes it to
    ''' the subtitle count and fills one entry per subtitle, so earlier contents are lost.
    ''' </summary>
    Public m_Subtitle() As Subtitle
    ''' <summary>
    ''' Set only by the two importers that read SPOTFILEHEADER, from its DropFrame and FrameRate
    ''' fields; FileImportEBUFile leaves both as they were.
    ''' </summary>
    Public gbDropFrame As Boolean
    Public gbTCFrameRate As Integer

    Public m_SubtitleTimeIn() As String
    Public m_SubtitleTimeOut() As String
    Public m_SubtitleText() As String
    Public m_SubtitleAlignment() As Integer
    Public m_SubtitleRow() As Integer
    Public m_SubtitleItalic() As Integer
    Public m_SubtitleOutline() As Integer
    Public m_SubtitleColour() As Double


    ''' <summary>
    ''' Values stored in the header's FileCharSet field. CharsetToCodepage and CharsetToPACLanguage
    ''' switch on them, and a value missing from this list falls through both switches to the
    ''' function's default result.
    ''' </summary>
    Private Const CHARSET_WESTERN = 0
    Private Const CHARSET_JAPANESE = 128 '0x80
    Private Const CHARSET_KOREAN = 129 '0x81
    Private Const CHARSET_JOHAB = 130 '0x82
    Private Const CHARSET_CHINESE_SIMPLIFIED = 134 '0x86
    Private Const CHARSET_CHINESE_TRADITIONAL = 136 '0x88
    Private Const CHARSET_GREEK = 161 '0xa1
    Private Const CHARSET_TURKISH = 162 '0xa2
    Private Const CHARSET_VIETNAMESE = 163 '0xa3
    Private Const CHARSET_HEBREW = 177 '0xb1
    Private Const CHARSET_ARABIC = 178 '0xb2
    Private Const CHARSET_BALTIC = 186 '0xba
    Private Const CHARSET_CYRILLIC = 204 '0xcc
    Private Const CHARSET_THAI = 222 '0xde
    Private Const CHARSET_CENTRAL_EUROPEAN = 238 '0xee

    ''' <summary>
    ''' Copied from SpotHeader.FileCharSet inside each importer's record loop, so a file with zero
    ''' subtitles leaves the previous value unchanged.
    ''' </summary>
    Public FileCharset As Integer

    ''' <summary>
    ''' A plain data holder with only public fields. Number starts at 0 and Text at an empty string,
    ''' while the other strings start as Nothing and the numbers and flags at zero and False. The
    ''' Serializable attribute lets .NET serialization copy every field of an instance.
    ''' </summary>
    <Serializable()> Public Class clsSubtitleTemplate

        Public Number As Integer = 0
        Public Text As String = ""
        Public Comment As String
        Public TimeIn As String
        Public TimeOut As String
        Public FramesIn As Integer
        Public FramesOut As Integer
        Public HAlign As Integer
        Public VAlign As Integer
        Public ZDepth As Single
        Public Row As Integer
        Public Outline As Integer
        Public AllItalics As Boolean

        Public Reserved As String

        Public pngFileName As String
        Public xPos As Integer
        Public yPos As Integer

        Public Cookie As UInt32

        Public Added As Boolean
        Public Removed As Boolean
        Public Shown As Boolean

        ''' <summary>
        ''' VBFixedString affects only FileGet and FilePut, which treat the field as 11 characters;
        ''' ordinary assignments can store a string of any length.
        ''' </summary>
        <VBFixedString(11)> Public ForcedAlign As String

    End Class

    ''' <summary>
    ''' Returns |row + lines - 12|. Row 10 with 2 lines gives 0 and row 1 with 1 line gives 10.
    ''' Math.Abs makes both sides of that point positive, so row 14 and row 8, each with 1 line,
    ''' both give 3.
    ''' </summary>
    Function GetRowCode(ByVal row As Integer, ByVal lines As Integer) As Integer
        Return Math.Abs(row + lines - 1 - 11)
    End Function

    ''' <summary>
    ''' Index 0 reads the Unicode record layout and index 1 the plain-byte layout. Any other index
    ''' calls neither importer and returns False, the Boolean default.
    ''' </summary>
    Public Function ImportFile(ByVal FileName As String, ByVal index As Integer) As Boolean

        If index = 0 Then
            Return FileImportSpotXFile(FileName)
        ElseIf index = 1 Then
            Return FileImportSpotFile(FileName)
        End If

    End Function

    ''' <summary>
    ''' Reads and checks the header, sizes m_Subtitle, then reads TotalSubtitles SPOTXSUBTITLE
    ''' records in file order and turns each one into one m_Subtitle entry. It returns True on
    ''' success. It returns False when the file cannot be opened, or after a message box when a
    ''' check fails, because Exit Function leaves the Boolean result at its default.
    ''' </summary>
    Public Function FileImportSpotXFile(ByVal FileName As String) As Boolean

        Dim iFile As Integer
        Dim i As Integer
        Dim subtitleText As String
        Dim commentText As String

        'Open file for subtitles

        iFile = FreeFile()
        ' FreeFile only reserves a file number. If FileOpen throws, for example because the file
        ' is missing, the function returns False without a message and with no file left open.
        Try
            FileOpen(iFile, FileName, OpenMode.Binary, OpenAccess.Default)
        Catch ex As Exception
            Return False
        End Try

        'Get header
        FileGet(iFile, SpotHeader)

        ' The first Integer of a matching file stores the header's own size. Comparing it with
        ' Len(SpotHeader) rejects files with a different header layout before the subtitle count
        ' is trusted.
        If SpotHeader.HeaderLen <> Len(SpotHeader) Then
            MsgBox("This is not a valid Spot file")
            FileClose(iFile)
            Exit Function
        End If

        ' Only version 7 is accepted here; FileImportSpotFile has no version check at all.
        If SpotHeader.VersionNumber <> 7 Then
            MsgBox("This is not a valid Spot Unicode file")
            FileClose(iFile)
            Exit Function
        End If

        ' Bounds the count before it sizes the array: it may not exceed the number of 52-byte
        ' SPOTSUBTITLE records that fit after the header. With 520 bytes after the header at most
        ' 10 subtitles pass, and a negative count is rejected as well.
        If SpotHeader.TotalSubtitles < 0 OrElse SpotHeader.TotalSubtitles > (LOF(iFile) - Len(SpotHeader)) \ Len(SpotFile) Then
            MsgBox("This is not a valid Spot Unicode file")
            FileClose(iFile)
            Exit Function
        End If

        ' Copied before any record is read, so these values are already updated even if the record
        ' loop later fails.
        gbTCFrameRate = SpotHeader.FrameRate
        gbDropFrame = SpotHeader.DropFrame


        ' With TotalSubtitles = 0 the second ReDim creates an empty array with upper bound -1. The
        ' loop below then does not run, and the function still returns True.
        ReDim m_Subtitle(0)
        ReDim m_Subtitle(SpotHeader.TotalSubtitles - 1)

        'Read subtitles
        subtitleText = ""
        commentText = ""


        ' Records lie back to back, so each FileGet continues where the previous one stopped; the
        ' loop must read them in file order.
        For i = 0 To SpotHeader.TotalSubtitles - 1

            FileGet(iFile, SpotXFile)


            ' The fixed fields map one to one onto the m_Subtitle entry. Only Italics changes
            ' type, becoming True for any non-zero value.
            m_Subtitle(i).TimeIn = AddTCSeparators(SpotXFile.InCue)
            m_Subtitle(i).TimeOut = AddTCSeparators(SpotXFile.OutCue)
            m_Subtitle(i).Alignment = SpotXFile.Align
            m_Subtitle(i).Row = SpotXFile.Row
            m_Subtitle(i).Italic = SpotXFile.Italics <> 0
            m_Subtitle(i).Outline = SpotXFile.Outline
            m_Subtitle(i).Colour = SpotXFile.Colour


            ' Stored for later use only. The text in this layout is UTF-16, so the charset plays
            ' no part in decoding it below.
            FileCharset = SpotHeader.FileCharSet

            'Convert Unicode bytes into text
            subtitleText = Text.Encoding.Unicode.GetString(SpotXFile.SubtitleBytes)
            ' The bytes were decoded with Encoding.Unicode, which reads two bytes per character in
            ' little-endian order, so no code-page step follows.
            m_Subtitle(i).Text = subtitleText
            subtitleText = ""

            commentText = Text.Encoding.Unicode.GetString(SpotXFile.CommentBytes)
            ' Comments is set only when the decoded comment is non-empty; an empty comment leaves
            ' the field as the freshly sized array entry holds it.
            If commentText.Length > 0 Then m_Subtitle(i).Comments = commentText
            commentText = ""

        Next

        FileClose(iFile)

        ' Assigning through the function name sets the result that is returned when End Function
        ' is reached.
        FileImportSpotXFile = True

    End Function
    ''' <summary>
    ''' Follows the same steps as FileImportSpotXFile without the version check, but the text and
    ''' comment follow each fixed record as raw bytes of the lengths stored in it. Text bytes become
    ''' characters with Chr, get italic markers where the record asks for them, and are then decoded
    ''' again by CharsetTextToUnicode with the header's FileCharSet. Comment bytes become characters
    ''' with Chr only. A failed open or failed check ends the function early with False.
    ''' </summary>
    Function FileImportSpotFile(ByVal FileName As String) As String

        Dim b As Byte
        Dim iFile As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Long
        Dim subtitleText As String
        Dim commentText As String

        'Open file for subtitles

        iFile = FreeFile()
        Try
            FileOpen(iFile, FileName, OpenMode.Binary, OpenAccess.Default)
        Catch ex As Exception
            Return False
        End Try

        'Get header
        FileGet(iFile, SpotHeader)

        ' Same header-size check as the Unicode importer; any VersionNumber is accepted here.
        If SpotHeader.HeaderLen <> Len(SpotHeader) Then
            MsgBox("This is not a valid Spot file")
            FileClose(iFile)
            Return False
        End If

        ' Counts whole fixed records only. The text and comment bytes that follow each record make
        ' the real number that fits smaller, so this is an upper bound rather than an exact count.
        If SpotHeader.TotalSubtitles < 0 OrElse SpotHeader.TotalSubtitles > (LOF(iFile) - Len(SpotHeader)) \ Len(SpotFile) Then
            MsgBox("This is not a valid Spot file")
            FileClose(iFile)
            Return False
        End If

        ' Set before the records are read, so a file that fails later in the loop has already
        ' changed these values.
        gbTCFrameRate = SpotHeader.FrameRate
        gbDropFrame = SpotHeader.DropFrame

        subtitleText = ""
        commentText = ""
        ' Erase drops the old array before ReDim creates a new one of TotalSubtitles entries; a
        ' count of 0 leaves an empty array.
        Erase m_Subtitle
        ReDim m_Subtitle(SpotHeader.TotalSubtitles - 1)

        'Read subtitles
        For i = 0 To SpotHeader.TotalSubtitles - 1

            ' Reads only the 52 fixed bytes; the file position then sits on the first text byte of
            ' this record.
            FileGet(iFile, SpotFile)

            m_Subtitle(i).TimeIn = AddTCSeparators(SpotFile.InCue)
            m_Subtitle(i).TimeOut = AddTCSeparators(SpotFile.OutCue)
            m_Subtitle(i).Alignment = SpotFile.Align
            m_Subtitle(i).Row = SpotFile.Row
            m_Subtitle(i).Italic = SpotFile.Italics <> 0
            m_Subtitle(i).Outline = SpotFile.Outline
            m_Subtitle(i).Colour = SpotFile.Colour

            ' Each byte becomes one character through Chr, so CharsetTextToUnicode receives one
            ' character per file byte. A SubtitleLen of 0 or less reads nothing.
            For j = 1 To SpotFile.SubtitleLen
                FileGet(iFile, b)
                subtitleText = subtitleText & Chr(b)
            Next

            FileCharset = SpotHeader.FileCharSet
            ' Italics is an Integer compared with the string "1", so only the value 1 adds
            ' markers, while any non-zero value already set the Italic flag above. For example,
            ' "Hi" & vbCrLf & "you" becomes "<Hi>" & vbCrLf & "<you>", one marker pair per line.
            If SpotFile.Italics = "1" Then
                subtitleText = "<" & subtitleText & ">"
                subtitleText = Replace(subtitleText, vbCrLf, ">" & vbCrLf & "<")  'handles italics lost at line breaks problem
            End If
            ' Conversion happens after the markers are added, so the markers pass through the same
            ' code-page step as the text.
            subtitleText = CharsetTextToUnicode(subtitleText, SpotHeader.FileCharSet)
            m_Subtitle(i).Text = subtitleText
            subtitleText = ""

            ' The comment bytes come after the text bytes. Reading them here leaves the file
            ' position at the next record's fixed part, which the next FileGet expects.
            For k = 1 To SpotFile.CommentsLen
                FileGet(iFile, b)
                commentText = commentText & Chr(b)
            Next

            ' The comment gets no charset conversion, unlike the text above. An empty comment
            ' leaves Comments as the new array entry holds it.
            If commentText.Length > 0 Then m_Subtitle(i).Comments = commentText
            commentText = ""

        Next

        FileClose(iFile)

        FileImportSpotFile = True

    End Function

    ''' <summary>
    ''' Splits an eight-character timecode into four pairs, so "10203040" becomes "10:20:30:40". Any
    ''' other length, including an empty string, gives an empty string.
    ''' </summary>
    Function AddTCSeparators(ByVal szTime As String) As String

        If szTime.Length <> 8 Then Return ""

        Return Left(szTime, 2) & ":" & Mid(szTime, 3, 2) & ":" & Mid(szTime, 5, 2) & ":" & Right(szTime, 2)

    End Function

    ''' <summary>
    ''' Reads the whole file as one string with the given encoding. StreamReader still switches
    ''' encoding if it finds a byte-order mark at the start, and Using closes the file even though
    ''' Return leaves the block.
    ''' </summary>
    Function FileImportTextFile(ByVal FileName As String, ByVal encoding As System.Text.Encoding) As String

        'Read the entire file
        Using tr As IO.StreamReader = New IO.StreamReader(FileName, encoding)
            Return tr.ReadToEnd()
        End Using

    End Function

    ''' <summary>
    ''' Maps a CHARSET_ value to a language name. Western, Turkish, Baltic and Central European all
    ''' give "Roman", both Korean charsets give "Korean", and an unlisted value falls out of the
    ''' Select and returns Nothing.
    ''' </summary>
    Function CharsetToPACLanguage(ByVal charset As Integer) As String

        Select Case charset
            Case CHARSET_WESTERN
                Return "Roman"
            Case CHARSET_JAPANESE
                Return "Japanese"
            Case CHARSET_KOREAN
                Return "Korean"
            Case CHARSET_JOHAB
                Return "Korean"
            Case CHARSET_CHINESE_SIMPLIFIED
                Return "Chinese (Simplified)"
            Case CHARSET_CHINESE_TRADITIONAL
                Return "Chinese (Traditional)"
            Case CHARSET_GREEK
                Return "Greek"
            Case CHARSET_TURKISH
                Return "Roman"
            Case CHARSET_VIETNAMESE
                Return "Vietnamese"
            Case CHARSET_HEBREW
                Return "Hebrew"
            Case CHARSET_ARABIC
                Return "Arabic"
            Case CHARSET_BALTIC
                Return "Roman"
            Case CHARSET_CYRILLIC
                Return "Cyrillic"
            Case CHARSET_THAI
                Return "Thai"
            Case CHARSET_CENTRAL_EUROPEAN
                Return "Roman"
        End Select


    End Function

    ''' <summary>
    ''' Maps a CHARSET_ value to a code page number for Encoding.GetEncoding; CHARSET_CYRILLIC (204)
    ''' gives 1251. An unlisted value returns 0, the Integer default, which both conversion
    ''' functions then pass on to GetEncoding.
    ''' </summary>
    Function CharsetToCodepage(ByVal charset As Integer) As Integer

        Select Case charset
            Case CHARSET_WESTERN
                Return 1252
            Case CHARSET_JAPANESE
                Return 932
            Case CHARSET_KOREAN
                Return 949
            Case CHARSET_JOHAB
                Return 1361
            Case CHARSET_CHINESE_SIMPLIFIED
                Return 936
            Case CHARSET_CHINESE_TRADITIONAL
                Return 950
            Case CHARSET_GREEK
                Return 1253
            Case CHARSET_TURKISH
                Return 1254
            Case CHARSET_VIETNAMESE
                Return 1258
            Case CHARSET_HEBREW
                Return 1255
            Case CHARSET_ARABIC
                Return 1256
            Case CHARSET_BALTIC
                Return 1257
            Case CHARSET_CYRILLIC
                Return 1251
            Case CHARSET_THAI
                Return 874
            Case CHARSET_CENTRAL_EUROPEAN
                Return 1250
        End Select


    End Function

    ''' <summary>
    ''' Reinterprets a string that holds one character per original byte. Code page 1252 turns the
    ''' characters back into bytes, and those bytes are decoded with the code page of the given
    ''' charset. With CHARSET_GREEK the same bytes are read through 1253, so each byte becomes the
    ''' character 1253 assigns to it instead of the 1252 one.
    ''' </summary>
    Public Function CharsetTextToUnicode(ByVal text As String, ByVal encoding As Integer) As String

        ' VB compares Nothing as an empty string, so both Nothing and "" return "" here.
        If text = Nothing Then Return ""

        If text.Length = 0 Then Return ""

        ' 1252 is the fixed starting point because callers build the input with one character per
        ' byte, and UnicodeToCharsetText produces its output the same way.
        Dim sourceEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CharsetToCodepage(CHARSET_WESTERN))
        Dim targetEnc As System.Text.Encoding

        Dim sourceBytes As Byte() = sourceEnc.GetBytes(text)

        ' The target code page decides how bytes combine. With a double-byte code page such as 932
        ' or 936, two source bytes can become one output character.
        targetEnc = System.Text.Encoding.GetEncoding(CharsetToCodepage(encoding))

        Return targetEnc.GetString(sourceBytes)

    End Function

    ''' <summary>
    ''' Reverses CharsetTextToUnicode. The text is taken as UTF-16 bytes and converted to the
    ''' charset's code page, so each output character carries one byte. Passing text through both
    ''' functions returns it unchanged for characters that code page can hold. Other characters come
    ''' back as whatever that encoding substitutes.
    ''' </summary>
    Public Function UnicodeToCharsetText(ByVal text As String, ByVal encoding As Integer) As String

        If text = Nothing Then Return ""

        If text.Length = 0 Then Return ""

        Dim sourceEnc As System.Text.Encoding = System.Text.Encoding.Unicode

        Dim sourceBytes As Byte() = sourceEnc.GetBytes(text)

        Dim targetEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CharsetToCodepage(encoding))

        ' Encoding.Convert re-encodes the UTF-16 bytes into the target code page in one step; the
        ' result may be shorter or longer than the input.
        Dim targetBytes As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, targetEnc, sourceBytes)
        ' The bytes are read back with code page 1252, the one CharsetTextToUnicode starts from.
        targetEnc = System.Text.Encoding.GetEncoding(CharsetToCodepage(CHARSET_WESTERN))

        Return targetEnc.GetString(targetBytes)

    End Function


    ''' <summary>
    ''' Reads the header once through GetEBUHeader for its CCT field, then opens the file, reads the
    ''' header again to reach the first block, and walks the 128-byte blocks. Each stored subtitle
    ''' fills one m_Subtitle slot with times, alignment and text, and also adds a record to a
    ''' StringBuilder whose text is the return value. A failed open or an out-of-range count returns
    ''' False before m_Subtitle is touched.
    ''' </summary>
    Function FileImportEBUFile(ByVal FileName As String) As String

        Dim EBU As New EBU_FILE
        Dim EBUHeader As New EBU_FILE_HEADER
        Dim iFile As Integer
        Dim i As Integer
        Dim Com As Boolean
        Dim TotalSubs As Integer
        Dim TimeIn As String
        Dim TimeOut As String
        Dim precedingText As String
        Dim fullText As String
        Dim Subtitle As System.Text.StringBuilder
        Dim commentText As String
        Dim Lines(0) As String
        Dim lngLines As Integer
        Dim subLine As String
        Dim x As Integer

        commentText = ""

        Dim EBUCharset As String = ""
        ' This separate read fetches only CCT. GetEBUHeader opens and closes the file itself, so
        ' the FileOpen below starts again at byte 0.
        GetEBUHeader(FileName, EBUCharset)

        iFile = FreeFile()

        Try
            ' Binary mode reads on from where the last FileGet stopped: the 1024-byte header first,
            ' then one whole 128-byte text block with each FileGet of EBU.
            FileOpen(iFile, FileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
        Catch ex As Exception
            Return False
        End Try

        ' FileLen counts every byte including the 1024-byte header. A file with ten blocks (1024 +
        ' 1280 = 2304 bytes) gives 2304 \ 128 = 18 as the upper limit for TNS.
        Dim MaxSubs As Integer = CInt(FileLen(FileName) \ Len(EBU))
        TotalSubs = MaxSubs

        'Read header
        FileGet(iFile, EBUHeader)
        ' The file's own count replaces the MaxSubs value set above and drives the loop from here
        ' on.
        TotalSubs = EBUHeader.TNS

        ' A negative count or one larger than the file can hold closes the file and returns
        ' without resizing m_Subtitle. A count of 0 passes, the ReDim below makes an empty array,
        ' and the loop does not run.
        If TotalSubs < 0 OrElse TotalSubs > MaxSubs Then
            FileClose(iFile)
            Return False
        End If

        ReDim m_Subtitle(TotalSubs - 1)
        ' One StringBuilder collects the text records for all subtitles and becomes the function's
        ' result.
        Subtitle = New Text.StringBuilder

        'Read subtitles
        For i = 0 To TotalSubs - 1
' GoTo NextLoop jumps back here without advancing i, so blocks that only carry text or comments
' are read before the same slot until a block with EBN &HFF completes it. i therefore counts
' completed subtitles, not blocks.
NextLoop:
            ' Each FileGet reads the next 128 bytes into the same EBU variable, replacing the
            ' previous block's fields.
            FileGet(iFile, EBU)

            'Check if this is last block subtitle or continuation
            Select Case EBU.Com
                Case 1
                    Com = True
                Case 0
                    Com = False
            End Select

            ' Only a block with EBN &HFF goes on to the timecode and text handling below, and its
            ' Num is appended to the returned text as a decimal number. Blocks with EBN &HFE or
            ' Com = 1 are parsed but not stored. Any other block has its Title added to
            ' precedingText, which is placed before the text of the block that completes the
            ' subtitle, in the same slot of m_Subtitle.
            If EBU.EBN = &HFF Then
                'This block is an additional subtitle data
                Subtitle.Append(EBU.Num)
            ElseIf EBU.EBN = &HFE Or EBU.Com = 1 Then
                'Comment or Unknown Use block
                commentText = ParseEBU(EBU.Title, EBUCharset)
                GoTo NextLoop
            Else
                'This block is a normal subtitle block
                precedingText = precedingText & EBU.Title
                ' Continuation titles build up in file order, and the completing block's own Title
                ' is added after them when fullText is formed.
                GoTo NextLoop
            End If


            ' An mIn of &HFF marks an absent in-time and gives an empty TimeIn. Otherwise 10, 0,
            ' 5, 12 becomes "10:00:05:12". The out-time below follows the same rule with mOut.
            If EBU.mIn = &HFF Then
                TimeIn = ""
            Else
                TimeIn = Format(EBU.hIn, "00:") & Format(EBU.mIn, "00:") & Format(EBU.sIn, "00:") & Format(EBU.fIn, "00")
            End If

            If EBU.mOut = &HFF Then
                TimeOut = ""
            Else
                TimeOut = Format(EBU.hOut, "00:") & Format(EBU.mOut, "00:") & Format(EBU.sOut, "00:") & Format(EBU.fOut, "00")
            End If

            ' Each text record reads: Num, tab, in-time, tab, out-time, line break, then the text
            ' lines and one blank line. For Num 3 it starts "3", a tab, "00:00:01:00", a tab and
            ' "00:00:03:10".
            Subtitle.Append(vbTab & TimeIn & vbTab)
            Subtitle.AppendLine(TimeOut)

            ' precedingText is Nothing for the first subtitle, and VB string concatenation treats
            ' it as empty, so fullText is then just this block's Title.
            fullText = precedingText & EBU.Title
            'A portion of the subtitle text is embedded in byte 138, parse the text to replace embedded bytes with proper characters
            'We first identify the position of this byte in the subtitle
            fullText = Replace(fullText, Chr(138) & Chr(138), Chr(138))
            ' Just 0 and 1 give Left, 3 gives Right, and 2 or any other value gives CenterCenter.
            Select Case EBU.Just
                Case 0, 1
                    m_Subtitle(i).Alignment = PAL.eAlign.Left
                Case 2
                    m_Subtitle(i).Alignment = PAL.eAlign.CenterCenter
                Case 3
                    m_Subtitle(i).Alignment = PAL.eAlign.Right
                Case Else
                    m_Subtitle(i).Alignment = PAL.eAlign.CenterCenter
            End Select
            ' ParseString fills Lines starting at index 1 and returns the number of pieces.
            ' Doubled 138 bytes were collapsed just above, so each remaining 138 ends exactly one
            ' line, and a Title without 138 gives one piece.
            lngLines = ParseString(Lines, fullText, Chr(138))
            subLine = ""

            For x = 1 To lngLines
                ' Each piece is trimmed of surrounding spaces, mapped by ParseEBU with the CCT
                ' charset, and joined with vbCrLf except after the last piece, so three pieces
                ' give two line breaks.
                subLine += ParseEBU(Trim(Lines(x)), EBUCharset) & IIf(x = lngLines, "", vbCrLf)
            Next

            ' The parsed lines go into the text record after the time line, followed by a blank
            ' separator line.
            Subtitle.AppendLine(subLine)
            Subtitle.AppendLine()

            'Add completed subtitle
            m_Subtitle(i).TimeIn = TimeIn
            m_Subtitle(i).TimeOut = TimeOut
            m_Subtitle(i).Text = subLine


            'reset variables for next loop
            precedingText = ""
            commentText = ""

        Next

        FileClose(iFile)

        ' The return value is the StringBuilder text; the per-subtitle data is left in m_Subtitle
        ' for callers to read.
        FileImportEBUFile = Subtitle.ToString

    End Function

    ''' <summary>
    ''' Opens the file only to read the header, then closes it. subtitleCharset receives the
    ''' two-character CCT field, for example "00". Binary mode reads the whole 1024-byte header.
    ''' </summary>
    Private Sub GetEBUHeader(Filename As String, ByRef subtitleCharset As String)
        Dim EBUHeader As New EBU_FILE_HEADER
        Dim iFile As Integer

        iFile = FreeFile()
        ' There is no Try around this FileOpen, so an open failure raises out of this Sub and out
        ' of FileImportEBUFile before that function's own Try is reached.
        FileOpen(iFile, Filename, OpenMode.Binary)

        FileGet(iFile, EBUHeader)
        FileClose(iFile)
        subtitleCharset = EBUHeader.CCT

    End Sub

    ''' <summary>
    ''' Walks the text one character at a time, keyed on Asc of each character, and builds Res from
    ''' one replacement string per character. Codes above 144 go to the branch chosen by
    ''' Int(subtitleCharset), while 128 to 143 and the control codes have fixed handling. In branch
    ''' 0, codes 193 to 207 other than 201 and 204 are accent prefixes that combine with the next
    ''' letter and consume it. A final step removes one leading line break.
    ''' </summary>
    Function ParseEBU(ByVal subtitleText As String, ByVal subtitleCharset As String) As String

        'Translate EBU character set into readable UNICODE text
        Dim i As Integer
        ' Res grows by one replacement per input character; SubChar holds that replacement and is
        ' emptied after each use.
        Dim Res As String = ""
        Dim Letter As String = ""		'retains current letter from EBU subtitle file
        Dim SubChar As String = ""	'retains translated letter for display
        Dim nextLetter As String

        ' The prefix cases change i inside the loop. VB evaluates the For limit once, and Next
        ' continues from the changed i, which is how a consumed letter is skipped.
        For i = 1 To Len(subtitleText)

            Letter = Mid(subtitleText, i, 1)

            ' Case order matters: every code above 144 goes to the charset branch first, so only
            ' codes up to 144 reach the fixed cases further down.
            Select Case Asc(Letter)


                Case Is > 144 'special character

                    ' A CCT number outside 0 to 4 matches no branch here. SubChar was emptied
                    ' after the previous character, so the character is dropped.
                    Select Case Int(subtitleCharset)

                        'Western Europe
                        Case Is = 0
                            ' Single codes map directly to one character. Any code above 144
                            ' missing from this list, such as 145 to 159, 166 or 168, leaves
                            ' SubChar empty and is dropped.
                            Select Case Letter
                                Case Chr(160) : SubChar = " "
                                Case Chr(161) : SubChar = "¡" '0xa1 
                                Case Chr(162) : SubChar = "¢"  '0xa2 
                                Case Chr(163) : SubChar = "£"  '0xa3 
                                Case Chr(164) : SubChar = "$"  '0xa4 
                                Case Chr(165) : SubChar = "¥"  '0xa5 
                                Case Chr(167) : SubChar = "§"  '0xa7 
                                Case Chr(169) : SubChar = "‘"  '0xa9 
                                Case Chr(170) : SubChar = ChrW(8220)  '0xaa 
                                Case Chr(171) : SubChar = "«"  '0xab 
                                Case Chr(172) : SubChar = ""
                                Case Chr(173) : SubChar = ""
                                Case Chr(174) : SubChar = ""
                                Case Chr(175) : SubChar = ""

                                Case Chr(176) : SubChar = "°" '0xb0 
                                Case Chr(177) : SubChar = "±"  '0xb1 
                                Case Chr(178) : SubChar = "²"  '0xb2 
                                Case Chr(179) : SubChar = "³"  '0xb3 
                                Case Chr(180) : SubChar = "×"  '0xb4 
                                Case Chr(181) : SubChar = "µ"  '0xb5 
                                Case Chr(182) : SubChar = "¶"  '0xb6 
                                Case Chr(183) : SubChar = "•"  '0xb7 
                                Case Chr(184) : SubChar = "÷"  '0xb8 
                                Case Chr(185) : SubChar = "’"  '0xb9 
                                Case Chr(186) : SubChar = ChrW(8221)  '0xba 
                                Case Chr(187) : SubChar = "»"  '0xbb 
                                Case Chr(188) : SubChar = "¼"  '0xbc 
                                Case Chr(189) : SubChar = "½"  '0xbd 
                                Case Chr(190) : SubChar = "¾"  '0xbe 
                                Case Chr(191) : SubChar = "¿"  '0xbf 
                                Case Chr(208) : SubChar = "—"  '0xd0 
                                Case Chr(209) : SubChar = "¹"  '0xd1 
                                Case Chr(210) : SubChar = "®"  '0xd2 
                                Case Chr(211) : SubChar = "©"  '0xd3 
                                Case Chr(212) : SubChar = "™"  '0xd4 
                                Case Chr(213) : SubChar = "♪"  '0xd5 
                                Case Chr(214) : SubChar = "¬"  '0xd6 
                                Case Chr(215) : SubChar = "¦"  '0xd7 

                                Case Chr(224) : SubChar = "Ω" '0xe0 
                                Case Chr(225) : SubChar = "Æ"  '0xe1 
                                Case Chr(226) : SubChar = "Ð"  '0xe2 
                                Case Chr(227) : SubChar = "ạ"  '0xe3 
                                Case Chr(228) : SubChar = "Ħ"  '0xe4 

                                Case Chr(230) : SubChar = "Ĳ"  '0xe6 
                                Case Chr(231) : SubChar = "Ŀ"  '0xe7 
                                Case Chr(232) : SubChar = "Ł"  '0xe8 
                                Case Chr(233) : SubChar = "Ø"  '0xe9 
                                Case Chr(234) : SubChar = "Œ"  '0xea 
                                Case Chr(235) : SubChar = "ọ"  '0xeb 
                                Case Chr(236) : SubChar = "Þ"  '0xec 
                                Case Chr(237) : SubChar = "Ŧ"  '0xed 
                                Case Chr(238) : SubChar = "Ņ"  '0xee 
                                Case Chr(239) : SubChar = "ŉ"  '0xef 

                                Case Chr(240) : SubChar = "ĸ" '0xf0 
                                Case Chr(241) : SubChar = "æ"  '0xf1 
                                Case Chr(242) : SubChar = "đ"  '0xf2 
                                Case Chr(243) : SubChar = "ð"  '0xf3 
                                Case Chr(244) : SubChar = "ħ"  '0xf4 
                                Case Chr(245) : SubChar = ""  '0xf5 
                                Case Chr(246) : SubChar = "ĳ"  '0xf6 
                                Case Chr(247) : SubChar = "ŀ"  '0xf7 
                                Case Chr(248) : SubChar = "ł"  '0xf8 
                                Case Chr(249) : SubChar = "ø"  '0xf9 
                                Case Chr(250) : SubChar = "œ"  '0xfa 
                                Case Chr(251) : SubChar = "ß"  '0xfb 
                                Case Chr(252) : SubChar = "þ"  '0xfc 
                                Case Chr(253) : SubChar = "ŧ"  '0xfd 
                                Case Chr(254) : SubChar = "ŋ"  '0xfe 


                                ' Accent prefix. When the next letter matches, one accented
                                ' character is produced and i + 1 skips that letter. With no
                                ' match, i - 1 and then i + 1 cancel out, so the accent is output
                                ' alone and the next character is processed normally. At the end
                                ' of the text Mid returns "", which takes the no-match path. For
                                ' example, 193 then "e" gives "è", and 193 then "x" gives "`"
                                ' followed by "x".
                                Case Chr(193)  '`
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "à"
                                        Case "e" : SubChar = "è"
                                        Case "i" : SubChar = "ì"
                                        Case "o" : SubChar = "ò"
                                        Case "u" : SubChar = "ù"
                                        Case "A" : SubChar = "À"
                                        Case "E" : SubChar = "È"
                                        Case "I" : SubChar = "Ì"
                                        Case "O" : SubChar = "Ò"
                                        Case "U" : SubChar = "Ù"
                                        Case Else : SubChar = "`" 'nothing follows --> display "`" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(194)  '´
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "á"
                                        Case "e" : SubChar = "é"
                                        Case "i" : SubChar = "í"
                                        Case "o" : SubChar = "ó"
                                        Case "u" : SubChar = "ú"
                                        Case "c" : SubChar = "ć"
                                        Case "l" : SubChar = "ĺ"
                                        Case "n" : SubChar = "ń"
                                        Case "r" : SubChar = "ŕ"
                                        Case "s" : SubChar = "ś"
                                        Case "y" : SubChar = "ý"
                                        Case "z" : SubChar = "ź"

                                        Case "A" : SubChar = "Á"
                                        Case "E" : SubChar = "É"
                                        Case "I" : SubChar = "Í"
                                        Case "O" : SubChar = "Ó"
                                        Case "U" : SubChar = "Ú"
                                        Case "C" : SubChar = "Ć"
                                        Case "L" : SubChar = "Ĺ"
                                        Case "N" : SubChar = "Ń"
                                        Case "R" : SubChar = "Ŕ"
                                        Case "S" : SubChar = "Ś"
                                        Case "Y" : SubChar = "Ý"
                                        Case "Z" : SubChar = "Ź"
                                        Case Else : SubChar = "´" 'nothing follows --> display "´" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(195)  'ˆ
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "â"
                                        Case "e" : SubChar = "ê"
                                        Case "i" : SubChar = "î"
                                        Case "o" : SubChar = "ô"
                                        Case "u" : SubChar = "û"

                                        Case "A" : SubChar = "Â"
                                        Case "E" : SubChar = "Ê"
                                        Case "I" : SubChar = "Î"
                                        Case "O" : SubChar = "Ô"
                                        Case "U" : SubChar = "Û"
                                        Case Else : SubChar = "ˆ" 'nothing follows --> display "ˆ" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1
                                Case Chr(196)  '~
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "ã"
                                        Case "o" : SubChar = "õ"
                                        Case "n" : SubChar = "ñ"
                                        Case "A" : SubChar = "Ã"
                                        Case "O" : SubChar = "Õ"
                                        Case "N" : SubChar = "Ñ"
                                        Case Else : SubChar = "~" 'nothing follows --> display "~" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(197)  '¯
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "A" : SubChar = "Ā"
                                        Case "E" : SubChar = "Ē"
                                        Case "I" : SubChar = "Ī"
                                        Case "O" : SubChar = "Ō"
                                        Case "U" : SubChar = "Ū"

                                        Case "a" : SubChar = "ā"
                                        Case "e" : SubChar = "ē"
                                        Case "i" : SubChar = "ī"
                                        Case "o" : SubChar = "ō"
                                        Case "u" : SubChar = "ū"
                                        Case Else : SubChar = "¯" 'nothing follows --> display "¯" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(198)  '˘
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "ă"
                                        Case "A" : SubChar = "Ă"
                                        Case "E" : SubChar = "Ĕ"
                                        Case "e" : SubChar = "ĕ"
                                        Case "G" : SubChar = "Ğ"
                                        Case "g" : SubChar = "ğ"
                                        Case "I" : SubChar = "Ĭ"
                                        Case "i" : SubChar = "ĭ"
                                        Case "O" : SubChar = "Ŏ"
                                        Case "o" : SubChar = "ŏ"
                                        Case "U" : SubChar = "Ŭ"
                                        Case "u" : SubChar = "ŭ"
                                        Case Else : SubChar = "˘" 'nothing follows --> display "˘" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(199)  '˙
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "E" : SubChar = "Ė"
                                        Case "e" : SubChar = "ė"
                                        Case "C" : SubChar = "Ċ"
                                        Case "c" : SubChar = "ċ"
                                        Case "G" : SubChar = "Ġ"
                                        Case "g" : SubChar = "ġ"
                                        Case "I" : SubChar = "İ"
                                        Case "i" : SubChar = "ı"
                                        Case "z" : SubChar = "ż"
                                        Case "Z" : SubChar = "Ż"
                                        Case Else : SubChar = "˙" 'nothing follows --> display "˙" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(200)  '¨
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "ä"
                                        Case "e" : SubChar = "ë"
                                        Case "i" : SubChar = "ï"
                                        Case "o" : SubChar = "ö"
                                        Case "u" : SubChar = "ü"
                                        Case "y" : SubChar = "ÿ"

                                        Case "A" : SubChar = "Ä"
                                        Case "E" : SubChar = "Ë"
                                        Case "I" : SubChar = "Ï"
                                        Case "O" : SubChar = "Ö"
                                        Case "U" : SubChar = "Ü"
                                        Case "Y" : SubChar = "Ÿ"
                                        Case Else
                                            SubChar = Chr(168) 'nothing follows --> display "¨" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(202)  'o
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "a" : SubChar = "å"
                                        Case "A" : SubChar = "Å"
                                        Case "u" : SubChar = "ů"
                                        Case "U" : SubChar = "Ů"
                                        Case Else : SubChar = "˚" 'nothing follows --> display "˚" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(203)  '¸
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "c" : SubChar = "ç"
                                        Case "C" : SubChar = "Ç"
                                        Case "s" : SubChar = "ş"
                                        Case "S" : SubChar = "Ş"
                                        Case "t" : SubChar = "ţ"
                                        Case "T" : SubChar = "Ţ"
                                        Case "R" : SubChar = "Ŗ"
                                        Case "r" : SubChar = "ŗ"
                                        Case "G" : SubChar = "Ģ"
                                        Case "g" : SubChar = "ģ"
                                        Case "K" : SubChar = "Ķ"
                                        Case "k" : SubChar = "ķ"
                                        Case "L" : SubChar = "Ļ"
                                        Case "l" : SubChar = "ļ"
                                        Case "N" : SubChar = "Ņ"
                                        Case "n" : SubChar = "ņ"
                                        Case Else : SubChar = "¸" 'nothing follows --> display "¸" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1
                                ' 204 is a plain single character here, not a prefix, although it
                                ' sits among the prefix codes.
                                Case Chr(204) : SubChar = "_" '0xcc 

                                Case Chr(205)  '˝
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "o" : SubChar = "ő"
                                        Case "O" : SubChar = "Ő"
                                        Case "u" : SubChar = "ű"
                                        Case "U" : SubChar = "Ű"
                                        Case Else : SubChar = "˝" 'nothing follows --> display "˝" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(206)  '˛
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "A" : SubChar = "Ą"
                                        Case "a" : SubChar = "ą"
                                        Case "E" : SubChar = "Ę"
                                        Case "e" : SubChar = "ę"
                                        Case "I" : SubChar = "Į"
                                        Case "i" : SubChar = "į"
                                        Case "U" : SubChar = "Ų"
                                        Case "u" : SubChar = "ų"
                                        Case Else : SubChar = "˛" 'nothing follows --> display "˛" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                                Case Chr(207)  'ˇ
                                    Select Case Mid(subtitleText, i + 1, 1)
                                        Case "c" : SubChar = "č"
                                        Case "C" : SubChar = "Č"
                                        Case "d" : SubChar = "ď"
                                        Case "D" : SubChar = "Ď"
                                        Case "e" : SubChar = "ě"
                                        Case "E" : SubChar = "Ě"
                                        Case "l" : SubChar = "ľ"
                                        Case "L" : SubChar = "Ľ"
                                        Case "n" : SubChar = "ň"
                                        Case "N" : SubChar = "Ň"
                                        Case "r" : SubChar = "ř"
                                        Case "R" : SubChar = "Ř"
                                        Case "s" : SubChar = "š"
                                        Case "S" : SubChar = "Š"
                                        Case "t" : SubChar = "ť"
                                        Case "T" : SubChar = "Ť"
                                        Case "z" : SubChar = "ž"
                                        Case "Z" : SubChar = "Ž"

                                        Case Else : SubChar = "ˇ" 'nothing follows --> display "ˇ" by itself
                                            i = i - 1
                                    End Select
                                    i = i + 1

                            End Select  'end special character switch for western European

                            'Greek language
                        Case Is = 3
                            ' Most codes go through ANSIGreekToUnicode with their own value in
                            ' Case Else. The listed ones are looked up under a different value
                            ' first; for example 161 is looked up as 145 and gives 8216.
                            Select Case Letter

                                Case Chr(160) : SubChar = " "
                                Case Chr(181) : SubChar = ChrW(ANSIGreekToUnicode(161)) '0xb5 
                                Case Chr(182) : SubChar = ChrW(ANSIGreekToUnicode(162)) '0xb6
                                Case Chr(161) : SubChar = ChrW(ANSIGreekToUnicode(145))
                                Case Chr(162) : SubChar = ChrW(ANSIGreekToUnicode(146))
                                Case Chr(163) : SubChar = ChrW(ANSIGreekToUnicode(163))
                                Case Chr(166) : SubChar = ChrW(ANSIGreekToUnicode(166))


                                ' Chr(180) combines with the next character into one table
                                ' character. i + 1 consumes the next character whether it matched
                                ' or not, so an unlisted follower leaves SubChar empty and both
                                ' characters are dropped. For example, 180 then 193 gives
                                ' ChrW(ANSIGreekToUnicode(162)), which is ChrW(902).
                                Case "'", Chr(180)
                                    nextLetter = Mid(subtitleText, i + 1, 1)
                                    Select Case Asc(nextLetter)
                                        Case 193 : SubChar = ChrW(ANSIGreekToUnicode(162))
                                        Case 197 : SubChar = ChrW(ANSIGreekToUnicode(184))
                                        Case 199 : SubChar = ChrW(ANSIGreekToUnicode(185))
                                        Case 201 : SubChar = ChrW(ANSIGreekToUnicode(186))
                                        Case 207 : SubChar = ChrW(ANSIGreekToUnicode(188))
                                        Case 213 : SubChar = ChrW(ANSIGreekToUnicode(190))
                                        Case 217 : SubChar = ChrW(ANSIGreekToUnicode(191))
                                        Case 220 : SubChar = ChrW(ANSIGreekToUnicode(220))
                                        Case 221 : SubChar = ChrW(ANSIGreekToUnicode(221))
                                        Case 222 : SubChar = ChrW(ANSIGreekToUnicode(222))
                                        Case 223 : SubChar = ChrW(ANSIGreekToUnicode(223))
                                        Case 252 : SubChar = ChrW(ANSIGreekToUnicode(252))
                                        Case 253 : SubChar = ChrW(ANSIGreekToUnicode(253))
                                        Case 254 : SubChar = ChrW(ANSIGreekToUnicode(254))

                                    End Select
                                    i = i + 1

                                ' 168 works the same way as the prefix above, and both codes of
                                ' each listed pair give the same result; for example 168 then 201
                                ' or 218 both give ChrW(938).
                                Case Chr(168) 'diaeresis, umlaut
                                    nextLetter = Mid(subtitleText, i + 1, 1)
                                    Select Case Asc(nextLetter)
                                        Case 201, 218 : SubChar = ChrW(ANSIGreekToUnicode(218)) 'Bytes D9 + DA
                                        Case 233, 250 : SubChar = ChrW(ANSIGreekToUnicode(250)) 'ϊ  Bytes E9 + FA
                                        Case 213, 219 : SubChar = ChrW(ANSIGreekToUnicode(219)) 'Ϋ  Bytes D5 + DB
                                        Case 245, 251 : SubChar = ChrW(ANSIGreekToUnicode(251)) 'ϋ  Bytes F5 + FB

                                    End Select
                                    i = i + 1


                                Case Chr(181) : nextLetter = Mid(subtitleText, i + 1, 1)
                                    Select Case Asc(nextLetter)
                                        Case 192, 233 : SubChar = ChrW(ANSIGreekToUnicode(192))
                                        Case 224, 245 : SubChar = ChrW(ANSIGreekToUnicode(224))
                                    End Select
                                    i = i + 1
                                Case Else : SubChar = ChrW(ANSIGreekToUnicode(Asc(Letter)))
                            End Select

                            'Arabic
                        Case Is = 2
                            ' Codes from 215 upward are shifted before lookup: 215 is looked up as
                            ' 216 and gives 1591, and 224 is looked up as 220 and gives 1600.
                            ' Unlisted codes use their own value.
                            Select Case Letter
                                Case Chr(164) : SubChar = ChrW(ANSIArabicToUnicode(164))
                                Case Chr(172) : SubChar = ChrW(ANSIArabicToUnicode(161))
                                Case Chr(187) : SubChar = ChrW(ANSIArabicToUnicode(186))
                                Case Chr(191) : SubChar = ChrW(ANSIArabicToUnicode(191))

                                Case Chr(193) : SubChar = ChrW(ANSIArabicToUnicode(193))
                                Case Chr(194) : SubChar = ChrW(ANSIArabicToUnicode(194))
                                Case Chr(195) : SubChar = ChrW(ANSIArabicToUnicode(195))
                                Case Chr(196) : SubChar = ChrW(ANSIArabicToUnicode(196))
                                Case Chr(197) : SubChar = ChrW(ANSIArabicToUnicode(197))
                                Case Chr(198) : SubChar = ChrW(ANSIArabicToUnicode(198))
                                Case Chr(199) : SubChar = ChrW(ANSIArabicToUnicode(199))
                                Case Chr(200) : SubChar = ChrW(ANSIArabicToUnicode(200))
                                Case Chr(201) : SubChar = ChrW(ANSIArabicToUnicode(201))
                                Case Chr(202) : SubChar = ChrW(ANSIArabicToUnicode(202))
                                Case Chr(203) : SubChar = ChrW(ANSIArabicToUnicode(203))
                                Case Chr(204) : SubChar = ChrW(ANSIArabicToUnicode(204))
                                Case Chr(205) : SubChar = ChrW(ANSIArabicToUnicode(205))
                                Case Chr(206) : SubChar = ChrW(ANSIArabicToUnicode(206))
                                Case Chr(207) : SubChar = ChrW(ANSIArabicToUnicode(207))
                                Case Chr(208) : SubChar = ChrW(ANSIArabicToUnicode(208))
                                Case Chr(209) : SubChar = ChrW(ANSIArabicToUnicode(209))
                                Case Chr(210) : SubChar = ChrW(ANSIArabicToUnicode(210))
                                Case Chr(211) : SubChar = ChrW(ANSIArabicToUnicode(211))
                                Case Chr(212) : SubChar = ChrW(ANSIArabicToUnicode(212))
                                Case Chr(213) : SubChar = ChrW(ANSIArabicToUnicode(213))
                                Case Chr(214) : SubChar = ChrW(ANSIArabicToUnicode(214))
                                Case Chr(215) : SubChar = ChrW(ANSIArabicToUnicode(216))
                                Case Chr(216) : SubChar = ChrW(ANSIArabicToUnicode(217))
                                Case Chr(217) : SubChar = ChrW(ANSIArabicToUnicode(218))
                                Case Chr(218) : SubChar = ChrW(ANSIArabicToUnicode(219))
                                Case Chr(224) : SubChar = ChrW(ANSIArabicToUnicode(220))
                                Case Chr(225) : SubChar = ChrW(ANSIArabicToUnicode(221))
                                Case Chr(226) : SubChar = ChrW(ANSIArabicToUnicode(222))
                                Case Chr(227) : SubChar = ChrW(ANSIArabicToUnicode(223))
                                Case Chr(228) : SubChar = ChrW(ANSIArabicToUnicode(225))
                                Case Chr(229) : SubChar = ChrW(ANSIArabicToUnicode(227))
                                Case Chr(230) : SubChar = ChrW(ANSIArabicToUnicode(228))
                                Case Chr(231) : SubChar = ChrW(ANSIArabicToUnicode(229))
                                Case Chr(232) : SubChar = ChrW(ANSIArabicToUnicode(230))
                                Case Chr(233) : SubChar = ChrW(ANSIArabicToUnicode(236))
                                Case Chr(234) : SubChar = ChrW(ANSIArabicToUnicode(237))
                                Case Chr(235) : SubChar = ChrW(ANSIArabicToUnicode(240))
                                Case Chr(237) : SubChar = ChrW(ANSIArabicToUnicode(242))
                                Case Chr(238) : SubChar = ChrW(ANSIArabicToUnicode(243))
                                Case Chr(239) : SubChar = ChrW(ANSIArabicToUnicode(245))
                                Case Chr(241) : SubChar = ChrW(ANSIArabicToUnicode(248))
                                Case Chr(242) : SubChar = ChrW(ANSIArabicToUnicode(250))

                                Case Else : SubChar = ChrW(ANSIArabicToUnicode(Asc(Letter)))
                            End Select

                            'Hebrew
                        Case Is = 4
                            ' 185 takes the first matching Case, which looks it up as 146 and
                            ' gives 8217. 223 is dropped, and codes not taken by an earlier Case
                            ' go through ANSIHebrewToUnicode with their own value.
                            Select Case Letter
                                Case Chr(160) : SubChar = " "
                                Case Chr(162) : SubChar = ChrW(ANSIHebrewToUnicode(162))
                                Case Chr(163) : SubChar = ChrW(ANSIHebrewToUnicode(163))
                                Case Chr(164) : SubChar = ChrW(ANSIHebrewToUnicode(164))
                                Case Chr(165) : SubChar = ChrW(ANSIHebrewToUnicode(165))
                                Case Chr(166) : SubChar = ChrW(ANSIHebrewToUnicode(166))
                                Case Chr(167) : SubChar = ChrW(ANSIHebrewToUnicode(167))
                                Case Chr(168) : SubChar = ChrW(ANSIHebrewToUnicode(168))
                                Case Chr(169) : SubChar = ChrW(ANSIHebrewToUnicode(169))
                                Case Chr(185) : SubChar = ChrW(ANSIHebrewToUnicode(146))
                                Case Chr(170) : SubChar = ChrW(ANSIHebrewToUnicode(170))
                                Case Chr(171) : SubChar = ChrW(ANSIHebrewToUnicode(171))
                                Case Chr(172) : SubChar = ChrW(ANSIHebrewToUnicode(172))
                                Case Chr(174) : SubChar = ChrW(ANSIHebrewToUnicode(174))
                                Case Chr(175) : SubChar = ChrW(ANSIHebrewToUnicode(175))
                                Case Chr(176) : SubChar = ChrW(ANSIHebrewToUnicode(176))
                                Case Chr(177) : SubChar = ChrW(ANSIHebrewToUnicode(177))
                                Case Chr(178) : SubChar = ChrW(ANSIHebrewToUnicode(178))
                                Case Chr(179) : SubChar = ChrW(ANSIHebrewToUnicode(179))
                                Case Chr(180) : SubChar = ChrW(ANSIHebrewToUnicode(180))
                                Case Chr(181) : SubChar = ChrW(ANSIHebrewToUnicode(181))
                                Case Chr(182) : SubChar = ChrW(ANSIHebrewToUnicode(182))
                                Case Chr(183) : SubChar = ChrW(ANSIHebrewToUnicode(183))
                                Case Chr(184) : SubChar = ChrW(ANSIHebrewToUnicode(184))
                                Case Chr(185) : SubChar = ChrW(ANSIHebrewToUnicode(185))
                                Case Chr(186) : SubChar = ChrW(ANSIHebrewToUnicode(186))
                                Case Chr(187) : SubChar = ChrW(ANSIHebrewToUnicode(187))
                                Case Chr(188) : SubChar = ChrW(ANSIHebrewToUnicode(188))
                                Case Chr(189) : SubChar = ChrW(ANSIHebrewToUnicode(189))
                                Case Chr(190) : SubChar = ChrW(ANSIHebrewToUnicode(190))
                                Case Chr(191) : SubChar = ChrW(ANSIHebrewToUnicode(191))
                                Case Chr(223) : SubChar = ""
                                Case ChrW(ANSIHebrewToUnicode(224)) : SubChar = Chr(224)
                                Case ChrW(ANSIHebrewToUnicode(225)) : SubChar = Chr(225)
                                Case ChrW(ANSIHebrewToUnicode(226)) : SubChar = Chr(226)
                                Case ChrW(ANSIHebrewToUnicode(227)) : SubChar = Chr(227)
                                Case ChrW(ANSIHebrewToUnicode(228)) : SubChar = Chr(228)
                                Case ChrW(ANSIHebrewToUnicode(229)) : SubChar = Chr(229)
                                Case ChrW(ANSIHebrewToUnicode(230)) : SubChar = Chr(230)
                                Case ChrW(ANSIHebrewToUnicode(231)) : SubChar = Chr(231)
                                Case ChrW(ANSIHebrewToUnicode(232)) : SubChar = Chr(232)
                                Case ChrW(ANSIHebrewToUnicode(233)) : SubChar = Chr(233)
                                Case ChrW(ANSIHebrewToUnicode(234)) : SubChar = Chr(234)
                                Case ChrW(ANSIHebrewToUnicode(235)) : SubChar = Chr(235)
                                Case ChrW(ANSIHebrewToUnicode(236)) : SubChar = Chr(236)
                                Case ChrW(ANSIHebrewToUnicode(237)) : SubChar = Chr(237)
                                Case ChrW(ANSIHebrewToUnicode(238)) : SubChar = Chr(238)
                                Case ChrW(ANSIHebrewToUnicode(239)) : SubChar = Chr(239)
                                Case ChrW(ANSIHebrewToUnicode(240)) : SubChar = Chr(240)
                                Case ChrW(ANSIHebrewToUnicode(241)) : SubChar = Chr(241)
                                Case ChrW(ANSIHebrewToUnicode(242)) : SubChar = Chr(242)
                                Case ChrW(ANSIHebrewToUnicode(243)) : SubChar = Chr(243)
                                Case ChrW(ANSIHebrewToUnicode(244)) : SubChar = Chr(244)
                                Case ChrW(ANSIHebrewToUnicode(245)) : SubChar = Chr(245)
                                Case ChrW(ANSIHebrewToUnicode(246)) : SubChar = Chr(246)
                                Case ChrW(ANSIHebrewToUnicode(247)) : SubChar = Chr(247)
                                Case ChrW(ANSIHebrewToUnicode(248)) : SubChar = Chr(248)
                                Case ChrW(ANSIHebrewToUnicode(249)) : SubChar = Chr(249)
                                Case ChrW(ANSIHebrewToUnicode(250)) : SubChar = Chr(250)
                                Case Else : SubChar = ChrW(ANSIHebrewToUnicode(Asc(Letter)))
                            End Select

                            'Cyrillic
                        Case Is = 1
                            Console.WriteLine(AscW(Letter))
                            ' Each code is looked up under a different ANSICyrillicToUnicode
                            ' input; for example 176 is looked up as 192 and gives 1040, and 208
                            ' as 224 and gives 1072.
                            Select Case Letter
                                Case Chr(160) : SubChar = " "
                                Case Chr(161) : SubChar = ChrW(ANSICyrillicToUnicode(168)) '0xa1
                                Case Chr(162) : SubChar = ChrW(ANSICyrillicToUnicode(128)) '0xa2
                                Case Chr(163) : SubChar = ChrW(ANSICyrillicToUnicode(129))
                                Case Chr(164) : SubChar = ChrW(ANSICyrillicToUnicode(170))
                                Case Chr(165) : SubChar = ChrW(ANSICyrillicToUnicode(189))
                                Case Chr(166) : SubChar = ChrW(ANSICyrillicToUnicode(178))
                                Case Chr(167) : SubChar = ChrW(ANSICyrillicToUnicode(175))
                                Case Chr(168) : SubChar = ChrW(ANSICyrillicToUnicode(163))
                                Case Chr(170) : SubChar = ChrW(ANSICyrillicToUnicode(140))
                                Case Chr(171) : SubChar = ChrW(ANSICyrillicToUnicode(142))
                                Case Chr(172) : SubChar = ChrW(ANSICyrillicToUnicode(141))
                                Case Chr(174) : SubChar = ChrW(ANSICyrillicToUnicode(161))
                                Case Chr(175) : SubChar = ChrW(ANSICyrillicToUnicode(143))
                                Case Chr(176) : SubChar = ChrW(ANSICyrillicToUnicode(192))
                                Case Chr(177) : SubChar = ChrW(ANSICyrillicToUnicode(193))
                                Case Chr(178) : SubChar = ChrW(ANSICyrillicToUnicode(194))
                                Case Chr(179) : SubChar = ChrW(ANSICyrillicToUnicode(195))
                                Case Chr(180) : SubChar = ChrW(ANSICyrillicToUnicode(196))
                                Case Chr(181) : SubChar = ChrW(ANSICyrillicToUnicode(197))
                                Case Chr(182) : SubChar = ChrW(ANSICyrillicToUnicode(198))
                                Case Chr(183) : SubChar = ChrW(ANSICyrillicToUnicode(199))
                                Case Chr(184) : SubChar = ChrW(ANSICyrillicToUnicode(200))
                                Case Chr(185) : SubChar = ChrW(ANSICyrillicToUnicode(201))
                                Case Chr(186) : SubChar = ChrW(ANSICyrillicToUnicode(202))
                                Case Chr(187) : SubChar = ChrW(ANSICyrillicToUnicode(203))
                                Case Chr(188) : SubChar = ChrW(ANSICyrillicToUnicode(204))
                                Case Chr(189) : SubChar = ChrW(ANSICyrillicToUnicode(205))
                                Case Chr(190) : SubChar = ChrW(ANSICyrillicToUnicode(206))
                                Case Chr(191) : SubChar = ChrW(ANSICyrillicToUnicode(207))
                                Case Chr(192) : SubChar = ChrW(ANSICyrillicToUnicode(208))
                                Case Chr(193) : SubChar = ChrW(ANSICyrillicToUnicode(209))
                                Case Chr(194) : SubChar = ChrW(ANSICyrillicToUnicode(210))
                                Case Chr(195) : SubChar = ChrW(ANSICyrillicToUnicode(211))
                                Case Chr(196) : SubChar = ChrW(ANSICyrillicToUnicode(212))
                                Case Chr(197) : SubChar = ChrW(ANSICyrillicToUnicode(213))
                                Case Chr(198) : SubChar = ChrW(ANSICyrillicToUnicode(214))
                                Case Chr(199) : SubChar = ChrW(ANSICyrillicToUnicode(215))
                                Case Chr(200) : SubChar = ChrW(ANSICyrillicToUnicode(216))
                                Case Chr(201) : SubChar = ChrW(ANSICyrillicToUnicode(217))
                                Case Chr(202) : SubChar = ChrW(ANSICyrillicToUnicode(218))
                                Case Chr(203) : SubChar = ChrW(ANSICyrillicToUnicode(219))
                                Case Chr(204) : SubChar = ChrW(ANSICyrillicToUnicode(220))
                                Case Chr(205) : SubChar = ChrW(ANSICyrillicToUnicode(221))
                                Case Chr(206) : SubChar = ChrW(ANSICyrillicToUnicode(222))
                                Case Chr(207) : SubChar = ChrW(ANSICyrillicToUnicode(223))
                                Case Chr(208) : SubChar = ChrW(ANSICyrillicToUnicode(224))
                                Case Chr(209) : SubChar = ChrW(ANSICyrillicToUnicode(225))
                                Case Chr(210) : SubChar = ChrW(ANSICyrillicToUnicode(226))
                                Case Chr(211) : SubChar = ChrW(ANSICyrillicToUnicode(227))
                                Case Chr(212) : SubChar = ChrW(ANSICyrillicToUnicode(228))
                                Case Chr(213) : SubChar = ChrW(ANSICyrillicToUnicode(229))
                                Case Chr(214) : SubChar = ChrW(ANSICyrillicToUnicode(230))
                                Case Chr(215) : SubChar = ChrW(ANSICyrillicToUnicode(231))
                                Case Chr(216) : SubChar = ChrW(ANSICyrillicToUnicode(232))
                                Case Chr(217) : SubChar = ChrW(ANSICyrillicToUnicode(233))
                                Case Chr(218) : SubChar = ChrW(ANSICyrillicToUnicode(234))
                                Case Chr(219) : SubChar = ChrW(ANSICyrillicToUnicode(235))
                                Case Chr(220) : SubChar = ChrW(ANSICyrillicToUnicode(236))
                                Case Chr(221) : SubChar = ChrW(ANSICyrillicToUnicode(237))
                                Case Chr(222) : SubChar = ChrW(ANSICyrillicToUnicode(238))
                                Case Chr(223) : SubChar = ChrW(ANSICyrillicToUnicode(239))
                                Case Chr(224) : SubChar = ChrW(ANSICyrillicToUnicode(240))
                                Case Chr(225) : SubChar = ChrW(ANSICyrillicToUnicode(241))
                                Case Chr(226) : SubChar = ChrW(ANSICyrillicToUnicode(242))
                                Case Chr(227) : SubChar = ChrW(ANSICyrillicToUnicode(243))
                                Case Chr(228) : SubChar = ChrW(ANSICyrillicToUnicode(244))
                                Case Chr(229) : SubChar = ChrW(ANSICyrillicToUnicode(245))
                                Case Chr(230) : SubChar = ChrW(ANSICyrillicToUnicode(246))
                                Case Chr(231) : SubChar = ChrW(ANSICyrillicToUnicode(247))
                                Case Chr(232) : SubChar = ChrW(ANSICyrillicToUnicode(248))
                                Case Chr(233) : SubChar = ChrW(ANSICyrillicToUnicode(249))
                                Case Chr(234) : SubChar = ChrW(ANSICyrillicToUnicode(250))
                                Case Chr(235) : SubChar = ChrW(ANSICyrillicToUnicode(251))
                                Case Chr(236) : SubChar = ChrW(ANSICyrillicToUnicode(252))
                                Case Chr(237) : SubChar = ChrW(ANSICyrillicToUnicode(253))
                                Case Chr(238) : SubChar = ChrW(ANSICyrillicToUnicode(254))
                                Case Chr(239) : SubChar = ChrW(ANSICyrillicToUnicode(255))
                                Case Chr(240) : SubChar = ChrW(ANSICyrillicToUnicode(185))
                                Case Chr(241) : SubChar = ChrW(ANSICyrillicToUnicode(184))
                                Case Chr(242) : SubChar = ChrW(ANSICyrillicToUnicode(144))
                                Case Chr(243) : SubChar = ChrW(ANSICyrillicToUnicode(131))
                                Case Chr(244) : SubChar = ChrW(ANSICyrillicToUnicode(186))
                                Case Chr(245) : SubChar = ChrW(ANSICyrillicToUnicode(190))
                                Case Chr(246) : SubChar = ChrW(ANSICyrillicToUnicode(179))
                                Case Chr(247) : SubChar = ChrW(ANSICyrillicToUnicode(191))
                                Case Chr(248) : SubChar = ChrW(ANSICyrillicToUnicode(188))
                                Case Chr(249) : SubChar = ChrW(ANSICyrillicToUnicode(154))
                                Case Chr(250) : SubChar = ChrW(ANSICyrillicToUnicode(156))
                                Case Chr(251) : SubChar = ChrW(ANSICyrillicToUnicode(158))
                                Case Chr(252) : SubChar = ChrW(ANSICyrillicToUnicode(157))
                                Case Chr(253) : SubChar = ChrW(ANSICyrillicToUnicode(167))
                                Case Chr(254) : SubChar = ChrW(ANSICyrillicToUnicode(162))
                                Case Chr(255) : SubChar = ChrW(ANSICyrillicToUnicode(159))
                                Case Else : SubChar = ChrW(ANSICyrillicToUnicode(Asc(Letter)))
                            End Select

                    End Select  'end subtitleCharsetSwitch

                ' 143 produces nothing.
                Case 143 'do nothing
                    SubChar = ""

                ' A 138 followed by another 138 outputs nothing, and the second 138 then outputs
                ' the line break, so a pair gives one vbCrLf and a lone 138 gives one too. For
                ' example, "A", 138, 138, "B" gives "A" & vbCrLf & "B". On Error Resume Next is
                ' active only around this look at the next character.
                Case 138
                    On Error Resume Next
                    Select Case Asc(Mid(subtitleText, i + 1, 1)) 'check if next character is also EBU 0x8a
                        Case 138 : SubChar = "" 'if so then skip to next character: there is no 0x8a following, thus no processing has occurred yet
                        Case Else : SubChar = vbCrLf 'if not then handle it (if at a certain point we encounter an isolated 0x8a then the processing must have already been done, in which case we shouldn't do it again)
                    End Select
                    On Error GoTo 0
                ' 128 and 129 become the same < and > markers that FileImportSpotFile adds for
                ' italics.
                Case 128 : SubChar = "<" '0x80

                Case 129 : If i = 1 OrElse Mid(subtitleText, i - 1, 1) = Chr(138) Then SubChar = "" Else SubChar = ">" ' 0x81 ---this byte can't be the first character in a line, hence will be interpreted as "End italics" when it is encountered
                ' 130 and 131 become brackets, 132 and 133 are dropped, and 0 and 8 to 31 are
                ' removed. Codes 1 to 7, 32 to 127 and the remaining values up to 144 pass through
                ' unchanged.
                Case 130 : SubChar = "[" '0x82 
                Case 131 : SubChar = "]" '0x83 
                Case 132 : SubChar = "" '0x84 
                Case 133 : SubChar = "" '0x85 
                Case 0, 8 To 31 : SubChar = ""
                Case 160 : SubChar = " "

                Case Else : SubChar = Letter
            End Select

            ' SubChar is emptied after each use, which is why any unmatched Case above produces
            ' nothing for that character.
            Res = Res + SubChar
            SubChar = ""

        Next

        ' Only one leading vbCrLf is removed, so text that starts with two separate line breaks
        ' still begins with one.
        If Left(Res, 2) = vbCrLf Then Res = Right(Res, Len(Res) - 2) 'handles additional file strings that begin with value of 0x8a to prevent the string from beginning on a new line
        Return Res

    End Function

    ''' <summary>
    ''' Looks up a byte value and returns a Unicode code point for the Greek branch of ParseEBU.
    ''' Values not listed, such as 129, 210 or 255, come back unchanged. For example, 193 returns
    ''' 913, and ParseEBU appends ChrW(913).
    ''' </summary>
    Public Function ANSIGreekToUnicode(ByVal charIn As Integer) As Integer

        Select Case charIn
            Case 128 : Return 8364
            Case 130 : Return 8218
            Case 131 : Return 402
            Case 132 : Return 8222
            Case 133 : Return 8230
            Case 134 : Return 8224
            Case 135 : Return 8225
            Case 137 : Return 8240
            Case 139 : Return 8249
            Case 145 : Return 8216
            Case 146 : Return 8217
            Case 147 : Return 8220
            Case 148 : Return 8221
            Case 149 : Return 8226
            Case 150 : Return 8211
            Case 151 : Return 8212
            Case 153 : Return 8482
            Case 155 : Return 8250
            Case 161 : Return 901
            Case 162 : Return 902
            Case 163 : Return 163
            Case 164 : Return 164
            Case 165 : Return 165
            Case 166 : Return 166
            Case 167 : Return 167
            Case 168 : Return 168
            Case 169 : Return 169
            Case 171 : Return 171
            Case 172 : Return 172
            Case 173 : Return 173
            Case 174 : Return 174
            Case 175 : Return 8213
            Case 176 : Return 176
            Case 177 : Return 177
            Case 178 : Return 178
            Case 179 : Return 179
            Case 180 : Return 900
            Case 181 : Return 181
            Case 182 : Return 182
            Case 183 : Return 183
            Case 184 : Return 904
            Case 185 : Return 905
            Case 186 : Return 906
            Case 187 : Return 187
            Case 188 : Return 908
            Case 189 : Return 189
            Case 190 : Return 910
            Case 191 : Return 911
            Case 192 : Return 912
            Case 193 : Return 913
            Case 194 : Return 914
            Case 195 : Return 915
            Case 196 : Return 916
            Case 197 : Return 917
            Case 198 : Return 918
            Case 199 : Return 919
            Case 200 : Return 920
            Case 201 : Return 921
            Case 202 : Return 922
            Case 203 : Return 923
            Case 204 : Return 924
            Case 205 : Return 925
            Case 206 : Return 926
            Case 207 : Return 927
            Case 208 : Return 928
            Case 209 : Return 929
            Case 211 : Return 931
            Case 212 : Return 932
            Case 213 : Return 933
            Case 214 : Return 934
            Case 215 : Return 935
            Case 216 : Return 936
            Case 217 : Return 937
            Case 218 : Return 938
            Case 219 : Return 939
            Case 220 : Return 940
            Case 221 : Return 941
            Case 222 : Return 942
            Case 223 : Return 943
            Case 224 : Return 944
            Case 225 : Return 945
            Case 226 : Return 946
            Case 227 : Return 947
            Case 228 : Return 948
            Case 229 : Return 949
            Case 230 : Return 950
            Case 231 : Return 951
            Case 232 : Return 952
            Case 233 : Return 953
            Case 234 : Return 954
            Case 235 : Return 955
            Case 236 : Return 956
            Case 237 : Return 957
            Case 238 : Return 958
            Case 239 : Return 959
            Case 240 : Return 960
            Case 241 : Return 961
            Case 242 : Return 962
            Case 243 : Return 963
            Case 244 : Return 964
            Case 245 : Return 965
            Case 246 : Return 966
            Case 247 : Return 967
            Case 248 : Return 968
            Case 249 : Return 969
            Case 250 : Return 970
            Case 251 : Return 971
            Case 252 : Return 972
            Case 253 : Return 973
            Case 254 : Return 974
            Case Else : Return charIn
        End Select

    End Function

    ''' <summary>
    ''' Same lookup shape for the Arabic branch. 157, 158, 160, 253 and 254 are not listed and come
    ''' back as they are; 199 returns 1575.
    ''' </summary>
    Public Function ANSIArabicToUnicode(ByVal charIn As Integer) As Integer

        Select Case charIn
            Case 128 : Return 8364
            Case 129 : Return 1662
            Case 130 : Return 8218
            Case 131 : Return 402
            Case 132 : Return 8222
            Case 133 : Return 8230
            Case 134 : Return 8224
            Case 135 : Return 8225
            Case 136 : Return 710
            Case 137 : Return 8240
            Case 138 : Return 1657
            Case 139 : Return 8249
            Case 140 : Return 338
            Case 141 : Return 1670
            Case 142 : Return 1688
            Case 143 : Return 1672
            Case 144 : Return 1711
            Case 145 : Return 8216
            Case 146 : Return 8217
            Case 147 : Return 8220
            Case 148 : Return 8221
            Case 149 : Return 8226
            Case 150 : Return 8211
            Case 151 : Return 8212
            Case 152 : Return 1705
            Case 153 : Return 8482
            Case 154 : Return 1681
            Case 155 : Return 8250
            Case 156 : Return 339
            Case 159 : Return 1722
            Case 161 : Return 1548
            Case 162 : Return 162
            Case 163 : Return 163
            Case 164 : Return 164
            Case 165 : Return 165
            Case 166 : Return 166
            Case 167 : Return 167
            Case 168 : Return 168
            Case 169 : Return 169
            Case 170 : Return 1726
            Case 171 : Return 171
            Case 172 : Return 172
            Case 173 : Return 173
            Case 174 : Return 174
            Case 175 : Return 8213
            Case 176 : Return 176
            Case 177 : Return 177
            Case 178 : Return 178
            Case 179 : Return 179
            Case 180 : Return 180
            Case 181 : Return 181
            Case 182 : Return 182
            Case 183 : Return 183
            Case 184 : Return 184
            Case 185 : Return 185
            Case 186 : Return 1563
            Case 187 : Return 187
            Case 188 : Return 188
            Case 189 : Return 189
            Case 190 : Return 190
            Case 191 : Return 1567
            Case 192 : Return 1729
            Case 193 : Return 1569
            Case 194 : Return 1570
            Case 195 : Return 1571
            Case 196 : Return 1572
            Case 197 : Return 1573
            Case 198 : Return 1574
            Case 199 : Return 1575
            Case 200 : Return 1576
            Case 201 : Return 1577
            Case 202 : Return 1578
            Case 203 : Return 1579
            Case 204 : Return 1580
            Case 205 : Return 1581
            Case 206 : Return 1582
            Case 207 : Return 1583
            Case 208 : Return 1584
            Case 209 : Return 1585
            Case 210 : Return 1586
            Case 211 : Return 1587
            Case 212 : Return 1588
            Case 213 : Return 1589
            Case 214 : Return 1590
            Case 215 : Return 215
            Case 216 : Return 1591
            Case 217 : Return 1592
            Case 218 : Return 1593
            Case 219 : Return 1594
            Case 220 : Return 1600
            Case 221 : Return 1601
            Case 222 : Return 1602
            Case 223 : Return 1603
            Case 224 : Return 224
            Case 225 : Return 1604
            Case 226 : Return 226
            Case 227 : Return 1605
            Case 228 : Return 1606
            Case 229 : Return 1607
            Case 230 : Return 1608
            Case 231 : Return 231
            Case 232 : Return 232
            Case 233 : Return 233
            Case 234 : Return 234
            Case 235 : Return 235
            Case 236 : Return 1609
            Case 237 : Return 1610
            Case 238 : Return 238
            Case 239 : Return 239
            Case 240 : Return 1611
            Case 241 : Return 1612
            Case 242 : Return 1613
            Case 243 : Return 1614
            Case 244 : Return 244
            Case 245 : Return 1615
            Case 246 : Return 1616
            Case 247 : Return 247
            Case 248 : Return 1617
            Case 249 : Return 249
            Case 250 : Return 1618
            Case 251 : Return 251
            Case 252 : Return 252
            Case 255 : Return 1746
            Case Else : Return charIn
        End Select

    End Function

    ''' <summary>
    ''' Same lookup for the Hebrew branch. 129, 138, 140 to 144, 154, 156 to 160, 202, 217 to 223
    ''' and 251 to 255 come back unchanged. 224 to 250 map to the consecutive run 1488 to 1514.
    ''' </summary>
    Public Function ANSIHebrewToUnicode(ByVal charIn As Integer) As Integer

        Select Case charIn
            Case 128 : Return 8364
            Case 130 : Return 8218
            Case 131 : Return 402
            Case 132 : Return 8222
            Case 133 : Return 8230
            Case 134 : Return 8224
            Case 135 : Return 8225
            Case 136 : Return 710
            Case 137 : Return 8240
            Case 139 : Return 8249
            Case 145 : Return 8216
            Case 146 : Return 8217
            Case 147 : Return 8220
            Case 148 : Return 8221
            Case 149 : Return 8226
            Case 150 : Return 8211
            Case 151 : Return 8212
            Case 152 : Return 732
            Case 153 : Return 8482
            Case 155 : Return 8250
            Case 161 : Return 161
            Case 162 : Return 162
            Case 163 : Return 163
            Case 164 : Return 8362
            Case 165 : Return 165
            Case 166 : Return 166
            Case 167 : Return 167
            Case 168 : Return 168
            Case 169 : Return 169
            Case 170 : Return 215
            Case 171 : Return 171
            Case 172 : Return 172
            Case 173 : Return 173
            Case 174 : Return 174
            Case 175 : Return 175
            Case 176 : Return 176
            Case 177 : Return 177
            Case 178 : Return 178
            Case 179 : Return 179
            Case 180 : Return 180
            Case 181 : Return 181
            Case 182 : Return 182
            Case 183 : Return 183
            Case 184 : Return 184
            Case 185 : Return 185
            Case 186 : Return 247
            Case 187 : Return 187
            Case 188 : Return 188
            Case 189 : Return 189
            Case 190 : Return 190
            Case 191 : Return 191
            Case 192 : Return 1456
            Case 193 : Return 1457
            Case 194 : Return 1458
            Case 195 : Return 1459
            Case 196 : Return 1460
            Case 197 : Return 1461
            Case 198 : Return 1462
            Case 199 : Return 1463
            Case 200 : Return 1464
            Case 201 : Return 1465
            Case 203 : Return 1467
            Case 204 : Return 1468
            Case 205 : Return 1469
            Case 206 : Return 1470
            Case 207 : Return 1471
            Case 208 : Return 1472
            Case 209 : Return 1473
            Case 210 : Return 1474
            Case 211 : Return 1475
            Case 212 : Return 1520
            Case 213 : Return 1521
            Case 214 : Return 1522
            Case 215 : Return 1523
            Case 216 : Return 1524
            Case 224 : Return 1488
            Case 225 : Return 1489
            Case 226 : Return 1490
            Case 227 : Return 1491
            Case 228 : Return 1492
            Case 229 : Return 1493
            Case 230 : Return 1494
            Case 231 : Return 1495
            Case 232 : Return 1496
            Case 233 : Return 1497
            Case 234 : Return 1498
            Case 235 : Return 1499
            Case 236 : Return 1500
            Case 237 : Return 1501
            Case 238 : Return 1502
            Case 239 : Return 1503
            Case 240 : Return 1504
            Case 241 : Return 1505
            Case 242 : Return 1506
            Case 243 : Return 1507
            Case 244 : Return 1508
            Case 245 : Return 1509
            Case 246 : Return 1510
            Case 247 : Return 1511
            Case 248 : Return 1512
            Case 249 : Return 1513
            Case 250 : Return 1514
            Case Else : Return charIn
        End Select

    End Function

    ''' <summary>
    ''' Covers 128 to 255 except 152 and 160, which come back unchanged along with every value below
    ''' 128. 192 to 255 map to the consecutive run 1040 to 1103, so there the code point is the byte
    ''' value plus 848.
    ''' </summary>
    Public Function ANSICyrillicToUnicode(ByVal charIn As Integer) As Integer

        Select Case charIn
            Case 128 : Return 1026
            Case 129 : Return 1027
            Case 130 : Return 8218
            Case 131 : Return 1107
            Case 132 : Return 8222
            Case 133 : Return 8230
            Case 134 : Return 8224
            Case 135 : Return 8225
            Case 136 : Return 8364
            Case 137 : Return 8240
            Case 138 : Return 1033
            Case 139 : Return 8249
            Case 140 : Return 1034
            Case 141 : Return 1036
            Case 142 : Return 1035
            Case 143 : Return 1039
            Case 144 : Return 1106
            Case 145 : Return 8216
            Case 146 : Return 8217
            Case 147 : Return 8220
            Case 148 : Return 8221
            Case 149 : Return 8226
            Case 150 : Return 8211
            Case 151 : Return 8212
            Case 153 : Return 8482
            Case 154 : Return 1113
            Case 155 : Return 8250
            Case 156 : Return 1114
            Case 157 : Return 1116
            Case 158 : Return 1115
            Case 159 : Return 1119
            Case 161 : Return 1038
            Case 162 : Return 1118
            Case 163 : Return 1032
            Case 164 : Return 164
            Case 165 : Return 1168
            Case 166 : Return 166
            Case 167 : Return 167
            Case 168 : Return 1025
            Case 169 : Return 169
            Case 170 : Return 1028
            Case 171 : Return 171
            Case 172 : Return 172
            Case 173 : Return 173
            Case 174 : Return 174
            Case 175 : Return 1031
            Case 176 : Return 176
            Case 177 : Return 177
            Case 178 : Return 1030
            Case 179 : Return 1110
            Case 180 : Return 1169
            Case 181 : Return 181
            Case 182 : Return 182
            Case 183 : Return 183
            Case 184 : Return 1105
            Case 185 : Return 8470
            Case 186 : Return 1108
            Case 187 : Return 187
            Case 188 : Return 1112
            Case 189 : Return 1029
            Case 190 : Return 1109
            Case 191 : Return 1111
            Case 192 : Return 1040
            Case 193 : Return 1041
            Case 194 : Return 1042
            Case 195 : Return 1043
            Case 196 : Return 1044
            Case 197 : Return 1045
            Case 198 : Return 1046
            Case 199 : Return 1047
            Case 200 : Return 1048
            Case 201 : Return 1049
            Case 202 : Return 1050
            Case 203 : Return 1051
            Case 204 : Return 1052
            Case 205 : Return 1053
            Case 206 : Return 1054
            Case 207 : Return 1055
            Case 208 : Return 1056
            Case 209 : Return 1057
            Case 210 : Return 1058
            Case 211 : Return 1059
            Case 212 : Return 1060
            Case 213 : Return 1061
            Case 214 : Return 1062
            Case 215 : Return 1063
            Case 216 : Return 1064
            Case 217 : Return 1065
            Case 218 : Return 1066
            Case 219 : Return 1067
            Case 220 : Return 1068
            Case 221 : Return 1069
            Case 222 : Return 1070
            Case 223 : Return 1071
            Case 224 : Return 1072
            Case 225 : Return 1073
            Case 226 : Return 1074
            Case 227 : Return 1075
            Case 228 : Return 1076
            Case 229 : Return 1077
            Case 230 : Return 1078
            Case 231 : Return 1079
            Case 232 : Return 1080
            Case 233 : Return 1081
            Case 234 : Return 1082
            Case 235 : Return 1083
            Case 236 : Return 1084
            Case 237 : Return 1085
            Case 238 : Return 1086
            Case 239 : Return 1087
            Case 240 : Return 1088
            Case 241 : Return 1089
            Case 242 : Return 1090
            Case 243 : Return 1091
            Case 244 : Return 1092
            Case 245 : Return 1093
            Case 246 : Return 1094
            Case 247 : Return 1095
            Case 248 : Return 1096
            Case 249 : Return 1097
            Case 250 : Return 1098
            Case 251 : Return 1099
            Case 252 : Return 1100
            Case 253 : Return 1101
            Case 254 : Return 1102
            Case 255 : Return 1103
            Case Else : Return charIn
        End Select

    End Function

    ''' <summary>
    ''' Splits SrcStr on Delimiter into SubStrs(1) to SubStrs(n) and returns n, leaving SubStrs(0)
    ''' empty. For example, "ab|cd" with "|" gives "ab" and "cd" and returns 2, an empty SrcStr
    ''' gives one empty piece, and "a||b" gives an empty middle piece.
    ''' </summary>
    Function ParseString(ByRef SubStrs() As String, ByVal SrcStr As String, ByVal Delimiter As String) As Integer
        On Error Resume Next
        ReDim SubStrs(0)
        Dim FirstPos As Integer
        Dim LenDelimiter As Integer
        Dim NextPos As Integer
        Dim NoOfSubStrings As Integer
        Dim SubStr As String
        ' SrcStr is ByVal, so wrapping it changes only the local copy. The wrapping puts every
        ' piece, including the first and last, between two delimiters, so n is one more than the
        ' number of delimiters in the original text.
        SrcStr = Delimiter & SrcStr & Delimiter
        LenDelimiter = Len(Delimiter)
        NoOfSubStrings = 0
        FirstPos = 1
        ' The search starts just past the opening delimiter, so the first match is the delimiter
        ' that ends the first piece.
        NextPos = InStr(FirstPos + LenDelimiter, SrcStr, Delimiter)
        Do While NextPos
            ' Each piece is the text after the delimiter at FirstPos up to the one at NextPos.
            ' ReDim Preserve grows the array by one entry per piece and keeps the earlier pieces.
            SubStr = Mid(SrcStr, FirstPos + LenDelimiter, NextPos - FirstPos - LenDelimiter)
            NoOfSubStrings = NoOfSubStrings + 1
            ReDim Preserve SubStrs(NoOfSubStrings)
            SubStrs(NoOfSubStrings) = SubStr
            ' Moving FirstPos to the delimiter just found makes it the left edge of the next
            ' piece. The loop ends when InStr returns 0, right after the closing delimiter added
            ' above has been matched.
            FirstPos = NextPos
            NextPos = InStr(FirstPos + LenDelimiter, SrcStr, Delimiter)
        Loop
        ParseString = NoOfSubStrings
    End Function

End Module
