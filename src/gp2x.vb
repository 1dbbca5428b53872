Imports System.IO

''' <summary>
''' Windows form that turns a sequence of still images, or the frames of a QuickTime movie, into a
''' .k17 file. Every frame is cut into 8x8 tiles, and each tile is matched against a growing
''' dictionary of stored tiles under six orientations. The dictionary and a per-position, per-frame
''' tile map are then written out with 16-bit 565 colors, an optional 256-color palette and
''' run-length coding. All state lives in form-level fields shared by the steps below, so the call
''' order set by compression_Click matters.
''' </summary>
Public Class gp2x

  ''' <summary>
  ''' Upper bound on frames. It sizes images, the map arrays and the per-position run buffers, and
  ''' it caps the frame count taken from both file selection and movies.
  ''' </summary>
  Const MAX_FRAMES As Byte = 250
  ''' <summary>
  ''' Upper bound on dictionary tiles; tilesRLE stops adding tiles beyond it and aborts the run.
  ''' </summary>
  Const MAX_TILES As UInt16 = 65000
  ''' <summary>
  ''' Created only on the writing pass of fecrireK17; ecriture writes through it only when pass is
  ''' not 0.
  ''' </summary>
  Private bw As BinaryWriter

  ''' <summary>
  ''' 0 when frames come from the image files listed in images, 1 when they are pulled from QTMovie.
  ''' It selects the frame source in compression_Click and decides whether the playback buttons are
  ''' re-enabled.
  ''' </summary>
  Dim dataIsQT As Integer
  ''' <summary>
  ''' 1 when CheckBox1 is checked. Tiles must then have identical alpha to match, and ecrireTile
  ''' emits an alpha run stream for tiles whose alpha varies. The value is also written into the
  ''' file header.
  ''' </summary>
  Dim alpha As Byte = 0
  Dim imageplay As Int16
  Dim tileok As Integer
  ''' <summary>
  ''' tolerance is four times the slider value and bounds the per-pixel RGB distance (the sum of
  ''' three channel differences) used in tile matching. toleranceRLE is the slider value itself and
  ''' bounds run extension on the quantized 565 channels.
  ''' </summary>
  Dim tolerance, toleranceRLE As Byte
  Dim nbframes, fcourante As UShort
  Dim frameRate As Byte

  Dim numliste As Short
  Dim idem, fini, annulation As Boolean
  Dim extra As Integer

  ''' <summary>
  ''' File paths of the selected still images, indexed by frame.
  ''' </summary>
  Dim images(MAX_FRAMES) As String
  ''' <summary>
  ''' Tile index for every tile position of every frame, stored frame-major: tile (tileX, tileY) of
  ''' frame f sits at tileY*nbtilesx + tileX + nbtilesxy*f. 105*60 is the tile count of the largest
  ''' accepted 840x480 frame.
  ''' </summary>
  Dim map_bin(105 * 60 * MAX_FRAMES) As UInt16
  ''' <summary>
  ''' Orientation code 0..5 chosen by comparertilesRLE, for the same positions as map_bin.
  ''' </summary>
  Dim mapMirroirs(105 * 60 * MAX_FRAMES) As Byte

  Dim onetile(64) As System.Drawing.Color
  Dim oneTileCopies(64) As Byte
  Dim onetile_R(8, 8), onetile_G(8, 8), onetile_B(8, 8) As Int16

  ''' <summary>
  ''' Full-frame red, green, blue and alpha planes indexed (x, y), filled by scannerImageRLE and
  ''' sized for the 840x480 limit checked in compression_Click.
  ''' </summary>
  Dim imageR(840, 480), imageV(840, 480), imageB(840, 480), imageA(840, 480) As Int16

  ''' <summary>
  ''' Tile currently being matched: 64 pixels in row order (index x + 8*y) at full 8-bit precision.
  ''' </summary>
  Dim onetileAR(64) As Int16
  Dim onetileAV(64) As Int16
  Dim onetileAB(64) As Int16
  Dim onetileAA(64) As Int16

  Dim onetileBR(64) As Int16
  Dim onetileBV(64) As Int16
  Dim onetileBB(64) As Int16
  Dim onetileBA(64) As Int16

  Dim oneTilePix16(64) As Integer

  ''' <summary>
  ''' Per-dictionary-tile encoding decisions filled by calculsRLE and ecrireTile. They record the
  ''' run order (sensRLE 0 for rows, 1 for columns), the run count, byte estimates for the run and
  ''' plain forms, palette coverage, and the constant-color and constant-alpha flags. maxCopies is
  ''' the highest stored run count: 7 with 3-bit counts, 15 with 4-bit counts.
  ''' </summary>
  Structure s_tile
    Dim palOne As Integer
    Dim coulOne As Integer
    Dim sensRLE As Integer
    Dim maxCopies As Integer
    Dim tailleRLE As Integer
    Dim tailleNonRLE As Integer
    Dim nbRLE As Integer
    Dim alphaOne As Integer
    Dim isRLE As Integer
    Dim palOneNoRLE As Integer
    Dim noPal As Integer
  End Structure

  Dim tile() As s_tile
  Dim oneTPal(64) As Byte

  ''' <summary>
  ''' Dictionary tiles. The first set holds 8-bit channels used for matching. The 16 set holds the
  ''' same pixels quantized to 5-bit red and blue, 6-bit green and 4-bit alpha, used for run coding
  ''' and output. Entry 0 is the all-zero tile seeded by amorcer_tilesRLE.
  ''' </summary>
  Dim tilesR(69800, 64), tilesV(69800, 64), tilesB(69800, 64), tilesA(69800, 64) As Int16
  Dim tilesR16(69800, 64), tilesV16(69800, 64), tilesB16(69800, 64), tilesA16(69800, 64) As Int16
  ''' <summary>
  ''' Per-tile R, G and B sums over 64 pixels, used as a quick reject before the pixel comparison.
  ''' Each sum is at most 64*255 = 16320, so it fits in Int16.
  ''' </summary>
  Dim tileM(69800, 3), oneTileM(3) As Int16

  Dim position As Byte
  Dim Couleur As Color

  Dim i, ii, nbtiles As Integer
  Dim iii As Long
  Dim tmp As Int16

  Dim adresseimage, nomvideo As String

  Dim dimx, dimy As Integer
  Dim nbtilesx, nbtilesy, nbtilesxy As Integer
  Dim xx, yy As Integer
  Dim tilesWH As Int16

  Dim totalTiles As UShort
  ''' <summary>
  ''' Byte count of the map section accumulated by ecrireMap; it is halved before going into the
  ''' header.
  ''' </summary>
  Dim tailleMap As Integer

  Dim x, y As Byte

  Dim indexRLE, indexCopies As Integer
  Dim repetition As Byte

  Dim colorA, colorB, colorA15, colorB15 As Integer
  Dim copies As Byte
  Dim Ra, Va, Ba, Rb, Vb, Bb As Int16
  Dim diffR, diffV, diffB As Int16

  Dim indexA, indexB As Byte
  Dim totalRLE As Integer
  Dim copiesRLE(MAX_TILES * 64) As Byte
  Dim couleurs(MAX_TILES * 64) As Integer
  Dim pairCop As Boolean
  Dim oneTileCop(64) As Integer
  Dim oneTileCou16(64) As UInt16

  ''' <summary>
  ''' Histogram indexed by 16-bit 565 color (65535 is the largest value and fits) that counts how
  ''' many runs start with each color across all tiles. calculsRLE pass 1 fills it and calculTopCoul
  ''' reduces it to the palette.
  ''' </summary>
  Dim topCoul(MAX_TILES + 1000) As Integer
  ''' <summary>
  ''' Up to 256 colors chosen by calculTopCoul. A color equal to an entry is written as a one-byte
  ''' index instead of a two-byte color.
  ''' </summary>
  Dim palette(256) As Integer

  ''' <summary>
  ''' Byte count of the tile section, accumulated during pass 0 of fecrireK17 and written into the
  ''' header on pass 1.
  ''' </summary>
  Dim tailleTiles As Integer


  ''' <summary>
  ''' Accepts file drops on the path box so that DragDrop receives them.
  ''' </summary>
  Private Sub adressevideo_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles adressevideo.DragEnter
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.All
  End Sub

  ''' <summary>
  ''' The first dropped file is treated as a movie: it becomes the QTMovie URL and chargerQuicktime
  ''' reads its size and frame count.
  ''' </summary>
  Private Sub adressevideo_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles adressevideo.DragDrop

    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      Dim files() As String

      files = e.Data.GetData(DataFormats.FileDrop)
      For n As Integer = 0 To files.Length - 1

      Next n
      adressevideo.Text = GetDossier(files(0), True)

    End If
    QTMovie.URL = e.Data.GetData(DataFormats.FileDrop)(0)
    dataIsQT = 1
    chargerQuicktime()
  End Sub

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub


  ''' <summary>
  ''' Loads up to MAX_FRAMES selected files as frames, in dialog order, shows the first, and derives
  ''' the tile grid from its size. A width or height that is not a multiple of 8 only produces a
  ''' warning.
  ''' </summary>
  Private Sub charger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles charger.Click

    OpenFileDialog1.Title = "load a sequence of bitmaps"
    OpenFileDialog1.Filter = "Fichiers *.png|*.png|Fichiers *.bmp|*.bmp|Fichiers *.jpg|*.jpg|Fichiers *.gif|*.gif|Tous les fichiers|*.*"
    OpenFileDialog1.Multiselect = True

    Dim w, h As Integer

    If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

      If OpenFileDialog1.FileNames Is Nothing = False Then

        ' nbframes ends as the count actually copied, so selecting more than 250 files keeps only
        ' the first 250.
        For w = 0 To Math.Min(OpenFileDialog1.FileNames.Length, MAX_FRAMES) - 1
          images(w) = OpenFileDialog1.FileNames(w)
          nbframes = w + 1
        Next w
        dataIsQT = 0
      Else
        images(0) = OpenFileDialog1.FileName
      End If

    Else : Exit Sub
    End If

    nomvideo = GetFileName(images(0), True)
    adressevideo.Text = GetDossier(images(0), True)
    bplay.Visible = True
    bpause.Visible = True
    bstop.Visible = True

    imag.Image = System.Drawing.Bitmap.FromFile(images(0))

    dimx = imag.Width
    dimy = imag.Height

    ' The / operator yields a Double that is rounded when stored in the Integer. So 324/8 = 40.5
    ' becomes 40 (banker's rounding) and 328/8 gives 41, and some edge pixels fall outside every
    ' tile.
    nbtilesx = imag.Width / 8
    nbtilesy = imag.Height / 8

    If nbtilesx * 8 <> dimx Then
      MsgBox("invalid width: not a multiple of 8")
    End If

    If nbtilesy * 8 <> dimy Then
      MsgBox("invalid height: not a multiple of 8")
    End If
    Me.Width = 330 + imag.Width + 10 + 8
    nbtilesxy = nbtilesx * nbtilesy
    nbimages.Text = nbframes
    QTMovie.Visible = False
    compression.Enabled = True
    Reset.Enabled = True

  End Sub

  ''' <summary>
  ''' Initial state: nothing is loaded and compression stays disabled until a source is chosen.
  ''' tile() gets MAX_TILES + 1 entries.
  ''' </summary>
  Private Sub gp2x_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    dataIsQT = 0
    numliste = 0
    fini = False
    imageplay = 0
    tilesWH = 1200
    Reset.Enabled = False
    QTMovie.Visible = False
    compression.Enabled = False
    abort.Enabled = False
    Radio320.Visible = False
    Radio640.Visible = False
    ReDim tile(MAX_TILES)

  End Sub
