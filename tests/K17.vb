' Reads a .k17 file back as a player would: header, palette, tile map, mirror codes, then the tiles.
Friend Class K17

  Public Version, Quality, Alpha As Integer
  Public Width, Height, Frames, TileCount, Positions As Integer
  Public MapWords, MapBytes As Integer
  Public ReadOnly Palette(255) As Integer
  Public Map(,), Mirrors(,) As Integer
  Public ReadOnly Tiles As New List(Of Integer())
  Public ReadOnly TileAlphas As New List(Of Integer())
  Public WholeFileRead As Boolean

  Public Sub New(ByVal file As String)
    Using r As New BinaryReader(IO.File.OpenRead(file))
      Version = r.ReadByte() : Quality = r.ReadByte()
      Width = r.ReadUInt16() : Height = r.ReadUInt16()
      Alpha = r.ReadByte() : r.ReadByte()
      Frames = r.ReadUInt16() : TileCount = r.ReadUInt16()
      r.ReadInt32() : MapWords = r.ReadInt32()
      For i As Integer = 0 To 255
        Palette(i) = r.ReadUInt16()
      Next
      Positions = (Width \ 8) * (Height \ 8)
      ReDim Map(Positions - 1, Frames - 1), Mirrors(Positions - 1, Frames - 1)
      Dim mapStart As Long = r.BaseStream.Position
      For p As Integer = 0 To Positions - 1
        Dim runs As Integer = r.ReadUInt16()
        Dim repeats() As Byte = If(runs = 0, Enumerable.Repeat(CByte(0), Frames).ToArray(), r.ReadBytes(runs))
        If runs Mod 2 = 1 Then r.ReadByte() ' the byte that keeps the tile numbers on 16-bit words
        Dim f As Integer = 0
        For Each extra As Byte In repeats
          Dim t As Integer = r.ReadUInt16()
          For n As Integer = 0 To extra
            Map(p, f) = t : f += 1
          Next
        Next
      Next
      MapBytes = r.BaseStream.Position - mapStart
      For k As Integer = 0 To (Positions * Frames - 1) \ 5
        Dim codes As Integer = r.ReadUInt16()
        For j As Integer = 0 To 4
          Dim entry As Integer = 5 * k + j
          If entry < Positions * Frames Then Mirrors(entry Mod Positions, entry \ Positions) = (codes >> (12 - 3 * j)) And 7
        Next
      Next
      For t As Integer = 0 To TileCount - 1
        ReadTile(r)
      Next
      WholeFileRead = r.BaseStream.Position = r.BaseStream.Length
    End Using
  End Sub

  Private Function ReadColour(ByVal r As BinaryReader, ByVal fromPalette As Boolean) As Integer
    Return If(fromPalette, Palette(r.ReadByte()), r.ReadUInt16())
  End Function

  ' Tile byte: decode mode (0-3 RLE by rows or columns, without or with palette; 4-5 one colour;
  ' 6-7 64 pixels), one-alpha flag, alpha. Then the colours, then the alpha runs if alpha varies.
  Private Sub ReadTile(ByVal r As BinaryReader)
    Dim head As Integer = r.ReadByte(), mode As Integer = head And 7
    Dim colours(63), alphas(63) As Integer
    If mode >= 4 Then
      For i As Integer = 0 To 63
        colours(i) = If(mode < 6 And i > 0, colours(0), ReadColour(r, mode Mod 2 = 1))
      Next
    Else
      Dim k As Integer = 0
      Do While k < 64
        Dim v As Integer = r.ReadByte()
        Dim copies() As Integer = If(mode >= 2, {v >> 4, v And 15}, {v >> 5, (v >> 2) And 7})
        Dim paletted() As Boolean = If(mode >= 2, {True, True}, {(v And 2) <> 0, (v And 1) <> 0})
        For j As Integer = 0 To 1
          If k = 64 Then Exit For
          Dim c As Integer = ReadColour(r, paletted(j))
          For n As Integer = 0 To copies(j)
            colours(If(mode Mod 2 = 1, 8 * (k Mod 8) + k \ 8, k)) = c : k += 1
          Next
        Next
      Loop
    End If
    If Alpha = 1 And (head And 8) = 0 Then
      Dim a As Integer = 0
      Do While a < 64
        Dim v As Integer = r.ReadByte()
        For n As Integer = 0 To v >> 4
          alphas(a) = v And 15 : a += 1
        Next
      Loop
    Else
      For i As Integer = 0 To 63
        alphas(i) = head >> 4
      Next
    End If
    Tiles.Add(colours)
    TileAlphas.Add(alphas)
  End Sub

  ' Where the pixel (a, b) of a tile shown with a mirror code stands in the stored tile.
  Public Shared Function Mirror(ByVal code As Integer, ByVal a As Integer, ByVal b As Integer) As Integer
    Select Case code
      Case 0 : Return 8 * b + a
      Case 1 : Return 8 * b + 7 - a
      Case 2 : Return 8 * (7 - b) + a
      Case 3 : Return 8 * (7 - b) + 7 - a
      Case 4 : Return 8 * a + 7 - b
      Case Else : Return 8 * (7 - a) + 7 - b
    End Select
  End Function

  ' The tile pixel shown at (x, y) of a frame.
  Private Function Source(ByVal frame As Integer, ByVal x As Integer, ByVal y As Integer, ByRef tile As Integer) As Integer
    Dim p As Integer = (y \ 8) * (Width \ 8) + x \ 8
    tile = Map(p, frame)
    Return Mirror(Mirrors(p, frame), x Mod 8, y Mod 8)
  End Function

  Public Function Pixel(ByVal frame As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    Dim tile As Integer, i As Integer = Source(frame, x, y, tile)
    Return Tiles(tile)(i)
  End Function

  Public Function PixelAlpha(ByVal frame As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    Dim tile As Integer, i As Integer = Source(frame, x, y, tile)
    Return TileAlphas(tile)(i)
  End Function

  ' The first place where a frame differs from its picture, in 16-bit colour; Nothing where none does.
  Public Function Mismatch(ByVal pictures() As String) As String
    For frame As Integer = 0 To pictures.Length - 1
      Using bmp As New Bitmap(pictures(frame))
        For y As Integer = 0 To Height - 1
          For x As Integer = 0 To Width - 1
            If Pixel(frame, x, y) <> Colour16(bmp.GetPixel(x, y)) Then Return "frame " & frame & " at " & x & "," & y
          Next
        Next
      End Using
    Next
    Return Nothing
  End Function

End Class
