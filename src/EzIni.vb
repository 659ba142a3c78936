Imports Autodesk.AutoCAD.Interop

Module EzIni
Private bgIsUseNetwork As Boolean
''' <summary>
''' Checks each folder in the semicolon-separated support path and stops at the first one that holds
''' ez.ini. sEzApr is cleared first, so it stays empty when no file is found.
''' </summary>
Public Sub EzIni_Start()
    Dim ssPath As String
    Dim iLen As Integer, i As Integer
    Dim b As Boolean
    Dim acPref As AcadPreferences, s1 As String
    acPref = Thisdrawing.Application.Preferences
    ssPath = acPref.Files.SupportPath
    iLen = Len(ssPath)
    b = False
    s1 = ""
    sEzApr = ""
    For i = 1 To iLen
        If b = False Then
            If Mid(ssPath, i, 1) = ";" Then
                If s1 <> "" Then
                    b = EzIni_Start_FindIniFile(s1)
                    If b = True Then
                        ' Setting i to iLen ends the For loop after this pass.
                        i = iLen
                    End If
                End If
                ' Empty segments, as from ";;", are skipped.
                s1 = ""
            Else
                s1 = s1 & Mid(ssPath, i, 1)
            End If
        End If
    Next i
    ' The last folder has no trailing semicolon, so it is checked after the loop.
    If (s1 = "") = False And b = False Then
        b = EzIni_Start_FindIniFile(s1)
    End If
End Sub
Private Function EzIni_Start_FindIniFile(ByVal sPath As String) As Boolean
    Dim sFullPath As String
    ' For example, "C:\Support" gives "C:\Support\ez.ini".
    sFullPath = sPath & "\ez.ini"
    If bgEzFile_FileExits(sFullPath) = True Then
        Dim sBuf As Object
        sBuf = bgEzFile_ReadFile(sFullPath)
        If TypeName((sBuf)) = "Nothing" Then
        Else
            Dim s1() As String
            s1 = sBuf
            Dim i As Integer
            Dim iLen As Integer, j As Integer
            Dim s As String
            Dim s2 As String, s3 As String
            Dim b As Boolean
            For i = 0 To s1.Length - 1
                s = Trim(s1(i))
                ' Lines are "key=value". Blank lines and lines starting with "#" are skipped.
                If Len(s) = 0 Or Mid(s, 1, 1) = "#" Then
                    GoTo NextItem0
                End If
                iLen = Len(s)
                s2 = ""
                s3 = ""
                b = False
                ' Every "=" is dropped and all text after the first one goes to the value, so
                ' "a=b=c" gives key "a" and value "bc".
                For j = 1 To iLen
                    If Mid(s, j, 1) = "=" Then
                        b = True
                    Else
                        If b = True Then
                            s3 = s3 & Mid(s, j, 1)
                        Else
                            s2 = s2 & Mid(s, j, 1)
                        End If
                    End If
                Next j
                EzIni_Start_FindIniFile_ChkVal(s2, s3)
NextItem0:
            Next i
        End If
        ' Returns True whenever the file exists, even if it was not read, which ends the support
        ' path search.
        EzIni_Start_FindIniFile = True
    Else
        EzIni_Start_FindIniFile = False
    End If
End Function
''' <summary>
''' Keys are matched case-insensitively and unknown keys are ignored. "network" must come before the
''' path lines, since each path is applied according to the flag at that moment.
''' </summary>
Private Sub EzIni_Start_FindIniFile_ChkVal(ByVal S1 As String, ByVal S2 As String)
    Dim sg As String
    sg = LCase(S1)
    Select Case sg
        Case "network"
            ' Val reads the leading number, so "0" or non-numeric text turns the network off.
            If Val(S2) = 0 Then
                bgIsUseNetwork = False
            Else
                bgIsUseNetwork = True
            End If
        Case "networkpath"
            If bgIsUseNetwork = True Then
                sEzApr = S2
            End If
        Case "localpath"
            If bgIsUseNetwork = False Then
                sEzApr = S2
            End If
            ' localpath always sets sEzAprU and sgEzCadAuth_AppPath, whatever the network flag.
            sEzAprU = S2
            sgEzCadAuth_AppPath = S2
    End Select
End Sub
End Module
