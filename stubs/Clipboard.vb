' Stand-in for the system clipboard's image: Mono's clipboard keeps no image, so the movie
' stand-in's CopyFrame and gp2x's Clipboard.GetImage meet here, within the program.
Public Class Clipboard

  Private Shared image As Image

  Public Shared Sub SetImage(ByVal value As Image)
    image = value
  End Sub

  Public Shared Function GetImage() As Image
    Return image
  End Function

End Class