#Region "fonctions"

  ''' <summary>
  ''' Advances numliste and sets the progress bar to a percentage: with nbframes 10, numliste 5
  ''' gives 50. Once numliste reaches nbframes it sets fini instead of naming the next image.
  ''' </summary>
  Private Sub fsuite()
    numliste = numliste + 1
    tmp = numliste / nbframes * 100
    If tmp < 101 Then barretotal.Value = tmp
    If numliste < nbframes Then
      nomimage.Text = GetFileName(images(numliste), True)
    Else
      fini = True
    End If
  End Sub

  ''' <summary>
  ''' Puts the form into compression mode by disabling every control except abort. It clears the
  ''' abort flags and the frame counter, and sets the dictionary count to 1 because tile 0 is the
  ''' seeded tile. It also derives both tolerances: slider 3 gives tolerance 12 and toleranceRLE 3.
  ''' </summary>
  Private Sub start()
    annulation = False
    fini = False
    bplay.Enabled = False
    bpause.Enabled = False
    bstop.Enabled = False
    charger.Enabled = False
    loadQTMovie.Enabled = False
    adressevideo.Enabled = False
    compression.Enabled = False
    Reset.Enabled = False
    abort.Enabled = True
    CheckBox1.Enabled = False
    fcourante = 0
    totalTiles = 1
    tolerance = tol.Value * 4
    toleranceRLE = tol.Value
    extra = 0
    barretotal.Value = 0
  End Sub

 ''' <summary>
 ''' Drives the whole encode. Frames are read one by one into the planes, tiled and matched into the
 ''' dictionary. The palette is then built and the file written twice: first counting sizes (pass
 ''' 0), then writing (pass 1), because the header written at the start of pass 1 needs tailleTiles
 ''' and tailleMap from pass 0.
 ''' </summary>
 Private Sub compression_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles compression.Click

    ' Checked before start, so a rejected size leaves the controls untouched.
    If dimx > 840 Or dimy > 480 Then
      MsgBox("invalid size: larger than 840x480") : Exit Sub
    End If
    start()
    amorcer_tilesRLE()

    ' Image-file source. DoEvents lets abort clicks and repaints through between frames. The loop
    ' ends after frame nbframes-1, or when fini is set by abort or by dictionary overflow in
    ' tilesRLE.
    If dataIsQT = 0 Then
      fcourante = 0
      Do While fcourante <= MAX_FRAMES
        imag.Image = System.Drawing.Bitmap.FromFile(images(fcourante))
        nomimage.Text = GetFileName(images(fcourante), True)
        operation.Text = "compressing frame " & (fcourante + 1)
        barretotal.Value = (fcourante + 1) / nbframes * 100
        Application.DoEvents()
        scannerImageRLE(imag.Image)
        tilesRLE(fcourante)
        If fini Then Exit Do 'par exemple si on a dépassé le nombre maxi de tiles.
        If (fcourante + 1) = nbframes Then Exit Do
        fcourante = fcourante + 1
      Loop
    Else
      ' Movie source: each frame at QTMovie's current time is copied to the clipboard and read
      ' back as the bitmap, then the movie steps one frame. Rewind makes the movie start frame 0.
      QTMovie.Movie.Rewind()
      QTMovie.Visible = False
      fcourante = 0
      Do While fcourante <= MAX_FRAMES
        QTMovie.Movie.CopyFrame(QTMovie.Movie.Time)
        imag.Image = Clipboard.GetImage
        nomimage.Text = GetFileName(images(fcourante), True)
        operation.Text = "compressing frame " & (fcourante + 1)
        barretotal.Value = (fcourante + 1) / nbframes * 100
        Application.DoEvents()
        scannerImageRLE(imag.Image)
        tilesRLE(fcourante)
        If fini Then Exit Do 'par exemple si on a dépassé le nombre maxi de tiles.
        If (fcourante + 1) = nbframes Then Exit Do
        QTMovie.Movie.Step(1)
        fcourante = fcourante + 1
      Loop
    End If

    If annulation = False Then

      ' Must run before both write passes, since calculsRLE passes 2, 3 and 5 and paletteDeCouleur
      ' read the palette it builds.
      calculTopCoul()
      operation.Text = "calculating file size"
      Application.DoEvents()
      fecrireK17(GetDossier(adressevideo.Text, True) + ".k17", 0)  '0 = calcul des dimensions
      operation.Text = "writting .k17 file"
      Application.DoEvents()
      fecrireK17(GetDossier(adressevideo.Text, True) + ".k17", 1)
      operation.Text = "OK"

    Else
      operation.Text = "Cancelled"
    End If

    adressevideo.Enabled = True

    If dataIsQT = 0 Then
      bplay.Enabled = True
      bpause.Enabled = True
      bstop.Enabled = True
    End If

    Reset.Enabled = True
    abort.Enabled = False
    CheckBox1.Enabled = True
    fcourante = 0
    txtnbtiles.Text = totalTiles

  End Sub

#Region "recherche de la tuile la + ressemblante"
#Region "compression RLE"

  ''' <summary>
  ''' Seeds dictionary entry 0 as an all-zero tile with zero sums and sets totalTiles to 1. New
  ''' tiles are therefore appended from index 1, and tiles close to zero RGB (and zero alpha when
  ''' alpha is on) match entry 0.
  ''' </summary>
  Private Sub amorcer_tilesRLE()
    For i = 0 To 64 - 1
      tilesR(0, i) = 0
      tilesV(0, i) = 0
      tilesB(0, i) = 0
      tilesA(0, i) = 0
      tilesR16(0, i) = 0
      tilesV16(0, i) = 0
      tilesB16(0, i) = 0
      tilesA16(0, i) = 0
    Next i
    map_bin(0) = 0
    mapMirroirs(0) = 0
    totalTiles = 1
    tileM(0, 0) = 0
    tileM(0, 1) = 0
    tileM(0, 2) = 0
  End Sub

  ''' <summary>
  ''' Copies each pixel of the frame into the four planes with GetPixel over dimx by dimy; the
  ''' bitmap must be at least that large.
  ''' </summary>
  Private Sub scannerImageRLE(ByRef monBitmap As Bitmap)

    Dim currx, curry As Short

    For curry = 0 To dimy - 1
      For currx = 0 To dimx - 1
        Couleur = monBitmap.GetPixel(currx, curry)
        imageR(currx, curry) = Couleur.R
        imageV(currx, curry) = Couleur.G
        imageB(currx, curry) = Couleur.B
        imageA(currx, curry) = Couleur.A
      Next currx
    Next curry
  End Sub

  ''' <summary>
  ''' Sums each channel of the current tile into oneTileM for the average-color pre-check in
  ''' comparertilesRLE.
  ''' </summary>
  Private Sub calculTileM()
    oneTileM(0) = 0 : oneTileM(1) = 0 : oneTileM(2) = 0
    For j As Integer = 0 To 63
      oneTileM(0) += onetileAR(j)
      oneTileM(1) += onetileAV(j)
      oneTileM(2) += onetileAB(j)
    Next
  End Sub

  ''' <summary>
  ''' For each 8x8 block in row order, copies the block into the onetileA arrays and scans the
  ''' dictionary from entry 0. It takes the first stored tile that matches in any orientation, not
  ''' the closest one. If nothing matches, the block is appended with orientation 0 and a quantized
  ''' copy: red 200 becomes 25, green 200 becomes 50, alpha 200 becomes 12.
  ''' </summary>
  Private Sub tilesRLE(ByVal frame As Short)
    Dim x1, y1 As Integer
    For tileY As Byte = 0 To nbtilesy - 1
      Application.DoEvents()
      For tileX As Byte = 0 To nbtilesx - 1
        x1 = tileX * 8
        y1 = tileY * 8
        For y = 0 To 7
          For x = 0 To 7
            onetileAR(x + (8 * y)) = imageR(x1 + x, y1 + y)
            onetileAV(x + (8 * y)) = imageV(x1 + x, y1 + y)
            onetileAB(x + (8 * y)) = imageB(x1 + x, y1 + y)
            onetileAA(x + (8 * y)) = imageA(x1 + x, y1 + y)
          Next x
        Next y
        calculTileM()
        ' 255 means no match yet; comparertilesRLE sets it to 0..5 on success.
        position = 255
        For ii = 0 To totalTiles - 1
          comparertilesRLE(ii)
          If position < 255 Then
            map_bin(tileY * nbtilesx + tileX + nbtilesxy * frame) = ii
            mapMirroirs(tileY * nbtilesx + tileX + nbtilesxy * frame) = position
            Exit For
          End If
        Next
        ' When the scan finds nothing, the For loop leaves ii equal to totalTiles, so the map
        ' entry below points at the slot being filled.
        If position = 255 And totalTiles <= MAX_TILES Then
          For x = 0 To 64 - 1
            tilesR(totalTiles, x) = onetileAR(x)
            tilesV(totalTiles, x) = onetileAV(x)
            tilesB(totalTiles, x) = onetileAB(x)
            tilesA(totalTiles, x) = onetileAA(x)
            tilesR16(totalTiles, x) = Int(onetileAR(x) / 8)
            tilesV16(totalTiles, x) = Int(onetileAV(x) / 4)
            tilesB16(totalTiles, x) = Int(onetileAB(x) / 8)
            tilesA16(totalTiles, x) = Int(onetileAA(x) / 16)
          Next x
          tileM(totalTiles, 0) = oneTileM(0)
          tileM(totalTiles, 1) = oneTileM(1)
          tileM(totalTiles, 2) = oneTileM(2)
          map_bin(tileY * nbtilesx + tileX + nbtilesxy * frame) = ii
          mapMirroirs(tileY * nbtilesx + tileX + nbtilesxy * frame) = 0
          totalTiles += 1
        End If
      Next tileX
    Next tileY
    ' Projects the final dictionary size linearly: 500 tiles after 2 frames of 100 gives 25000.
    Label1.Text = "expected: " & Int(totalTiles / (frame + 1) * nbframes)
    txtnbtiles.Text = totalTiles
    ' Overflow sets both fini and annulation, so compression_Click stops reading frames and skips
    ' writing the file.
    If totalTiles > MAX_TILES Then
      MsgBox("too much tiles") : fini = True : annulation = True
    Else
    End If

  End Sub

  ''' <summary>
  ''' RGB distance between pixel a of the current tile and pixel b of a stored tile, as the sum of
  ''' absolute channel differences (0..765).
  ''' </summary>
  Private Function AbsPixels(ByVal tile As Integer, ByVal a As Byte, ByVal b As Byte) As Integer
    Return Math.Abs(onetileAR(a) - tilesR(tile, b)) _
    + Math.Abs(onetileAV(a) - tilesV(tile, b)) _
      + Math.Abs(onetileAB(a) - tilesB(tile, b))
  End Function

  ''' <summary>
  ''' Tests one stored tile against the current tile and, on a match, sets position to the
  ''' orientation code. With alpha on, alpha must be identical pixel by pixel. Each channel sum may
  ''' then differ by at most tolerance*64, an average of tolerance per pixel. Six pixel mappings are
  ''' tried together; each survives only while every pixel's distance stays within tolerance, and
  ''' the scan exits once all six have failed.
  ''' </summary>
  Private Sub comparertilesRLE(ByVal tile As Integer)

    Dim D0, D1, D2, D3, D4, D5 As Integer
    Dim flipNonH, flipNonV, flipNonHV, flip90, flipR, flipZ As Byte
    Dim H, V, HV, R1, R2, R3, R5 As Integer
    Dim a, b, p As Byte

    If alpha = 1 Then
      For p = 0 To 63
        If onetileAA(p) <> tilesA(tile, p) Then Exit Sub
      Next
    End If

    If Math.Abs(oneTileM(0) - tileM(tile, 0)) > tolerance * 64 Then Exit Sub
    If Math.Abs(oneTileM(1) - tileM(tile, 1)) > tolerance * 64 Then Exit Sub
    If Math.Abs(oneTileM(2) - tileM(tile, 2)) > tolerance * 64 Then Exit Sub

    ' A flag of 1 means the mapping is still viable. For current pixel (a, b) = (column, row), the
    ' stored index compared is: code 0 p itself, 1 column 7-a, 2 row 7-b, 3 both reversed, 4
    ' 8*a+7-b, 5 8*(7-a)+7-b.
    flipNonH = 1 : flipNonV = 1 : flipR = 1 : flipNonHV = 1 : flip90 = 1 : flipZ = 1

    H = 0 : V = 0 : R3 = 0 : HV = 0 : R1 = 0 : R2 = 0

    For b = 0 To 7
      For a = 0 To 7
        p = 8 * b + a

        If flipNonH = 1 Then
          D2 = AbsPixels(tile, p, p)
          If D2 <= tolerance Then H = H + D2 Else flipNonH = 0
        End If

        If flipNonV = 1 Then
          D0 = AbsPixels(tile, p, 8 * b + 7 - a)
          V = V + D0 : If D0 > tolerance Then flipNonV = 0
        End If

        If flipR = 1 Then
          D5 = AbsPixels(tile, p, 8 * (7 - b) + a)
          R3 = R3 + D5 : If D5 > tolerance Then flipR = 0
        End If

        If flipNonHV = 1 Then
          D1 = AbsPixels(tile, p, 8 * (7 - b) + 7 - a)
          HV = HV + D1 : If D1 > tolerance Then flipNonHV = 0
        End If

        If flip90 = 1 Then
          D3 = AbsPixels(tile, p, 8 * a + 7 - b)
          R1 = R1 + D3 : If D3 > tolerance Then flip90 = 0
        End If

        If flipZ = 1 Then
          D4 = AbsPixels(tile, p, 8 * (7 - a) + 7 - b)
          R2 = R2 + D4 : If D4 > tolerance Then flipZ = 0
        End If

        If flipNonH + flipNonV + flipR + flipNonHV + flip90 + flipZ = 0 Then Exit Sub
      Next a
    Next b

    ' 48960 is 64*765, the largest possible summed distance, so any survivor beats it. Each later
    ' test multiplies R5 by its flag, so a failed mapping compares against 0 and can never win.
    ' Among survivors the smallest total wins, and ties go to the lower code: H = 120, V = 80 with
    ' the rest failed gives position 1.
    R5 = 48960
    If flipNonH = 1 Then position = 0 : R5 = H
    If V < R5 * flipNonV Then position = 1 : R5 = V
    If R3 < R5 * flipR Then position = 2 : R5 = R3
    If HV < R5 * flipNonHV Then position = 3 : R5 = HV
    If R1 < R5 * flip90 Then position = 4 : R5 = R1
    If R2 < R5 * flipZ Then position = 5 : R5 = R2

  End Sub

  ''' <summary>
  ''' Preview playback: shows images(imageplay) and steps to the next, wrapping to 0 after the last
  ''' frame.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    nomimage.Text = GetFileName(images(imageplay), True)
    imag.Image = System.Drawing.Bitmap.FromFile(images(imageplay))
    imageplay = imageplay + 1
    If imageplay > nbframes - 1 Then imageplay = 0
  End Sub

  Private Sub bplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bplay.Click
    fplay()
  End Sub

  Private Sub bpause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bpause.Click
    fpause()
  End Sub

  Private Sub bstop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bstop.Click
    fstop()
  End Sub

  Private Sub fplay()
    Timer1.Enabled = True
  End Sub

  Private Sub fpause()
    Timer1.Enabled = False
  End Sub

  ''' <summary>
  ''' Stops playback and returns the preview to the first frame.
  ''' </summary>
  Private Sub fstop()
    Timer1.Enabled = False
    imageplay = 0
    nomimage.Text = GetFileName(images(imageplay), True)
    imag.Image = System.Drawing.Bitmap.FromFile(images(imageplay))
  End Sub

  ''' <summary>
  ''' Only echoes the value; the tolerances are read from the slider in start.
  ''' </summary>
  Private Sub tol_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tol.Scroll
    toll.Text = tol.Value
  End Sub

  Private Sub adressevideo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    nomvideo = GetFileName(adressevideo.Text, True)

  End Sub

#End Region
#End Region
#Region "encodage tiles RLE"

  'appeler 2 fois cette fonction : une fois pour calculer les dimensions, une fois pour sauver le fichier.
  '.k17 V17 : on utilise 4 bits pour le nb de copies et 4 bits pour la palette. on met tout ça dans 1 octet.

  Private Function calculsRLE(ByVal t As Integer, ByVal pass As Byte) As Integer

    ' Multi-pass encoder for dictionary tile t on its quantized pixels. Pass 0 picks the run
    ' order, 1 counts run colors into topCoul, 2 builds the runs and sizes the run form, 3
    ' compares against the plain form, 4 rebuilds the runs and 5 flags palette colors. Passes
    ' share oneTilePix16, oneTileCou16, oneTileCop and oneTPal, so pass 1 must follow pass 0, and
    ' passes 3 and 5 must follow pass 2, for the same t.
    Dim index As Integer
    Dim nbCouleurs, nbCou, indexCou As Integer
    Dim nbCopies As Integer
    Dim i1, i2, i3, i4 As Integer
    Dim index2 As Integer

    If pass = 0 Then 'recherche des copies 

      Dim tailleRLE1 As Integer
      Dim tailleRLE0 As Integer

      ' Runs hold at most maxCopies + 1 = 8 pixels here, so the stored count (length minus 1) fits
      ' in 3 bits.
      tile(t).maxCopies = 7

      tailleRLE0 = 0 : tailleRLE1 = 0

      tile(t).palOne = 0
      tile(t).noPal = 0

      ' Packs the quantized channels as 565: R16 31, G16 63, B16 31 give 63488 + 2016 + 31 =
      ' 65535.
      For w As Integer = 0 To 64 - 1
        oneTilePix16(w) = 2048 * tilesR16(t, w) + 32 * tilesV16(t, w) + tilesB16(t, w)
        oneTileCop(w) = 0
        oneTPal(w) = 0
      Next

      index = 0
      ' Row-order run count. A run extends while the next pixel's summed quantized difference from
      ' the run's first pixel, not its neighbour, stays within toleranceRLE. nbCopies 0 always
      ' passes, so each run advances index by 1..8.
      Do While index < 64 'passer à la couleur non comptée
        For nbCopies = 0 To tile(t).maxCopies
          If index + nbCopies = 64 Then Exit For
          diffR = Math.Abs(tilesR16(t, index + nbCopies) - tilesR16(t, index))
          diffV = Math.Abs(tilesV16(t, index + nbCopies) - tilesV16(t, index))
          diffB = Math.Abs(tilesB16(t, index + nbCopies) - tilesB16(t, index))
          If diffR + diffV + diffB > toleranceRLE Then Exit For
        Next nbCopies
        index = index + nbCopies
        tailleRLE0 = tailleRLE0 + 1
      Loop
      index = 0
      ' Same count in column order: k maps to its transposed index 8*(k mod 8) + k\8, so k = 1
      ' gives 8 and k = 10 gives 17.
      Do While index < 64 'passer à la couleur non comptée
        For nbCopies = 0 To tile(t).maxCopies
          If index + nbCopies = 64 Then Exit For
          i1 = Int((index + nbCopies) / 8) : i2 = (index + nbCopies) - (8 * i1) : i3 = (8 * i2) + i1
          i4 = Int(index / 8) : i1 = index - (8 * i4) : i2 = (8 * i1) + i4
          diffR = Math.Abs(tilesR16(t, i3) - tilesR16(t, i2))
          diffV = Math.Abs(tilesV16(t, i3) - tilesV16(t, i2))
          diffB = Math.Abs(tilesB16(t, i3) - tilesB16(t, i2))
          If diffR + diffV + diffB > toleranceRLE Then Exit For
        Next nbCopies
        index = index + nbCopies
        tailleRLE1 = tailleRLE1 + 1
      Loop
      ' Column order is chosen only when it gives strictly fewer runs; ties keep row order.
      tile(t).sensRLE = 0
      tile(t).nbRLE = tailleRLE0
      If tailleRLE1 < tailleRLE0 Then tile(t).sensRLE = 1 : tile(t).nbRLE = tailleRLE1

    End If

    ' Replays the chosen order and counts only the color at each run's start, so topCoul weighs
    ' colors by how many runs they would cost. In column order the last statement of the inner
    ' loop leaves i2 as the transposed index of the run start, which is why i2 is read after the
    ' loop.
    If pass = 1 Then

      If tile(t).sensRLE = 0 Then
        index = 0
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            diffR = Math.Abs(tilesR16(t, index + nbCopies) - tilesR16(t, index))
            diffV = Math.Abs(tilesV16(t, index + nbCopies) - tilesV16(t, index))
            diffB = Math.Abs(tilesB16(t, index + nbCopies) - tilesB16(t, index))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          topCoul(oneTilePix16(index)) = topCoul(oneTilePix16(index)) + 1
          index = index + nbCopies
        Loop
      End If

      If tile(t).sensRLE = 1 Then
        index = 0
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            Dim ni1 As Integer
            ni1 = Int((index + nbCopies) / 8) : i2 = (index + nbCopies) - (8 * ni1) : i3 = (8 * i2) + ni1
            i4 = Int(index / 8) : i1 = index - (8 * i4) : i2 = (8 * i1) + i4
            diffR = Math.Abs(tilesR16(t, i3) - tilesR16(t, i2))
            diffV = Math.Abs(tilesV16(t, i3) - tilesV16(t, i2))
            diffB = Math.Abs(tilesB16(t, i3) - tilesB16(t, i2))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          topCoul(oneTilePix16(i2)) = topCoul(oneTilePix16(i2)) + 1
          index = index + nbCopies
        Loop
      End If

    End If

    ' Stores each run as its first pixel's color (oneTileCou16) and its length minus one
    ' (oneTileCop). tailleRLE starts as one control byte per two runs plus one byte per run color:
    ' 9 runs give 5 + 9 = 14. Each run color missing from the palette adds a byte for its two-byte
    ' form.
    If pass = 2 Then

      For w As Integer = 0 To 64 - 1
        oneTilePix16(w) = 2048 * tilesR16(t, w) + 32 * tilesV16(t, w) + tilesB16(t, w)
        oneTileCop(w) = 0
        oneTPal(w) = 0
      Next

      index2 = 0
      tile(t).nbRLE = 0
      tile(t).maxCopies = 7

      If tile(t).sensRLE = 0 Then
        index = 0
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            diffR = Math.Abs(tilesR16(t, index + nbCopies) - tilesR16(t, index))
            diffV = Math.Abs(tilesV16(t, index + nbCopies) - tilesV16(t, index))
            diffB = Math.Abs(tilesB16(t, index + nbCopies) - tilesB16(t, index))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          oneTileCou16(index2) = oneTilePix16(index)
          oneTileCop(index2) = nbCopies - 1
          index2 = index2 + 1 : tile(t).nbRLE = tile(t).nbRLE + 1
          index = index + nbCopies
        Loop
      End If

      If tile(t).sensRLE = 1 Then
        index = 0
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            Dim ni1 As Integer
            ni1 = Int((index + nbCopies) / 8) : i2 = (index + nbCopies) - (8 * ni1) : i3 = (8 * i2) + ni1
            i4 = Int(index / 8) : i1 = index - (8 * i4) : i2 = (8 * i1) + i4
            diffR = Math.Abs(tilesR16(t, i3) - tilesR16(t, i2))
            diffV = Math.Abs(tilesV16(t, i3) - tilesV16(t, i2))
            diffB = Math.Abs(tilesB16(t, i3) - tilesB16(t, i2))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          oneTileCou16(index2) = oneTilePix16(i2)
          oneTileCop(index2) = nbCopies - 1
          index2 = index2 + 1 : tile(t).nbRLE = tile(t).nbRLE + 1
          index = index + nbCopies
        Loop
      End If

      tile(t).tailleRLE = Int((tile(t).nbRLE + 1) / 2) + tile(t).nbRLE
      tile(t).palOne = 1
      tile(t).noPal = 1 'sert à indiquer si toute une tile RLE n'a aucune couleur c'est à dire que chaque couleur est différente et que la tile peut donc rester inchangée.

      ' palOne stays 1 only if every run color is in the palette; noPal stays 1 only if none is.
      For y As Integer = 0 To tile(t).nbRLE - 1 'parcourir les palettes
        i1 = 0 : i2 = 0
        For i2 = 0 To 255
          If oneTileCou16(y) = palette(i2) Then i1 = 1 : Exit For
        Next
        If i1 = 1 Then tile(t).noPal = 0
        If i1 = 0 Then tile(t).palOne = 0 : tile(t).tailleRLE += 1
      Next

      ' When all run colors are palette entries, neighbouring runs of equal color are merged while
      ' the combined length stays at most 16, and counts then use 4 bits (maxCopies 15). The scan
      ' advances index after a merge too and stops before the final pair.
      If tile(t).palOne = 1 Then 'on fusionne des copies qui peuvent avoir des couleurs différentes mais la même palette dans un tableau spécial.

        'recherche des copies
        For y As Integer = 0 To tile(t).nbRLE - 1
        Next

        index = 0
        Do While index < tile(t).nbRLE - 2
          If ((oneTileCou16(index) = oneTileCou16(index + 1)) And (oneTileCop(index) + oneTileCop(index + 1) + 1) < 16) Then
            oneTileCop(index) = oneTileCop(index) + (oneTileCop(index + 1) + 1)
            If index + 1 < tile(t).nbRLE - 1 Then
              ' Removes the absorbed run by shifting later entries down one slot.
              For x As Integer = index + 1 To tile(t).nbRLE - 1
                oneTileCop(x) = oneTileCop(x + 1) : oneTileCou16(x) = oneTileCou16(x + 1)
              Next
            End If
            tile(t).nbRLE = tile(t).nbRLE - 1
          End If
          index += 1
        Loop

        For y As Integer = 0 To tile(t).nbRLE - 1
        Next

        If tile(t).palOne = 1 Then
          tile(t).tailleRLE = Int((tile(t).nbRLE + 1) / 2) + tile(t).nbRLE
        End If

        If tile(t).noPal = 1 Then
          tile(t).tailleRLE = Int((tile(t).nbRLE + 1) / 2) + (tile(t).nbRLE * 2)
        End If

        tile(t).maxCopies = 15

      End If

    End If

    ' Sizes the plain form: 64 bytes when all 64 pixel colors are in the palette, else 128 bytes
    ' of raw colors. The run form is kept only when strictly smaller, otherwise palOne takes the
    ' plain-form answer. For example, 40 runs all in the palette give 20 + 40 = 60 < 64, so the
    ' run form is used.
    If pass = 3 Then
      Dim couleur16 As UInt16
      tile(t).palOneNoRLE = 1
      For y As Integer = 0 To 63
        i1 = 0 : couleur16 = oneTilePix16(y)
        For i2 = 0 To 255
          If couleur16 = palette(i2) Then i1 = 1 : Exit For
        Next
        If i1 = 0 Then
          tile(t).palOneNoRLE = 0 : Exit For
        End If
      Next
      If tile(t).palOneNoRLE = 0 Then tile(t).tailleNonRLE = 128
      If tile(t).palOneNoRLE = 1 Then tile(t).tailleNonRLE = 64
      tile(t).isRLE = 1
      If tile(t).tailleNonRLE <= tile(t).tailleRLE Then tile(t).isRLE = 0 : tile(t).palOne = tile(t).palOneNoRLE
    End If

    ' Rebuilds the run arrays for a run-form tile with the current maxCopies, leaving nbRLE
    ' unchanged.
    If pass = 4 And tile(t).isRLE = 1 Then

      index2 = 0 : index = 0

      If tile(t).sensRLE = 0 Then
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            diffR = Math.Abs(tilesR16(t, index + nbCopies) - tilesR16(t, index))
            diffV = Math.Abs(tilesV16(t, index + nbCopies) - tilesV16(t, index))
            diffB = Math.Abs(tilesB16(t, index + nbCopies) - tilesB16(t, index))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          oneTileCou16(index2) = oneTilePix16(index)
          oneTileCop(index2) = nbCopies - 1
          index2 = index2 + 1
          index = index + nbCopies
        Loop
      End If


      If tile(t).sensRLE = 1 Then
        Do While index < 64 'passer à la couleur non comptée
          For nbCopies = 0 To tile(t).maxCopies
            If index + nbCopies = 64 Then Exit For
            Dim ni1 As Integer
            ni1 = Int((index + nbCopies) / 8) : i2 = (index + nbCopies) - (8 * ni1) : i3 = (8 * i2) + ni1
            i4 = Int(index / 8) : i1 = index - (8 * i4) : i2 = (8 * i1) + i4
            diffR = Math.Abs(tilesR16(t, i3) - tilesR16(t, i2))
            diffV = Math.Abs(tilesV16(t, i3) - tilesV16(t, i2))
            diffB = Math.Abs(tilesB16(t, i3) - tilesB16(t, i2))
            If diffR + diffV + diffB > toleranceRLE Then Exit For
          Next nbCopies
          oneTileCou16(index2) = oneTilePix16(i2)
          oneTileCop(index2) = nbCopies - 1
          index2 = index2 + 1
          index = index + nbCopies
        Loop
      End If

    End If

    ' Sets oneTPal(i) for each run whose color equals a palette entry; ecrireTile uses these flags
    ' to choose a one-byte index or a two-byte color.
    If pass = 5 And tile(t).isRLE = 1 Then
      For i As Integer = 0 To tile(t).nbRLE - 1
        oneTPal(i) = 0
        For i2 = 0 To 255
          If oneTileCou16(i) = palette(i2) Then oneTPal(i) = 1 : Exit For
        Next
      Next
    End If

  End Function

  ''' <summary>
  ''' Walks the tile indexes at one map position across frames and returns the length of the last
  ''' run of equal indexes. Indexes 3, 3, 5, 5, 5 give r = 2 and a result of 3.
  ''' </summary>
  Private Function RLEMap(ByVal map As Integer) As Integer

    'calculemos le nombre de repetitions de la meme tuile...
    Dim t As Short
    Dim c, r As Byte
    Dim tmp1(MAX_FRAMES) As Short
    Dim tmp2(MAX_FRAMES) As Byte
    c = 0 : r = 0
    t = map_bin(map)
    For fr As Byte = 1 To nbframes - 1
      If t = map_bin(map + (fr * nbtilesxy)) Then
        r = r + 1
      Else
        tmp2(c) = r
        tmp1(c) = t
        c = c + 1
        t = map_bin(map + (fr * nbtilesxy))
        r = 0
      End If
    Next
    Return 1 + r

  End Function

  ''' <summary>
  ''' Builds the palette. It clears the histogram and replays passes 0 and 1 for each dictionary
  ''' tile. It then takes a threshold from a sorted copy of the counts and keeps colors whose count
  ''' reaches it, scanning in increasing color value and stopping at 256 entries or color 65998.
  ''' Slots left unfilled stay 0.
  ''' </summary>
  Private Sub calculTopCoul()
    Dim tmp(MAX_TILES + 1000) As Integer
    Dim n As Integer
    For n = 0 To 65999
      topCoul(n) = 0
    Next

    For n = 0 To 255
      palette(n) = 0
    Next

    For a As Integer = 0 To totalTiles - 1
      calculsRLE(a, 0)
      calculsRLE(a, 1)
    Next

    For n = 0 To 65999
      tmp(n) = topCoul(n)
    Next

    Array.Sort(tmp) : Dim seuil As Integer
    ' The copy has 66001 slots sorted ascending, so slot 65744 is the 257th largest count. Colors
    ' tied at the threshold can exceed 256, and lower color values then win. A threshold of 0 is
    ' raised to 1 so colors with no runs never enter.
    seuil = tmp(65744)
    If seuil = 0 Then seuil = 1
    Dim i1 As Integer = 0
    n = 0
    Do While i1 < 256
      If topCoul(n) >= seuil Then palette(i1) = n : i1 = i1 + 1
      n = n + 1
      If n = 65999 Then Exit Do
    Loop

  End Sub

  ''' <summary>
  ''' Linear search returning the first palette slot holding couleur. It is called only for colors
  ''' found in the palette.
  ''' </summary>
  Private Function paletteDeCouleur(ByVal couleur As UInt16) As Byte
    Dim index As Byte
    For index = 0 To 255
      If palette(index) = couleur Then Exit For
    Next
    Return index
  End Function

  ''' <summary>
  ''' Single output point. Pass 0 writes nothing, so the same call sequence sizes the file.
  ''' Otherwise valeur is written as one byte (taille 1) or a little-endian UInt16, and it must fit
  ''' that width.
  ''' </summary>
  Private Sub ecriture(ByVal valeur As Integer, ByVal taille As Byte, ByVal pass As Byte)

    Dim valeur8 As Byte
    Dim valeur16 As UInt16

    If pass = 0 Then
    Else
      If taille = 1 Then
        valeur8 = valeur
        bw.Write(valeur8)
      Else
        valeur16 = valeur
        bw.Write(valeur16)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Writes the map one tile position at a time, each covering all frames. The tile indexes at that
  ''' position are split into runs of equal values, and either a run form or a plain form is
  ''' emitted. The orientation codes of all frames follow, packed five to a word. tailleMap counts
  ''' bytes during pass 0.
  ''' </summary>
  Private Sub ecrireMap(ByVal pass As Byte)

    Dim moinsIme, moinsIme2 As UInt16
    Dim repetitions, repetitionsMap As Byte
    Dim tempMap(MAX_FRAMES) As UInt16
    Dim encodage(MAX_FRAMES) As Byte

    Dim valeur16, poidsMirroirs As UInt16
    Dim nbRepMax16 As UInt16

    If pass = 0 Then tailleMap = 0
    If pass = 1 Then System.Console.WriteLine("map: tiles xy:" & nbtilesxy)
    For iii = 0 To nbtilesxy - 1
      repetitionsMap = 0
      repetitions = 0
      moinsIme = map_bin(iii)
      ' Counts extra frames equal to the run's index, so a run of 4 frames stores 3.
      For i As Byte = 1 To nbframes - 1
        If moinsIme = map_bin(iii + (i * nbtilesxy)) Then
          repetitions = repetitions + 1
        Else
          encodage(repetitionsMap) = repetitions
          tempMap(repetitionsMap) = moinsIme
          repetitionsMap = repetitionsMap + 1
          moinsIme = map_bin(iii + (i * nbtilesxy))
          repetitions = 0
        End If
      Next
      encodage(repetitionsMap) = repetitions
      tempMap(repetitionsMap) = moinsIme

      ' The plain form is used when it is no longer than the run form. With 10 frames, 7 runs give
      ' 20 <= 21, so the plain form (word 0, then 10 tile words) is used. 1 run gives 20 > 3, so
      ' the run form is used: word 1, count byte 9, a pad byte, one tile word.
      If (nbframes * 2) <= ((repetitionsMap + 1) * 3) Then '2 octets pour l'adresse de la tile, 1 octet+1 par répétition
        'si c'est plus long alors on utilise l'autre forme : [2 octets nbRepetitions - 1] [1 octet par répétition]
        nbRepMax16 = 0
        tailleMap += 2
        ecriture(nbRepMax16, 2, pass) 'on utilise un premier mot de 2 octets
        repetitionsMap = nbframes - 1 'attention! nbrepetitions max ne dépasse pas le nb de frames
        For i As Byte = 0 To nbframes - 1 '(2 octets pour la tile)
          tempMap(i) = map_bin(iii + (i * nbtilesxy)) 'les répétitions sont gérées frame par frame
        Next

      Else
        nbRepMax16 = repetitionsMap + 1
        tailleMap += 2
        ecriture(nbRepMax16, 2, pass) 'on utilise un premier mot de 2 octets
        For z As Byte = 0 To repetitionsMap
          ecriture(encodage(z), 1, pass)
          tailleMap += 1
        Next
        ' An odd number of count bytes gets a zero pad, keeping the section a whole number of
        ' 16-bit words.
        If (repetitionsMap + 1) Mod 2 = 1 Then
          ecriture(0, 1, pass) : If pass = 0 Then tailleMap += 1 'on rajoute un octet pour que ça tombe juste.
        End If
      End If

      For w As Byte = 0 To repetitionsMap
        If pass = 1 Then System.Console.WriteLine("w " & tempMap(w))
        ecriture(tempMap(w), 2, pass)
        tailleMap += 2
      Next

    Next

    ' Packs five 3-bit orientation codes per word, the first in the highest bits: codes 1, 0, 2,
    ' 0, 5 give 4096 + 128 + 5 = 4229.
    iii = 0
    Do While iii < nbtilesxy * nbframes
      valeur16 = mapMirroirs(iii) * 64 * 64 + mapMirroirs(iii + 1) * 8 * 64 + mapMirroirs(iii + 2) * 64 + mapMirroirs(iii + 3) * 8 + mapMirroirs(iii + 4)
      ecriture(valeur16, 2, pass)
      iii = iii + 5
    Loop

  End Sub

  ''' <summary>
  ''' Writes one dictionary tile. It runs calculsRLE passes 2, 3 and 5 to choose between run and
  ''' plain form and to flag palette colors. It then emits a header byte, the color data and, with
  ''' alpha on, an alpha run stream.
  ''' </summary>
  Private Sub ecrireTile(ByVal t As Long, ByVal pass As Byte)

    calculsRLE(t, 2)
    calculsRLE(t, 3) '(pour RLE)

    Dim alphaOne, decode As Byte
    Dim nbComCou As Integer
    Dim RLEIndex As Byte

    calculsRLE(t, 5)                'pour ecrire les pixels non RLE de 16 bits dans l'ordre RLE

    'détermination de l'octet de la tile pour indiquer alpha constant, couleur constante.

    tile(t).coulOne = 1                'tester si la couleur est one
    ' Tested on quantized values, so pixels differing only below the quantization step count as
    ' one color; such tiles use the plain form.
    For i1 As Byte = 1 To 63
      If tilesR16(t, i1) <> tilesR16(t, 0) Then tile(t).coulOne = 0 : Exit For
      If tilesV16(t, i1) <> tilesV16(t, 0) Then tile(t).coulOne = 0 : Exit For
      If tilesB16(t, i1) <> tilesB16(t, 0) Then tile(t).coulOne = 0 : Exit For
    Next

    If tile(t).coulOne = 1 Then tile(t).isRLE = 0

    nbComCou = tilesA16(t, 0) : alphaOne = 1            'tester si l'alpha est one
    For i1 As Byte = 1 To 63
      If nbComCou <> tilesA16(t, i1) Then alphaOne = 0 : Exit For
    Next
    tile(t).alphaOne = alphaOne

    ' decode 0..3 is the run form (bit 0 column order, bit 1 palette). decode 4..7 is the plain
    ' form: 4 and 5 a single color, 6 and 7 all 64 pixels, odd values using the palette.
    If tile(t).isRLE = 1 Then
      If tile(t).sensRLE = 0 And tile(t).palOne = 0 Then decode = 0
      If tile(t).sensRLE = 1 And tile(t).palOne = 0 Then decode = 1
      If tile(t).sensRLE = 0 And tile(t).palOne = 1 Then decode = 2
      If tile(t).sensRLE = 1 And tile(t).palOne = 1 Then decode = 3
    End If

    If tile(t).isRLE = 0 Then
      If tile(t).coulOne = 1 And tile(t).palOne = 0 Then decode = 4
      If tile(t).coulOne = 1 And tile(t).palOne = 1 Then decode = 5
      If tile(t).coulOne = 0 And tile(t).palOne = 0 Then decode = 6
      If tile(t).coulOne = 0 And tile(t).palOne = 1 Then decode = 7
    End If

    Dim valeur8 As Byte
    ' Header byte layout: decode in bits 0-2, alphaOne in bit 3, pixel 0's alpha (0..15) in bits
    ' 4-7. Decode 3 with constant alpha 15 gives 3 + 8 + 240 = 251.
    valeur8 = decode + (alphaOne << 3) + (tilesA16(t, 0) << 4)
    ecriture(valeur8, 1, pass) : tailleTiles = tailleTiles + 1       'ecrire octet tile: stockage des infos d'une tile RLE compressée 16bits

    Dim valeur16 As UInt16
    Dim alphaEncod As Integer

    If tile(t).isRLE = 0 Then
      If tile(t).coulOne = 1 Then

        ' oneTileCou16(0) holds pass 2's first run color, which equals every pixel here. It goes
        ' out as an index when pass 5 flagged it, else as a raw word.
        valeur16 = oneTileCou16(0)
        If oneTPal(0) = 0 Then
          ecriture(valeur16, 2, pass) : If pass = 0 Then tailleTiles = tailleTiles + 2
        End If
        If oneTPal(0) = 1 Then
          ecriture(paletteDeCouleur(valeur16), 1, pass) : If pass = 0 Then tailleTiles = tailleTiles + 1
        End If

      End If
      If tile(t).coulOne = 0 Then
        For i2 As Byte = 0 To 63
          oneTileCou16(i2) = 2048 * tilesR16(t, i2) + 32 * tilesV16(t, i2) + tilesB16(t, i2)
        Next

        ' Plain multi-color tile in row order: 128 bytes of raw colors, or 64 index bytes when
        ' every pixel is in the palette.
        If tile(t).palOne = 0 Then
          For i2 As Byte = 0 To 63
            ecriture(oneTileCou16(i2), 2, pass)
          Next
          If pass = 0 Then tailleTiles = tailleTiles + 128
        Else
          For i2 As Byte = 0 To 63
            ecriture(paletteDeCouleur(oneTileCou16(i2)), 1, pass)
          Next
          If pass = 0 Then tailleTiles = tailleTiles + 64
        End If
      End If
    End If


    '16 bits par couleur + 4 bits pour le nombre de copies
    If tile(t).isRLE = 1 Then
      ' Runs are written in pairs: a control byte, then the first run's color and, unless 64
      ' pixels are already covered, the second's. With 3-bit counts the byte is cop0<<5 | cop1<<2
      ' | pal0<<1 | pal1: lengths 8 and 3 with only the first in the palette give 224 + 8 + 2 =
      ' 234. With 4-bit counts the byte is cop0<<4 | cop1 and every color is an index.
      Dim nbcop As Integer = 0 : Dim nbCou As Integer
      Dim x4 As Integer = 0
      nbCou = 0
      Do While nbcop < 64
        Dim valeur4 As Byte

        If tile(t).maxCopies = 7 Then
          valeur4 = (oneTileCop(x4) << 5) + (oneTileCop(x4 + 1) << 2) + (oneTPal(x4) << 1) + oneTPal(x4 + 1)
        End If

        If tile(t).maxCopies = 15 Then valeur4 = (oneTileCop(x4) << 4) + oneTileCop(x4 + 1)
        ecriture(valeur4, 1, pass) : If pass = 0 Then tailleTiles = tailleTiles + 1

        ' With palOne set, both flags are forced on, so colors go out as indexes.
        If tile(t).palOne = 1 Then
          oneTPal(x4) = 1 : oneTPal(x4 + 1) = 1
        End If

        nbCou = nbCou + 1 : nbcop = nbcop + (oneTileCop(x4) + 1)
        valeur16 = oneTileCou16(x4)
        If oneTPal(x4) = 0 Then
          ecriture(valeur16, 2, pass) : If pass = 0 Then tailleTiles = tailleTiles + 2
        Else
          ecriture(paletteDeCouleur(valeur16), 1, pass) : If pass = 0 Then tailleTiles = tailleTiles + 1
        End If

        If nbcop < 64 Then
          nbCou = nbCou + 1 : nbcop = nbcop + (oneTileCop(x4 + 1) + 1)
          valeur16 = oneTileCou16(x4 + 1)
          If oneTPal(x4 + 1) = 0 Then
            ecriture(valeur16, 2, pass) : If pass = 0 Then tailleTiles = tailleTiles + 2
          Else
            ecriture(paletteDeCouleur(valeur16), 1, pass) : If pass = 0 Then tailleTiles = tailleTiles + 1
          End If
        End If

        x4 = x4 + 2
      Loop
    End If


    ' Alpha stream over the quantized alpha in row order, one byte per run as (length-1)<<4 |
    ' alpha, covering at most 16 pixels per byte. For example, 20 pixels of 15 then 44 of 0 give
    ' 255, 63, 240, 240 and a final 176 for the last 12 pixels.
    If alpha = 1 And alphaOne = 0 Then 'alpha multiple : voir la compression RLE des copies de ce canal alpha, écrire les séquences de copies.
      Dim pixA As Byte

      pixA = 0
      copies = 0

      Do While pixA + copies < 63
        If tilesA16(t, pixA + copies + 1) = tilesA16(t, pixA) And copies < 15 Then          '<== lecture des copies de alpha.
          copies = copies + 1
        Else
          If pixA + copies < 63 Then
            alphaEncod = (copies * 16) + tilesA16(t, pixA)                     '<== encodage
            ecriture(alphaEncod, 1, pass)
            pixA = pixA + (copies + 1)
            copies = 0
            If pass = 0 Then tailleTiles = tailleTiles + 1
          End If
        End If
      Loop
      'stockage du dernier octet
      alphaEncod = (copies * 16) + tilesA16(t, pixA)
      ecriture(alphaEncod, 1, pass)
      If pass = 0 Then tailleTiles = tailleTiles + 1
    End If


  End Sub

#End Region


  ''' <summary>
  ''' On pass 0 sizes the file, on pass 1 writes it: a header, 256 palette words, the map from
  ''' ecrireMap, then each dictionary tile through ecrireTile. Pass 0 resets and accumulates
  ''' tailleMap and tailleTiles. Pass 1 stores both in the header, so pass 0 must run first.
  ''' </summary>
  Private Sub fecrireK17(ByVal NomFichierRLE As String, ByVal pass As Byte)

    'pass 0: calculer taille fichier
    'pass 1: ecrire fichier.

    System.Console.WriteLine("pass: " & pass)

    Dim dimcalc, dimImage As UInt16
    Dim quality, version, sep8bits, alphaEncod, decalage As Byte
    Dim nbframesMap As Int16
    Dim tempsVideo As Byte
    Dim color16 As UInt16
    Dim isColorOne(MAX_TILES) As Boolean

    dimImage = dimx
    dimcalc = dimy

    quality = tol.Value

    version = 17
    nbframesMap = 0
    indexRLE = 0 : indexCopies = 0

    System.Console.WriteLine("alpha: " & alpha)

    System.Console.WriteLine("dims: " & dimImage & "x" & dimcalc)

    Try

      If pass > 0 Then

        ' Header written by BinaryWriter in this order: version and quality bytes, width and
        ' height as UInt16, the alpha byte and the tempsVideo byte, nbframes and totalTiles as
        ' UInt16, then tailleTiles and tailleMap as 32-bit integers.
        bw = New BinaryWriter(File.Create(NomFichierRLE))
        bw.Write(version)
        bw.Write(quality)
        bw.Write(dimImage)
        bw.Write(dimcalc)
        bw.Write(alpha)
        bw.Write(tempsVideo)
        bw.Write(nbframes)
        bw.Write(totalTiles)
        bw.Write(tailleTiles)
        ' Turns the map byte count into a count of 16-bit words; the padding in ecrireMap keeps
        ' the byte count even.
        tailleMap = tailleMap / 2
        bw.Write(tailleMap)
      End If

      'écrire la palette de maximum 256 couleurs, couleurs de 16 bits.

      For iii = 0 To 255
        ' All 256 slots are written as words, unfilled ones included.
        color16 = palette(iii)
        ecriture(color16, 2, pass)
      Next

      If pass = 0 Then tailleMap = 0
      ecrireMap(pass)

      If pass = 0 Then tailleTiles = 0
      For x6 As Long = 0 To totalTiles - 1
        ecrireTile(x6, pass)
      Next

      If pass > 0 Then bw.Close()

    Finally

      If Not IsNothing(bw) Then bw.Close()

    End Try

  End Sub

  ''' <summary>
  ''' Clears the frame count and re-enables the source controls so a new source can be loaded;
  ''' compression stays off until one is.
  ''' </summary>
  Private Sub Reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Reset.Click
    nbframes = 0
    nbimages.Text = nbframes
    nbtiles = 0
    txtnbtiles.Text = nbtiles
    charger.Enabled = True
    loadQTMovie.Enabled = True
    adressevideo.Enabled = True
    compression.Enabled = False
    barretotal.Value = 0
    CheckBox1.Enabled = True
  End Sub

  ''' <summary>
  ''' Raises both flags that compression_Click polls after each frame. The frame in progress
  ''' finishes first, and with annulation set no file is written.
  ''' </summary>
  Private Sub abort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles abort.Click

    fini = True
    annulation = True
    CheckBox1.Enabled = True : loadQTMovie.Enabled = True : adressevideo.Enabled = True

  End Sub

  ''' <summary>
  ''' Picks one movie file, stores it as the QTMovie URL and reads its properties through
  ''' chargerQuicktime.
  ''' </summary>
  Private Sub loadQTMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loadQTMovie.Click

    OpenFileDialog1.Title = "load a quicktime movie"
    OpenFileDialog1.Filter = "Fichiers *.mov|*.mov|Fichiers *.avi|*.avi|Fichiers *.3gp|*.3gp|Tous les fichiers|*.*"
    OpenFileDialog1.Multiselect = False

    If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

      If OpenFileDialog1.FileNames Is Nothing = False Then

        QTMovie.URL = OpenFileDialog1.FileName
        dataIsQT = 1

      Else

      End If

    Else : Exit Sub
    End If

    adressevideo.Text = GetDossier(OpenFileDialog1.FileName, True)

    chargerQuicktime()

  End Sub
  ''' <summary>
  ''' Forces the movie to at least 320x240, derives the tile grid, and takes the frame count as
  ''' Duration divided by 24, capped at MAX_FRAMES. It shows the movie in place of the preview and
  ''' turns off still-image playback and loading.
  ''' </summary>
  Private Sub chargerQuicktime()

    '**** load quicktime movie **** 
    System.Console.WriteLine("URL: {0}", QTMovie.URL)
    If QTMovie.Movie.Width < 320 Then
      QTMovie.Movie.Width = 320
    End If
    If QTMovie.Movie.Height < 240 Then
      QTMovie.Movie.Height = 240
    End If

    dimx = QTMovie.Movie.Width
    dimy = QTMovie.Movie.Height

    nbtilesx = dimx / 8
    nbtilesy = dimy / 8
    nbtilesxy = nbtilesx * nbtilesy
    frameRate = QTMovie.Movie.StaticFrameRate
    TextBoxFrameRate.Text = frameRate
    nbframes = Math.Min(QTMovie.Movie.Duration / 24, MAX_FRAMES)
    nbimages.Text = nbframes

    QTMovie.Visible = True
    annulation = False
    bplay.Visible = False
    bpause.Visible = False
    bstop.Visible = False
    charger.Enabled = False
    compression.Enabled = True
    Reset.Enabled = True
  End Sub
#End Region
  ''' <summary>
  ''' Shows the R, G, B and A of the clicked preview pixel, using mouse coordinates as bitmap
  ''' coordinates.
  ''' </summary>
  Private Sub imag_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles imag.MouseUp

    Dim oneBitmap As New Bitmap(imag.Image)
    Couleur = oneBitmap.GetPixel(e.X, e.Y)
    tmpp.Text = Couleur.R & "'" & Couleur.G & "'" & Couleur.B & "'" & Couleur.A

  End Sub

  ''' <summary>
  ''' alpha is read during matching and writing; CheckBox1 is disabled while compressing, so it
  ''' cannot change mid-run.
  ''' </summary>
  Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
    If CheckBox1.Checked Then
      alpha = 1
    Else : alpha = 0
    End If
  End Sub

  ''' <summary>
  ''' Resizes the preview control; both radio buttons are hidden at load.
  ''' </summary>
  Private Sub Radio320_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio320.CheckedChanged
    imag.Width = 320 : imag.Height = 240
  End Sub

  Private Sub Radio640_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio640.CheckedChanged
    imag.Width = 640 : imag.Height = 480
  End Sub

  Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click

  End Sub
End Class
