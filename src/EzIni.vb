' Finds an ez.ini file in the first AutoCAD support folder that contains one and applies its
' key=value lines to shared settings. Each line is handled in file order, and the network flag
' persists between lines. So a network line must come before networkpath or localpath for them to
' take the intended branch.
Imports Autodesk.AutoCAD.Interop

Module EzIni
Private bgIsUseNetwork As Boolean
Public Sub EzIni_Start()
    Dim sSupportPath As String
    Dim iLen As Integer, i As Integer
    Dim b As Boolean
    Dim acPref As AcadPreferences, sFolder As String
    acPref = Thisdrawing.Application.Preferences
    sSupportPath = acPref.Files.SupportPath
    iLen = Len(sSupportPath)
    b = False
    sFolder = ""
    sEzApr = ""
    ' Walks the semicolon-separated support path one character at a time and tries each complete
    ' folder as it ends.
    For i = 1 To iLen
        If b = False Then
            If Mid(sSupportPath, i, 1) = ";" Then
                If sFolder <> "" Then
                    b = EzIni_Start_FindIniFile(sFolder)
                    If b = True Then
                        ' Setting the counter to the end stops the loop after the first folder
                        ' that holds ez.ini.
                        i = iLen
                    End If
                End If
                sFolder = ""
            Else
                sFolder = sFolder & Mid(sSupportPath, i, 1)
            End If
        End If
    Next i
    ' The last folder has no trailing semicolon, so it is tried here.
    If (sFolder = "") = False And b = False Then
        b = EzIni_Start_FindIniFile(sFolder)
    End If
End Sub
Private Function EzIni_Start_FindIniFile(ByVal sPath As String) As Boolean
    Dim sFullPath As String
    sFullPath = sPath & "\ez.ini"
    If bgEzFile_FileExits(sFullPath) = True Then
        Dim sBuf As Object
        sBuf = bgEzFile_ReadFile(sFullPath)
        If TypeName(sBuf) = "Nothing" Then
        Else
            Dim sLines() As String
            sLines = sBuf
            Dim i As Integer
            Dim iLen As Integer, j As Integer
            Dim sLine As String
            Dim sKey As String, sValue As String
            Dim b As Boolean
            For i = 0 To sLines.Length - 1
                sLine = Trim(sLines(i))
                If Len(sLine) = 0 Or Mid(sLine, 1, 1) = "#" Then
                    GoTo NextItem0
                End If
                iLen = Len(sLine)
                sKey = ""
                sValue = ""
                b = False
                ' Text before the first "=" becomes the key and the rest becomes the value, with
                ' any further "=" dropped; for example "localpath=C:\ez" gives key "localpath" and
                ' value "C:\ez".
                For j = 1 To iLen
                    If Mid(sLine, j, 1) = "=" Then
                        b = True
                    Else
                        If b = True Then
                            sValue = sValue & Mid(sLine, j, 1)
                        Else
                            sKey = sKey & Mid(sLine, j, 1)
                        End If
                    End If
                Next j
                EzIni_Start_FindIniFile_ChkVal(sKey, sValue)
NextItem0:
            Next i
        End If
        ' Finding the file counts as success even when reading it returns Nothing, which still
        ' ends the search.
        EzIni_Start_FindIniFile = True
    Else
        EzIni_Start_FindIniFile = False
    End If
End Function
Private Sub EzIni_Start_FindIniFile_ChkVal(ByVal sKey As String, ByVal sValue As String)
    Select Case LCase(sKey)
        Case "network"
            ' Val gives 0 for non-numeric text, so only a nonzero number turns network use on.
            If Val(sValue) = 0 Then
                bgIsUseNetwork = False
            Else
                bgIsUseNetwork = True
            End If
        Case "networkpath"
            If bgIsUseNetwork = True Then
                sEzApr = sValue
            End If
        Case "localpath"
            If bgIsUseNetwork = False Then
                sEzApr = sValue
            End If
            ' The local path is stored in these two variables regardless of the network flag.
            sEzAprU = sValue
            sgEzCadAuth_AppPath = sValue
    End Select
End Sub
End Module
