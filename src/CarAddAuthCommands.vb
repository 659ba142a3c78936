Imports Autodesk
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Public Class CarAddAuthCommands

    ''' <summary>
    ''' Runs the authorization check and records the outcome in the drawing variable USERI5, which
    ''' is set to 5 on success and 0 on failure.
    ''' </summary>
    <CommandMethod("EzDd_5")> _
    Public Sub CheckAuth()

        EzAuth_CodeIni.AuthChkCode_Ini()
        Dim bRet As Boolean

        Dim i As Integer

        ' Slots 1 to 10 are cleared first, so the warning below only names a card found during
        ' this run.
        For i = 1 To 10
            sCarAdd(i) = ""
        Next

        ' Binds through COM to an AutoCAD instance that is already running; GetObject with no path
        ' fails if none is registered under that ProgID.
        AcadApp = GetObject(, "AutoCAD.Application.17")
        Thisdrawing = AcadApp.ActiveDocument

        ' 檢查授權檔
        EzAuth_CodeIni.AuthChkCode_Ini()

        EzIni.EzIni_Start()
        iCarNum = 0

        bRet = EzAuth.Ez_AuthMain()

        If bRet = True Then
            Thisdrawing.SetVariable("useri5", 5)
        Else
            ' A warning appears only when the check filled slot 1, so otherwise a failure just
            ' leaves USERI5 at 0.
            If sCarAdd(1) <> "" Then

                MsgBox("請檢查 " & sCarAdd(1) & " 授權 !! Err : " & EzAuth.sChkAuthErrCode)

            End If
            Thisdrawing.SetVariable("useri5", 0)
        End If

    End Sub

    <CommandMethod("EzDd_6")> _
    Public Sub StoreRandomUserValue()

        ' Randomize seeds from the timer, so each run stores a new value from 0 up to but not
        ' including 1 in USERR5.
        Randomize()
        Dim nnum As Double
        nnum = Rnd()

        AcadApp = GetObject(, "AutoCAD.Application.17")
        Thisdrawing = AcadApp.ActiveDocument

        Thisdrawing.SetVariable("userr5", nnum)

    End Sub

    <CommandMethod("Ezapp")> _
    Public Sub Ezapp()

        Dim act As Boolean

        EzAuth_CodeIni.AuthChkCode_Ini()

        Dim i As Integer

        For i = 1 To 10
            sCarAdd(i) = ""
        Next

        AcadApp = GetObject(, "AutoCAD.Application.17")
        Thisdrawing = AcadApp.ActiveDocument

        EzAuth_CodeIni.AuthChkCode_Ini()
        EzIni.EzIni_Start()
        iCarNum = 0 '讀入數量

        act = EzAuth.Ez_AuthMain()

        ' On a failed check the command stops before any file is copied or loaded.
        If act = False Then
            If sCarAdd(1) <> "" Then

                MsgBox("請檢查 " & sCarAdd(1) & " 授權 !! Err : " & EzAuth.sChkAuthErrCode)

            End If
            Exit Sub
        End If

        Dim sFromFileName As String
        sFromFileName = EzAuth.sgEzCadAuth_AppPath & "/support/" & "app.dll"

        sFromFileName = EzUtl_ChkFileBackSlash(sFromFileName) ' 檢查轉換反斜線 '路徑

        Dim sToFileName As String

        sToFileName = EzAuth.sgEzCadAuth_AppPath & "/support/app.vlx"

        sToFileName = EzUtl_ChkFileBackSlash(sToFileName) ' 檢查轉換反斜線 '路徑

        Try
            ' The copy overwrites app.vlx, and any error, such as a bad path read from ez.ini,
            ' ends the command.
            My.Computer.FileSystem.CopyFile(sFromFileName, sToFileName, True)

        Catch ex As System.Exception

            MsgBox("請檢查 ez.ini path 設定 err code=001")

            Exit Sub
        End Try
        ' Chr(34) supplies the quotes, giving (load "app") plus a trailing space that submits it.
        Dim sSendMsg = "(load" & Chr(34) & "app" & Chr(34) & ") "
        Try

            ' Errors from SendCommand are caught and ignored.
            Thisdrawing.SendCommand(sSendMsg)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub
End Class
