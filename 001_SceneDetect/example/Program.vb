' Does the VB6 host's part for SceneDetect: puts the control on a form, makes the one call named on
' the command line, prints each event the control raises and exits once the call has ended.
Imports System.Globalization
Imports System.IO

Module Program

    ''' <summary>
    ''' Each alternative is a command word with the exact argument counts MakeCall accepts. Any
    ''' other command line prints this text and exits with 2.
    ''' </summary>
    Private Const Usage As String = "usage: SceneDetectExample scenes VIDEO FRAMES SENSITIVITY [pts FPS] | black VIDEO D PIX_TH FRAMES [FPS] | wav FILE | audio VIDEO LOWPASS HIGHPASS BANDREJECT FORMAT [TWOPASS [NOFREQCHANGE]]"

    ''' <summary>
    ''' Kept at module level so that Done can close it from any event handler.
    ''' </summary>
    Private form As Form
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the control's events, and they take effect
    ''' when Main assigns this field.
    ''' </summary>
    Private WithEvents detector As SceneDetect.SceneDetect

    Function Main(ByVal args As String()) As Integer
        ' The arguments are checked before any form exists, so a bad command line never shows a
        ' window.
        Dim hostCall As Action = MakeCall(args)
        If hostCall Is Nothing Then
            Console.WriteLine(Usage)
            Return 2
        End If

        ' KeyPreview lets the form see Esc before the focused control does.
        form = New Form With {.Text = "SceneDetect example", .ClientSize = New Size(335, 22), .KeyPreview = True}
        detector = New SceneDetect.SceneDetect
        form.Controls.Add(detector)
        ' The host catches Esc, which the label offers for black detection.
        AddHandler form.KeyDown, Sub(sender, e)
                                     If e.KeyCode = Keys.Escape Then
                                         detector.CancelBlackDetect()
                                         ' Done is called here, not in OnBlackDetectCancel, so Esc
                                         ' closes the form whether or not that event is raised
                                         ' afterwards.
                                         Done()
                                     End If
                                 End Sub
        ' The call waits for Shown, so the control sits on a visible form with a running message
        ' loop before it starts work and raises events.
        AddHandler form.Shown, Sub() hostCall()
        Application.Run(form)
        ' This is reached once the form has closed. Errors the control reports arrive through
        ' LogError and do not change the exit code.
        Return 0
    End Function

    Private Function MakeCall(ByVal args As String()) As Action
        Dim n As Integer = args.Length
        ' The invariant culture makes the dot the decimal separator on any locale, so 29.97 always
        ' parses as 29.97.
        Dim number As Func(Of String, Single) = Function(s) Single.Parse(s, CultureInfo.InvariantCulture)
        ' An empty command line becomes the empty string, which matches no Case, so MakeCall
        ' returns Nothing.
        Select Case If(n > 0, args(0), "")
            Case "scenes"
                ' The argument count picks the overload. For example, scenes v.mp4 5 0.4 gives n =
                ' 4, and appending pts 25 gives n = 6, which passes True and 25. Parsing runs
                ' inside the lambda, so a non-numeric value only fails after the form is shown.
                If n = 4 Then Return Sub() detector.StartDetection(args(1), CInt(args(2)), args(3))
                If n = 6 AndAlso args(4) = "pts" Then Return Sub() detector.StartDetection(args(1), CInt(args(2)), args(3), True, number(args(5)))
            Case "black"
                ' Five arguments call the overload without a frame rate, and six pass the last one
                ' as a Single.
                If n = 5 Then Return Sub() detector.StartBlackDetection(args(1), args(2), args(3), CInt(args(4)))
                If n = 6 Then Return Sub() detector.StartBlackDetection(args(1), args(2), args(3), CInt(args(4)), number(args(5)))
            Case "wav"
                If n = 2 Then Return Sub() detector.ConvertWAVTo16bits(args(1))
            Case "audio"
                If n >= 6 AndAlso n <= 8 Then
                    ' TWOPASS is True unless it is given. NOFREQCHANGE is True only when an eighth
                    ' argument reads True. For example, audio v.mp4 3000 300 False 1 passes True
                    ' and False.
                    Return Sub() detector.CreateAudioFile(args(1), CInt(args(2)), CInt(args(3)), CBool(args(4)), CInt(args(5)),
                                                          n < 7 OrElse CBool(args(6)), n = 8 AndAlso CBool(args(7)))
                End If
        End Select
        ' This is reached for an unknown command word or a wrong argument count.
        Return Nothing
    End Function

    Private Sub Print(ByVal name As String, ParamArray ByVal values() As Object)
        ' Values follow the name, joined by " | ". For example, Print("LogError", "x") writes
        ' LogError x, and an event with no values writes only its name.
        Console.WriteLine(name & If(values.Length > 0, " " & String.Join(" | ", values), ""))
    End Sub

    Private Sub Done()
        ' BeginInvoke queues the close on the message loop, so it runs only after the calling
        ' handler and the control code that raised the event have returned.
        form.BeginInvoke(Sub() form.Close())
    End Sub

    Private Sub OnClick() Handles detector.Click
        Print("Click")
    End Sub

    Private Sub OnDblClick() Handles detector.DblClick
        Print("DblClick")
    End Sub

    Private Sub OnLogError(ByVal errorText As String) Handles detector.LogError
        Print("LogError", errorText)
    End Sub

    Private Sub OnDetectionStarted() Handles detector.DetectionStarted
        Print("DetectionStarted")
    End Sub

    Private Sub OnDetectionFinished(ByVal fileName As String) Handles detector.DetectionFinished
        Print("DetectionFinished", fileName)
        Dim frames As New List(Of Integer)
        ' The result file is read as back-to-back 32-bit integers, one frame number each, up to
        ' its end.
        Using reader As New BinaryReader(File.OpenRead(fileName))
            While reader.BaseStream.Position < reader.BaseStream.Length
                frames.Add(reader.ReadInt32())
            End While
        End Using
        Print("frames", String.Join(" ", frames))
        Done()
    End Sub

    Private Sub OnCancel() Handles detector.Cancel
        Print("Cancel")
        Done()
    End Sub

    Private Sub OnBlackDetectCancel() Handles detector.BlackDetectCancel
        Print("BlackDetectCancel")
    End Sub

    Private Sub OnBlackDetectStarted() Handles detector.BlackDetectStarted
        Print("BlackDetectStarted")
    End Sub

    ''' <summary>
    ''' The arrays are ByRef to match the event's signature; this handler only reads them.
    ''' </summary>
    Private Sub OnBlackDetectFinished(ByVal failed As Boolean, ByRef resultsFrames() As String, ByRef resultsMediaTime() As String) Handles detector.BlackDetectFinished
        Print("BlackDetectFinished", failed, "frames: " & String.Join(", ", resultsFrames), "seconds: " & String.Join(", ", resultsMediaTime))
        Done()
    End Sub

    Private Sub OnBlackDetectFinishedFile(ByVal fileName As String) Handles detector.BlackDetectFinishedFile
        Print("BlackDetectFinishedFile", fileName)
    End Sub

    Private Sub OnLogReceived(ByVal theText As String) Handles detector.LogReceived
        Print("LogReceived", theText)
    End Sub

    Private Sub OnCreateAudioFileFullLogReceived(ByVal data As String) Handles detector.CreateAudioFileFullLogReceived
        Print("CreateAudioFileFullLogReceived", data)
    End Sub

    Private Sub OnCreateAudioFileLogReceived(ByVal data As String) Handles detector.CreateAudioFileLogReceived
        Print("CreateAudioFileLogReceived", data)
    End Sub

    Private Sub OnCreateAudioFileStarted() Handles detector.CreateAudioFileStarted
        Print("CreateAudioFileStarted")
    End Sub

    Private Sub OnCreateAudioFileFinished(ByVal outputWaveFile As String) Handles detector.CreateAudioFileFinished
        Print("CreateAudioFileFinished", outputWaveFile)
        Done()
    End Sub

    Private Sub OnConvertProgress(ByVal percent As Integer) Handles detector.ConvertProgress
        Print("ConvertProgress", percent)
    End Sub

    Private Sub OnWAVConvertLogReceived(ByVal data As String) Handles detector.WAVConvertLogReceived
        Print("WAVConvertLogReceived", data)
    End Sub

    Private Sub OnWAVConvertFinished(ByVal fileOut As String) Handles detector.WAVConvertFinished
        Print("WAVConvertFinished", fileOut)
        Done()
    End Sub

End Module
