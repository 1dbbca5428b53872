Public Class MovieTests

  ' A 320x240, 25 fps QuickTime movie that ffmpeg makes, losslessly, from three pictures: the movie, then the pictures.
  Private Shared ReadOnly Made As New Lazy(Of String())(
    Function()
      Dim folder As String = TempFolder()
      Dim frames() As String = Enumerable.Range(1, 3).Select(Function(f) Picture(Path.Combine(folder, "frame" & f & ".png"), 320, 240,
        Function(x, y) Color.FromArgb(((x + 8 * f) Mod 32) * 8, (y Mod 32) * 8, If(x < 160, 200, 40)))).ToArray()
      Dim movie As String = Encode("-framerate 25 -i """ & Path.Combine(folder, "frame%d.png") & """", Path.Combine(folder, "movie.mov"))
      Return {movie}.Concat(frames).ToArray()
    End Function)

  ' Makes a lossless QuickTime movie with ffmpeg from the input given.
  Private Shared Function Encode(ByVal input As String, ByVal movie As String) As String
    Dim ffmpeg As New ProcessStartInfo("ffmpeg", "-v error " & input & " -c:v qtrle -pix_fmt rgb24 """ & movie & """")
    ffmpeg.UseShellExecute = False
    Process.Start(ffmpeg).WaitForExit()
    Return movie
  End Function

  <Fact>
  Public Sub AMovieLoadsAndCompressesToAK17BesideItThatGivesItsFramesBack()
    Dim movie As String = Made.Value(0)
    Run(Sub(form, dialogs)
          dialogs.Files = {movie}
          form.loadQTMovie.PerformClick()
          Assert.Equal({"3", "25"}, {form.nbimages.Text, form.TextBoxFrameRate.Text})
          Assert.True(form.QTMovie.Visible)
          form.tol.Value = 0
          form.compression.PerformClick()
          Assert.Equal("OK", form.operation.Text)
          Dim k17 As New K17(movie.Replace(".mov", ".k17"))
          Assert.True(k17.WholeFileRead)
          Assert.Equal({320, 240, 3}, {k17.Width, k17.Height, k17.Frames})
          Assert.Null(k17.Mismatch(Made.Value.Skip(1).ToArray()))
        End Sub)
  End Sub

  <Fact>
  Public Sub AMovieDroppedOnTheNameBoxLoads()
    Dim movie As String = Made.Value(0)
    Run(Sub(form, dialogs)
          Dim drop As New DataObject(DataFormats.FileDrop, {movie})
          Raise(form.adressevideo, "OnDragDrop", New DragEventArgs(drop, 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
          Assert.Equal(movie.Replace(".mov", ""), form.adressevideo.Text)
          Assert.Equal("3", form.nbimages.Text)
          Assert.True(form.compression.Enabled)
        End Sub)
  End Sub

  ' A wide movie, whose 250 frames need room for 6000 tile positions each.
  <Fact>
  Public Sub AWideMovieOfMoreThan250FramesCompressesItsFirst250()
    Dim movie As String = Encode("-f lavfi -i color=c=gray:size=800x480:rate=25:duration=10.4", Path.Combine(TempFolder(), "long.mov"))
    Run(Sub(form, dialogs)
          dialogs.Files = {movie}
          form.loadQTMovie.PerformClick()
          Assert.Equal("250", form.nbimages.Text)
          form.compression.PerformClick()
          Assert.Equal("OK", form.operation.Text)
          Dim k17 As New K17(movie.Replace(".mov", ".k17"))
          Assert.Equal({800, 480, 250}, {k17.Width, k17.Height, k17.Frames})
        End Sub)
  End Sub

  <Fact>
  Public Sub AMovieThatNeedsMoreThan65000TilesStopsWithItsMessage()
    Dim movie As String = Encode("-f lavfi -i color=c=gray:size=320x240:rate=25:duration=2.4,noise=alls=100:allf=t", Path.Combine(TempFolder(), "noise.mov"))
    Run(Sub(form, dialogs)
          dialogs.Files = {movie}
          form.loadQTMovie.PerformClick()
          form.tol.Value = 0
          form.compression.PerformClick()
          Assert.Equal({"too much tiles"}, dialogs.Messages)
          Assert.Equal("Cancelled", form.operation.Text)
          Assert.False(File.Exists(movie.Replace(".mov", ".k17")))
        End Sub)
  End Sub

End Class
