' Path helpers for backslash-separated file names and small number helpers: decimal-to-binary and
' decimal-to-octal text, and parity tests. Each function works alone on its arguments with no
' shared state. The path functions locate the last backslash or dot with InStrRev and cut the
' string around it.
Option Strict Off
Option Explicit On
Module Module1

	Private Const MAX_PATH As Long = 260
	Private Const FILE_ATTRIBUTE_DIRECTORY As Long = &H10
	Private Const FILE_ATTRIBUTE_NORMAL As Long = &H80
	Private Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByVal cbRemoteName As Long) As Long
	Private Declare Function PathRelativePathTo Lib "shlwapi.dll" Alias "PathRelativePathToA" (ByVal pszPath As String, ByVal pszFrom As String, ByVal dwAttrFrom As Long, ByVal pszTo As String, ByVal dwAttrTo As Long) As Long
	Private Declare Function PathIsRelative Lib "shlwapi.dll" Alias "PathIsRelativeA" (ByVal pszPath As String) As Long
	Private Declare Function PathCanonicalize Lib "shlwapi.dll" Alias "PathCanonicalizeA" (ByVal pszBuf As String, ByVal pszPath As String) As Long

	Public Function GetFileName(ByVal LongFileName As String, ByVal RemoveExtention As Boolean) As String
		Dim sTmp As String
		Dim lInd As Long
		sTmp = LongFileName
		'récup le nom du fichier
		lInd = InStrRev(LongFileName, "\")
		' With no backslash, InStrRev gives 0, so Mid from 1 returns the whole string.
		sTmp = Mid(LongFileName, lInd + 1)
		If Not (RemoveExtention) Then
			'rien d'autre à faire
		Else
			'cherche l'extension dans le nom et la vire
			lInd = InStrRev(sTmp, ".") - 1
			' Both no dot (-1) and a leading dot (0) land here, so ".txt" stays whole.
			If (lInd <= 0) Then
				'rien à virer
			Else
				sTmp = Left(sTmp, lInd)
			End If
		End If
		GetFileName = sTmp
	End Function

	Public Function GetDossier(ByVal LongFileName As String, ByVal RemoveExtention As Boolean) As String
		Dim sTmp As String
		Dim lInd As Long
		sTmp = LongFileName
		If Not (RemoveExtention) Then
			'rien d'autre à faire
		Else
			'cherche l'extension dans le nom et la vire
			lInd = InStrRev(sTmp, ".") - 1
			' The dot must come after the last backslash, so a dot in a folder name, as in
			' "C:\a.b\file", is left alone.
			If (lInd <= InStrRev(sTmp, "\")) Then
				'rien à virer
			Else
				sTmp = Left(sTmp, lInd)
			End If
		End If
		GetDossier = sTmp
	End Function

	Public Function VirerNumero(ByVal LongFileName As String) As String
		Dim sTmp As String
		Dim lInd As Long
		sTmp = LongFileName
		' Always trims from the last dot in the file part: "C:\f\x.001" gives "C:\f\x".
		lInd = InStrRev(sTmp, ".") - 1
		If (lInd <= InStrRev(sTmp, "\")) Then
			'rien à virer
		Else
			sTmp = Left(sTmp, lInd)
		End If
		VirerNumero = sTmp
	End Function

	Public Function GetFileExtention(ByVal sFileName As String, ByVal WithDot As Boolean) As String
		Dim lInd As Long
		lInd = InStrRev(sFileName, ".")
		' Without a dot, the whole name comes back.
		GetFileExtention = Mid(sFileName, Math.Max(lInd + IIf(WithDot, 0, 1), 1))
	End Function

	Public Function GetFileFolder(ByVal LongFileName As String, ByVal PathSeparator As Boolean) As String
		Dim stmp As String
		Dim lInd1 As Long
		Dim lInd2 As Long
		lInd2 = InStrRev(LongFileName, "\") - 1
		' The second search starts just before the last backslash to find the one before it. For
		' "C:\dir\f.txt", lInd2 is 6 and lInd1 is 4, so Mid takes 3 characters, "dir". The Max
		' calls keep the start at 1 or more and the length at 0 or more.
		lInd1 = InStrRev(LongFileName, "\", Math.Max(lInd2, 1)) + 1
		GetFileFolder = Mid(LongFileName, lInd1, Math.Max(lInd2 - lInd1 + 1, 0)) & IIf(PathSeparator, "\", "")
	End Function

	Public Function conv_dec_bin(ByVal dec As Long) As String
		Dim remainder As Long
		While dec > 0
			' Each pass prepends dec mod 2, so 6 gives "110". Zero or negative input skips the
			' loop and adds no digits.
			remainder = Int(dec / 2)
			conv_dec_bin = dec - remainder * 2 & conv_dec_bin
			dec = remainder
		End While
	End Function

	Public Function conv_dec_oct(ByVal dec As Long) As String
		Dim remainder As Long
		While dec > 0
			' Same method in base 8, so 10 gives "12".
			remainder = Int(dec / 8)
			conv_dec_oct = dec - remainder * 8 & conv_dec_oct
			dec = remainder
		End While
	End Function

	Public Function pair(ByVal Number As Long) As Boolean
		' For an even number, the low bit is 0, and Not 0 gives True. An odd number gives Not -1,
		' which is False.
		pair = Not -(Number And 1)
	End Function

	Public Function impair(ByVal Number As Long) As Boolean
		' Negating the low bit gives -1 (True) for odd numbers and 0 (False) for even ones.
		impair = -(Number And 1)
	End Function

End Module
