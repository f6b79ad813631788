''' <summary>
''' Videos and sounds made with ffmpeg's lavfi sources, once, in a folder of their own.
''' </summary>
Friend Module Media

    Friend ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "scenedetect-tests")

    ''' <summary>
    ''' 25 fps: red 2 s, blue 2 s, black 1 s, green 2 s (cuts at frames 50, 100 and 125; black from
    ''' 4 s to 5 s), with a 1000 Hz tone. MPEG-4 Part 2 rather than H.264, whose decoder threads
    ''' write debug lines into the middle of the select filter's lines.
    ''' </summary>
    Friend ReadOnly Property Cuts As String = Make("cuts.mkv", "-f lavfi -i color=c=red:s=160x120:r=25:d=2 -f lavfi -i color=c=blue:s=160x120:r=25:d=2 -f lavfi -i color=c=black:s=160x120:r=25:d=1 -f lavfi -i color=c=green:s=160x120:r=25:d=2 -f lavfi -i sine=frequency=1000:duration=7 -filter_complex ""[0][1][2][3]concat=n=4:v=1:a=0[v]"" -map ""[v]"" -map 4 -pix_fmt yuv420p -c:v mpeg4 -c:a pcm_s16le")

    Friend ReadOnly Property NoBlack As String = Make("noblack.mp4", "-f lavfi -i color=c=red:s=160x120:r=25:d=2 -pix_fmt yuv420p")

    ''' <summary>
    ''' Ten minutes of grey that changes every second: detection runs long enough to be cancelled.
    ''' </summary>
    Friend ReadOnly Property LongCuts As String = Make("long.mp4", "-f lavfi -i color=c=black:s=64x48:r=25:d=600 -vf ""geq=lum='64+128*mod(floor(T),2)':cb=128:cr=128"" -pix_fmt yuv420p")

    ''' <summary>
    ''' An 8-bit 22050 Hz WAV file.
    ''' </summary>
    Friend ReadOnly Property Tone8Bit As String = Make("tone8.wav", "-f lavfi -i sine=frequency=440:duration=2:sample_rate=22050 -acodec pcm_u8")

    Private Function Make(ByVal name As String, ByVal arguments As String) As String
        IO.Directory.CreateDirectory(Folder)
        Dim path As String = IO.Path.Combine(Folder, name)
        If Not IO.File.Exists(path) Then
            Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-y -loglevel error " & arguments & " """ & path & """") With {.UseShellExecute = False})
                p.WaitForExit()
            End Using
        End If
        Return path
    End Function

    Friend Function FfmpegRuns() As Boolean
        Return Process.GetProcessesByName("ffmpeg").Length > 0
    End Function

    ''' <summary>
    ''' The samples of a 16-bit PCM WAV file, after its fmt chunk's format, rate and bit count.
    ''' </summary>
    Friend Function ReadWav(ByVal path As String, ByRef format As Integer, ByRef rate As Integer, ByRef bits As Integer) As Short()
        Dim bytes() As Byte = IO.File.ReadAllBytes(path)
        format = BitConverter.ToInt16(bytes, 20)
        rate = BitConverter.ToInt32(bytes, 24)
        bits = BitConverter.ToInt16(bytes, 34)
        Dim data As Integer = Text.Encoding.ASCII.GetString(bytes).IndexOf("data") + 8
        Dim samples((bytes.Length - data) \ 2 - 1) As Short
        Buffer.BlockCopy(bytes, data, samples, 0, samples.Length * 2)
        Return samples
    End Function

End Module
