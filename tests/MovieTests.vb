Public Class MovieTests

  ' A 320x240, 25 fps QuickTime movie that ffmpeg makes, losslessly, from three pictures: the movie, then the pictures.
  Private Shared ReadOnly Made As New Lazy(Of String())(
    Function()
      Dim folder As String = TempFolder()
      Dim frames() As String = Enumerable.Range(1, 3).Select(Function(f) Picture(Path.Combine(folder, "frame" & f & ".png"), 320, 240,
        Function(x, y) Color.FromArgb(((x + 8 * f) Mod 32) * 8, (y Mod 32) * 8, If(x < 160, 200, 40)))).ToArray()
      Dim movie As String = Path.Combine(folder, "movie.mov")
      Dim ffmpeg As New ProcessStartInfo("ffmpeg", "-v error -framerate 25 -i """ & Path.Combine(folder, "frame%d.png") & """ -c:v qtrle -pix_fmt rgb24 """ & movie & """")
      ffmpeg.UseShellExecute = False
      Process.Start(ffmpeg).WaitForExit()
      Return {movie}.Concat(frames).ToArray()
    End Function)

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

End Class
