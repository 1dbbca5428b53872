<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's window as its start does, and answers its modal dialogs as a user would.
Friend Module Program

  Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

  ' The main form, made as My.Application makes it at start, and shown.
  Function Start() As gp2x
    Dim app As syleRia.My.MyApplication = syleRia.My.MyProject.Application
    GetType(syleRia.My.MyApplication).GetMethod("OnCreateMainForm", Hidden).Invoke(app, Nothing)
    Dim form As gp2x = GetType(syleRia.My.MyApplication).BaseType.GetProperty("MainForm", Hidden).GetValue(app)
    form.Show()
    Application.DoEvents()
    Return form
  End Function

  ' Runs a job on the started window with its dialogs answered, then closes the window.
  Sub Run(ByVal job As Action(Of gp2x, Dialogs))
    Dim form As gp2x = Start()
    Try
      Using dialogs As New Dialogs(form)
        job(form, dialogs)
      End Using
    Finally
      form.Close()
    End Try
  End Sub

  ' A user's move on a control that has no public way in: TrackBar.OnScroll, TextBox.OnDragDrop, ...
  Sub Raise(ByVal control As Control, ByVal name As String, ByVal e As EventArgs)
    control.GetType().GetMethod(name, Hidden).Invoke(control, {e})
  End Sub

  Function TempFolder() As String
    Dim folder As String = Path.Combine(Path.GetTempPath(), "k17-" & Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(folder)
    Return folder
  End Function

  ' Writes a PNG picture drawn by colour(x, y).
  Function Picture(ByVal file As String, ByVal width As Integer, ByVal height As Integer, ByVal colour As Func(Of Integer, Integer, Color)) As String
    Using bmp As New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
      For y As Integer = 0 To height - 1
        For x As Integer = 0 To width - 1
          bmp.SetPixel(x, y, colour(x, y))
        Next
      Next
      bmp.Save(file, Imaging.ImageFormat.Png)
    End Using
    Return file
  End Function

  ' The colour as the player shows it: 5 bits red, 6 green, 5 blue.
  Function Colour16(ByVal c As Color) As Integer
    Return 2048 * (c.R \ 8) + 32 * (c.G \ 4) + c.B \ 8
  End Function

  ' Lets the form's timers and messages run for a while.
  Sub Pump(ByVal milliseconds As Integer)
    Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
    Do While Date.Now < until
      Application.DoEvents()
      Threading.Thread.Sleep(10)
    Loop
  End Sub

  ' Answers, from a timer, the form's file dialog with Files and each message box with OK,
  ' keeping the messages' texts.
  Friend Class Dialogs
    Implements IDisposable

    Public Files() As String
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly ticker As New Timer With {.Interval = 50}
    Private ReadOnly dialog As OpenFileDialog

    Public Sub New(ByVal form As gp2x)
      dialog = form.OpenFileDialog1
      AddHandler ticker.Tick, AddressOf Answer
      ticker.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
      For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray()
        If open.GetType().Name = "MessageBoxForm" Then
          Messages.Add(open.GetType().GetField("msgbox_text", Hidden).GetValue(open))
          open.DialogResult = DialogResult.OK
        End If
      Next
      Dim window As Form = GetType(CommonDialog).GetField("form", Hidden).GetValue(dialog)
      If Files IsNot Nothing AndAlso window.Visible Then
        CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dialog), ComboBox).Text = String.Join(" ", Files.Select(Function(f) """" & f & """"))
        Files = Nothing
        CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dialog), Button).PerformClick()
      End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ticker.Dispose()
    End Sub

  End Class

End Module
