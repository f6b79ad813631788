Imports System.IO

''' <summary>
''' SceneDetect's jobs, through the control on a shown form, on videos made with ffmpeg.
''' </summary>
Public Class SceneDetectTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a fresh detector for each test.
    ''' </summary>
    Private ReadOnly detector As New SceneDetect.SceneDetect
    Private ReadOnly form As Form
    Private ReadOnly events As New List(Of String)

    Public Sub New()
        form = ShowOnForm(detector)
        AddHandler detector.DetectionStarted, Sub() events.Add("DetectionStarted")
        AddHandler detector.DetectionFinished, Sub(f) events.Add("DetectionFinished " & f)
        AddHandler detector.Cancel, Sub() events.Add("Cancel")
        AddHandler detector.LogError, Sub(t) events.Add("LogError " & t)
        ' The frame and second arrays are joined with commas, so a failure with empty arrays is
        ' recorded as "True" followed by two spaces.
        AddHandler detector.BlackDetectFinished, Sub(failed As Boolean, ByRef frames() As String, ByRef seconds() As String) events.Add("BlackDetectFinished " & failed & " " & String.Join(",", frames) & " " & String.Join(",", seconds))
        AddHandler detector.WAVConvertLogReceived, Sub(d) events.Add("WAVConvertLogReceived " & d)
        AddHandler detector.WAVConvertFinished, Sub(f) events.Add("WAVConvertFinished " & f)
        AddHandler detector.CreateAudioFileLogReceived, Sub(d) events.Add("CreateAudioFileLogReceived " & d)
        AddHandler detector.CreateAudioFileFinished, Sub(f) events.Add("CreateAudioFileFinished " & f)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposal waits until no process named ffmpeg runs on the machine, so one test's ffmpeg
        ' does not overlap the next test.
        WaitFor(Function() Not FfmpegRuns(), 20)
        form.Dispose()
    End Sub

    Private Function Raised(ByVal name As String) As Boolean
        ' Events are matched by prefix, because most records carry an argument.
        Return events.Any(Function(e) e.StartsWith(name))
    End Function

    Private Function Finished(ByVal name As String) As String
        Assert.True(WaitFor(Function() Raised(name)), name & " was not raised")
        ' The text after the event name and its space, from the first matching event. If the event
        ' never comes, the assertion names it.
        Return events.First(Function(e) e.StartsWith(name)).Substring(name.Length + 1)
    End Function

    Private Shared Function ReadFrames(ByVal scdFile As String) As Integer()
        Dim bytes() As Byte = File.ReadAllBytes(scdFile)
        ' The .scd file is read as consecutive 32-bit frame numbers, and integer division drops
        ' any trailing partial value.
        Return Enumerable.Range(0, bytes.Length \ 4).Select(Function(i) BitConverter.ToInt32(bytes, i * 4)).ToArray()
    End Function

    <Fact>
    Public Sub SceneDetectionWritesTheFramesOfTheCuts()
        ' Cuts lasts 7 s at 25 fps, which gives 175 frames. Its colour changes fall at frames 50,
        ' 100 and 125.
        detector.StartDetection(Cuts, 175, "0.2")

        Assert.Equal(Cuts & ".scd", Finished("DetectionFinished"))
        Assert.Equal({50, 100, 125}, ReadFrames(Cuts & ".scd"))
        ' DetectionStarted is the first event recorded.
        Assert.Equal("DetectionStarted", events(0))
        Assert.False(detector.pBar.Visible)
        Assert.False(Raised("LogError"))
    End Sub

    <Fact>
    Public Sub ClickingTheLabelCancelsSceneDetection()
        ' A full single-pass extraction runs and finishes before detection starts.
        Extract(3000, 1000, False, 1, False)
        ' LongCuts is 600 s at 25 fps, which gives 15000 frames, so detection is still running
        ' when the label is clicked.
        detector.StartDetection(LongCuts, 15000, "0.2")
        Assert.True(WaitFor(Function() detector.Label1.Text.StartsWith("Found cut")))
        Assert.True(detector.Label1.Visible)
        Assert.Matches("^Found cut at frame \d+ \(click to cancel\)$", detector.Label1.Text)
        Assert.True(detector.pBar.Value > 0)

        ' Clicking the label raises Cancel, clears the label, hides the bar and lets ffmpeg end.
        Raise(detector.Label1, "OnClick", EventArgs.Empty)

        Assert.True(Raised("Cancel"))
        Assert.Equal("", detector.Label1.Text)
        Assert.False(detector.pBar.Visible)
        Assert.True(WaitFor(Function() Not FfmpegRuns(), 10))
    End Sub

    <Fact>
    Public Sub BlackDetectionWritesTheBlackRanges()
        detector.StartBlackDetection(Cuts, "0.5", "0.1", 175)

        ' The event gives the black range both as frames, 100 to 125, and as seconds, 4 to 5. The
        ' file holds only the seconds.
        Assert.Equal("False 100 125 4 5", Finished("BlackDetectFinished"))
        Assert.Equal("4 5", File.ReadAllText(Cuts & ".black.txt"))
    End Sub

    <Fact>
    Public Sub AVideoWithoutBlackFailsAndWritesNoFile()
        ' Any file left by an earlier run is removed, so the last assertion depends on this run
        ' alone.
        File.Delete(NoBlack & ".black.txt")

        detector.StartBlackDetection(NoBlack, "0.5", "0.1", 50)

        ' When no black is found, the result is reported as failed with empty frames and seconds.
        Assert.Equal("True  ", Finished("BlackDetectFinished"))
        Assert.False(File.Exists(NoBlack & ".black.txt"))
    End Sub

    <Fact>
    Public Sub CancelBlackDetectStopsIt()
        detector.StartBlackDetection(LongCuts, "0.5", "0.1", 15000)
        ' Cancellation is tried only after progress has started.
        Assert.True(WaitFor(Function() detector.pBar.Value > 0))

        detector.CancelBlackDetect()

        Assert.Equal("", detector.Label1.Text)
        Assert.False(detector.pBar.Visible)
        Assert.True(WaitFor(Function() Not FfmpegRuns(), 10))
    End Sub

    <Fact>
    Public Sub AWavFileIsConvertedTo16BitsAt44100Hz()
        ' The 8-bit, 22050 Hz tone from Media is the input.
        detector.ConvertWAVTo16bits(Tone8Bit)

        Dim output As String = Finished("WAVConvertFinished")
        Assert.Equal(Path.GetTempPath & "conversion.wav", output)
        Dim format, rate, bits As Integer
        Assert.NotEmpty(ReadWav(output, format, rate, bits))
        ' The output is PCM, with format code 1, at 44100 Hz and 16 bits.
        Assert.Equal({1, 44100, 16}, {format, rate, bits})
        ' The log line reports the two-second duration.
        Assert.Contains("WAVConvertLogReceived Converting WAV file... 00:00:02.00", events)
    End Sub

    <Fact>
    Public Sub AudioIsExtractedInTwoPasses()
        ' With these arguments, the first pass writes output.wav and the second pass writes
        ' output2.wav. Log lines are tagged with their pass.
        detector.CreateAudioFile(Cuts, 3000, 1000, True, 1)

        Assert.Equal(Path.GetTempPath & "output2.wav", Finished("CreateAudioFileFinished"))
        Assert.True(File.Exists(Path.GetTempPath & "output.wav"))
        Dim progress = events.Where(Function(e) e.StartsWith("CreateAudioFileLogReceived")).ToArray()
        Assert.StartsWith("CreateAudioFileLogReceived (first pass) ", progress.First())
        Assert.StartsWith("CreateAudioFileLogReceived (second pass) ", progress.Last())

        ' A new request while the second pass runs starts again with its first pass.
        Dim restarted As Boolean = False
        ' This handler runs after the constructor's handler. The first "(second pass)" line is
        ' therefore recorded and then cleared, before a new request starts.
        AddHandler detector.CreateAudioFileLogReceived, Sub(d)
                                                            If restarted OrElse Not d.StartsWith("(second pass)") Then Return
                                                            restarted = True
                                                            events.Clear()
                                                            detector.CreateAudioFile(Cuts, 3000, 1000, False, 1)
                                                        End Sub
        events.Clear()
        detector.CreateAudioFile(Cuts, 3000, 1000, True, 1)
        Assert.Equal(Path.GetTempPath & "output2.wav", Finished("CreateAudioFileFinished"))
        ' Me is needed because the local named progress hides the Progress function, and VB names
        ' ignore case.
        Assert.StartsWith("(first pass) ", Me.Progress())
    End Sub

    ''' <summary>
    ''' events is cleared first so that Finished sees only this extraction's finish.
    ''' </summary>
    Private Function Extract(ByVal lowPass As Integer, ByVal highPass As Integer, ByVal bandReject As Boolean, ByVal format As Integer, ByVal twoPass As Boolean, Optional ByVal noFrequencyChange As Boolean = False) As String
        events.Clear()
        detector.CreateAudioFile(Cuts, lowPass, highPass, bandReject, format, twoPass, noFrequencyChange)
        Return Finished("CreateAudioFileFinished")
    End Function

    Private Function Progress() As String
        ' The 27 characters skipped are the event name and its space.
        Return events.First(Function(e) e.StartsWith("CreateAudioFileLogReceived")).Substring(27)
    End Function

    <Fact>
    Public Sub TheFormatAndFlagsChooseTheOutputAndPasses()
        ' Format 0 gives an MP3 in a single pass.
        Assert.Equal(Path.GetTempPath & "output.mp3", Extract(3000, 1000, False, 0, False))
        Assert.StartsWith("single pass ", Progress())
        ' With noFrequencyChange, a two-pass WAV request runs as a single pass and writes
        ' output.wav.
        Assert.Equal(Path.GetTempPath & "output.wav", Extract(3000, 1000, False, 1, True, True))
        Assert.StartsWith("single pass ", Progress())
        Assert.Equal(Path.GetTempPath & "output2.wav", Extract(3000, 1000, False, 1, True))
        ' A second identical two-pass run gives the same output.
        Assert.Equal(Path.GetTempPath & "output2.wav", Extract(3000, 1000, False, 1, True))
        Assert.StartsWith("(first pass) ", Progress())
    End Sub

    <Fact>
    Public Sub TheFiltersAndBandRejectsShapeTheAudio()
        Dim format, rate, bits As Integer
        ' Loudness is the mean absolute sample value of the WAV file.
        Dim loudness = Function(file As String) ReadWav(file, format, rate, bits).Average(Function(s) Math.Abs(CDbl(s)))

        ' The same source audio passes through three settings: a 500–4000 pass band, a 2000–4000
        ' band reject, and that band reject with noFrequencyChange.
        Dim passed As Double = loudness(Extract(4000, 500, False, 1, False))
        Dim rejected As Double = loudness(Extract(4000, 2000, True, 1, False))
        Dim unchanged As Double = loudness(Extract(4000, 2000, True, 1, False, True))

        Assert.True(rejected < passed / 10, rejected & " against " & passed)
        Assert.True(unchanged > rejected * 10, unchanged & " against " & rejected)
    End Sub

    <Fact>
    Public Sub PtsTimesAreTurnedIntoFramesAtTheGivenRate()
        ' With the last two arguments, PTS times are turned into frames at 50 fps. The cuts at 2,
        ' 4 and 5 s become frames 100, 200 and 250.
        detector.StartDetection(Cuts, 400, "0.2", True, 50)

        Finished("DetectionFinished")
        Assert.Equal({100, 200, 250}, ReadFrames(Cuts & ".scd"))
    End Sub

    <Fact>
    Public Sub QuotesAndOptionTextStayOutOfTheCommand()
        ' A quote goes into the file name four characters before ".mkv", and text follows the
        ' threshold in the option. The cuts still come out unchanged, in the .scd beside the
        ' unquoted path.
        detector.StartDetection(Cuts.Insert(Cuts.Length - 6, """"), 175, "0.2"") vf null (")

        Assert.Equal(Cuts & ".scd", Finished("DetectionFinished"))
        Assert.Equal({50, 100, 125}, ReadFrames(Cuts & ".scd"))
    End Sub

    <Fact>
    Public Sub ACutAboveTheBarsMaximumIsReportedButKept()
        ' A maximum of 60 is below two of the cut frames. That raises LogError, yet all three
        ' frames are still written.
        detector.StartDetection(Cuts, 60, "0.2")

        Finished("DetectionFinished")
        Assert.True(Raised("LogError"))
        Assert.Equal({50, 100, 125}, ReadFrames(Cuts & ".scd"))
    End Sub

End Class
