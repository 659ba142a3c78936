''' <summary>
''' Checks whether a file exists and reads a text file into a string array, one line per element, in
''' the system default encoding. The read returns Nothing for a missing file.
''' </summary>
Module EzFileDir
Public Function bgEzFile_FileExits(ByVal sName As String) As Boolean
    Dim fInfo As System.IO.FileInfo
    fInfo = New System.IO.FileInfo(sName)
    If fInfo.Exists = True Then
        bgEzFile_FileExits = True
    Else
        bgEzFile_FileExits = False
    End If
    fInfo = Nothing
End Function
Public Function bgEzFile_ReadFile(ByVal sName As String)
    Dim fsRead As System.IO.FileStream
    Dim srRead As System.IO.StreamReader
    Dim iIndex As Integer
    ' An empty file still yields a one-element array holding Nothing, because the loop never runs.
    Dim sInBuff(0) As String
    bgEzFile_ReadFile = Nothing
    If bgEzFile_FileExits(sName) = True Then
        fsRead = New System.IO.FileStream(sName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        If fsRead.CanRead = True Then
            srRead = New System.IO.StreamReader(fsRead, System.Text.Encoding.Default)
            Using srRead
                iIndex = -1
                Do While srRead.Peek <> -1
                    iIndex = iIndex + 1
                    ' The array is grown by one element for each line read, keeping earlier lines.
                    ReDim Preserve sInBuff(iIndex)
                    sInBuff(iIndex) = srRead.ReadLine
                Loop
                srRead.Close()
                bgEzFile_ReadFile = sInBuff
            End Using
        End If
    End If
End Function
End Module
