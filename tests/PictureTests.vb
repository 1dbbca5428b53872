Public Class PictureTests

  ' Three 64x48 pictures, each with repeated tiles and tiles of its own; the left half is the same in all three.
  Private Shared Function Pictures() As String()
    Dim folder As String = TempFolder()
    Return Enumerable.Range(1, 3).Select(Function(f) Picture(Path.Combine(folder, "pic" & f & ".png"), 64, 48,
      Function(x, y) Color.FromArgb((x Mod 16) * 16, (y * 5 + If(x < 32, 0, f * 20)) Mod 256, If(x < 32, 40, x * f)))).ToArray()
  End Function

  ' Loads the pictures with the compression settings given, compresses them and reads the file written.
  Private Shared Function Compress(ByVal form As gp2x, ByVal dialogs As Dialogs, ByVal files() As String, ByVal rate As Integer, ByVal alpha As Boolean) As K17
    form.Reset.PerformClick()
    dialogs.Files = files
    form.charger.PerformClick()
    form.tol.Value = rate
    Raise(form.tol, "OnScroll", EventArgs.Empty)
    form.CheckBox1.Checked = alpha
    form.compression.PerformClick()
    Assert.Equal("OK", form.operation.Text)
    Return New K17(form.adressevideo.Text & ".k17")
  End Function

  <Fact>
  Public Sub PicturesLoadPlayAndCompressToAK17ThatGivesThemBack()
    Dim files() As String = Pictures()
    Dim first As String = files(0).Replace(".png", "")
    Run(Sub(form, dialogs)
          dialogs.Files = files
          form.charger.PerformClick()
          Assert.Equal("3", form.nbimages.Text)
          Assert.Equal(first, form.adressevideo.Text)
          Assert.Equal(New Size(64, 48), form.imag.Image.Size)

          Dim shown As New HashSet(Of String)
          form.bplay.PerformClick()
          For i As Integer = 1 To 30
            Pump(20) : shown.Add(form.nomimage.Text)
          Next
          For Each f As String In files
            Assert.Contains(f.Replace(".png", ""), shown)
          Next
          form.bpause.PerformClick()
          Dim paused As String = form.nomimage.Text
          Pump(200)
          Assert.Equal(paused, form.nomimage.Text)
          form.bstop.PerformClick()
          Assert.Equal(first, form.nomimage.Text)

          form.tol.Value = 0
          Raise(form.tol, "OnScroll", EventArgs.Empty)
          Assert.Equal("0", form.toll.Text)
          form.compression.PerformClick()
          Assert.Equal("OK", form.operation.Text)
          Dim k17 As New K17(first & ".k17")
          Assert.True(k17.WholeFileRead)
          Assert.Equal(2 * k17.MapWords, k17.MapBytes)
          Assert.Equal({17, 0, 64, 48, 0, 3}, {k17.Version, k17.Quality, k17.Width, k17.Height, k17.Alpha, k17.Frames})
          Assert.Equal(form.txtnbtiles.Text, CStr(k17.TileCount))
          Assert.Null(k17.Mismatch(files))
        End Sub)
  End Sub

  <Fact>
  Public Sub APictureOfAnInvalidSizeGivesItsMessages()
    Dim folder As String = TempFolder()
    Dim odd As String = Picture(Path.Combine(folder, "odd.png"), 65, 47, Function(x, y) Color.Gray)
    Dim large As String = Picture(Path.Combine(folder, "large.png"), 848, 480, Function(x, y) Color.Gray)
    Run(Sub(form, dialogs)
          dialogs.Files = {odd}
          form.charger.PerformClick()
          Assert.Equal({"invalid width: not a multiple of 8", "invalid height: not a multiple of 8"}, dialogs.Messages)
          dialogs.Messages.Clear()
          dialogs.Files = {large}
          form.charger.PerformClick()
          form.compression.PerformClick()
          Assert.Equal({"invalid size: larger than 840x480"}, dialogs.Messages)
          Assert.False(File.Exists(Path.Combine(folder, "large.k17")))
        End Sub)
  End Sub

  <Fact>
  Public Sub ASecondLoadCountsOnlyItsOwnPicturesAndALoadKeepsAtMost250()
    ' Named .bmp, out of the dialog's first filter, so that Mono's dialog makes no thumbnails of them.
    Dim folder As String = TempFolder()
    Dim many() As String = Enumerable.Range(1, 252).Select(Function(f) Picture(Path.Combine(folder, "many" & f & ".bmp"), 8, 8, Function(x, y) Color.Gray)).ToArray()
    Dim files() As String = Pictures()
    Run(Sub(form, dialogs)
          form.OpenFileDialog1.InitialDirectory = folder
          dialogs.Files = many.Select(AddressOf Path.GetFileName).ToArray()
          form.charger.PerformClick()
          Assert.Equal("250", form.nbimages.Text)
          dialogs.Files = files
          form.charger.PerformClick()
          Assert.Equal("3", form.nbimages.Text)
          form.tol.Value = 0
          form.compression.PerformClick()
          Dim k17 As New K17(form.adressevideo.Text & ".k17")
          Assert.Equal(3, k17.Frames)
          Assert.Null(k17.Mismatch(files))
        End Sub)
  End Sub

  <Fact>
  Public Sub AbortWritesNoFileAndAfterResetANewCompressionCoversEveryFrame()
    Dim files() As String = Pictures()
    Dim k17File As String = files(0).Replace(".png", ".k17")
    Run(Sub(form, dialogs)
          dialogs.Files = files
          form.charger.PerformClick()
          Dim user As EventHandler = Sub() If form.operation.Text = "compressing frame 1" Then form.abort.PerformClick()
          AddHandler form.operation.TextChanged, user
          form.compression.PerformClick()
          RemoveHandler form.operation.TextChanged, user
          Assert.Equal("Cancelled", form.operation.Text)
          Assert.False(File.Exists(k17File))

          Dim k17 As K17 = Compress(form, dialogs, files, 0, False)
          Assert.Equal(3, k17.Frames)
          Assert.Null(k17.Mismatch(files))
        End Sub)
  End Sub

  <Fact>
  Public Sub ATileThatRepeatsOrMirrorsAStoredOneIsMappedToItWithItsMirrorCode()
    ' Tiles 0 to 5 show one tile, whose pixels all differ, through mirror codes 0 to 5; tile 6 repeats it.
    Dim file As String = Picture(Path.Combine(TempFolder(), "mirrors.png"), 56, 8,
      Function(x, y)
        Dim s As Integer = K17.Mirror((x \ 8) Mod 6, x Mod 8, y)
        Return Color.FromArgb((s Mod 8) * 32, (s \ 8) * 32, 77)
      End Function)
    Run(Sub(form, dialogs)
          Dim k17 As K17 = Compress(form, dialogs, {file}, 0, False)
          Assert.Equal(2, k17.TileCount)
          For p As Integer = 0 To 6
            Assert.Equal(1, k17.Map(p, 0))
            Assert.Equal(p Mod 6, k17.Mirrors(p, 0))
          Next
          Assert.Null(k17.Mismatch({file}))
        End Sub)
  End Sub

  <Fact>
  Public Sub ToleranceZeroKeepsTilesOneLevelApartAndAHigherOneMergesThem()
    Dim file As String = Picture(Path.Combine(TempFolder(), "levels.png"), 16, 8,
      Function(x, y) Color.FromArgb(If(x < 8, 120, 121), 120, 120))
    Run(Sub(form, dialogs)
          Assert.Equal(3, Compress(form, dialogs, {file}, 0, False).TileCount)
          Dim merged As K17 = Compress(form, dialogs, {file}, 1, False)
          Assert.Equal(2, merged.TileCount)
          Assert.Equal(merged.Map(0, 0), merged.Map(1, 0))
        End Sub)
  End Sub

  <Fact>
  Public Sub WithAlphaOnTilesThatDifferOnlyInAlphaStayApart()
    Dim file As String = Picture(Path.Combine(TempFolder(), "alpha.png"), 16, 8,
      Function(x, y) Color.FromArgb(If(x < 8, 255, If(y < 4, 128, 32)), 255, 0, 255))
    Run(Sub(form, dialogs)
          Assert.Equal(2, Compress(form, dialogs, {file}, 0, False).TileCount)
          Dim k17 As K17 = Compress(form, dialogs, {file}, 0, True)
          Assert.Equal({1, 3}, {k17.Alpha, k17.TileCount})
          Assert.True(k17.WholeFileRead)
          Assert.Equal({15, 8, 2}, {k17.PixelAlpha(0, 0, 0), k17.PixelAlpha(0, 8, 0), k17.PixelAlpha(0, 8, 7)})
        End Sub)
  End Sub

End Class
