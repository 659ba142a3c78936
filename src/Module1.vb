' Holds state shared across modules, such as the AutoCAD objects and path strings, along with
' small helpers for random numbers and path separators.
Imports Autodesk.AutoCAD.Interop

Module Module1
    Public AcadApp As AcadApplication
    Public Thisdrawing As AcadDocument
    Public sEzApr As String '本程式集引用   
    Public sEzLocalPath As String '本機程式集目錄
    Public sEzAprU As String
    Public bgEzAuthIsPass As Boolean
    Public iCarNum As Integer
    Public sCarAdd(10) As String
    Public Function EzSpace_GetRnd() As Single '傳回亂數
        ' Reseeding from the timer on every call means calls made within the same timer tick can
        ' return the same value.
        Randomize()
        EzSpace_GetRnd = Rnd()
    End Function
    Public Function EzUtl_ChkFileBackSlash(ByVal sPath As String) As String
        Dim sResult As String, i As Integer
        Dim iLen As Integer
        Dim b As Boolean
        sResult = ""
        b = False
        iLen = Len(sPath)
        ' Turns each run of backslashes into one forward slash, so "C:\\a\b" becomes "C:/a/b";
        ' other characters are copied unchanged.
        For i = 1 To iLen
            If Mid$(sPath, i, 1) = "\" Then
                If b = True Then
                    GoTo NextItem1
                End If
                sResult = sResult & "/"
                b = True
            Else
                sResult = sResult & Mid$(sPath, i, 1)
                b = False
            End If
NextItem1:
        Next i
        EzUtl_ChkFileBackSlash = sResult
    End Function
End Module
