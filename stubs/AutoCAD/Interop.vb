' Stand-in for AutoCAD 2007's ActiveX objects (Autodesk.AutoCAD.Interop), not AutoCAD itself: only the
' members that Ez2007 calls.
Namespace Autodesk.AutoCAD.Interop

    Public Class AcadApplication
        Friend Const ProgId As String = "AutoCAD.Application.17"
        ''' <summary>The application that GetObject attaches to: the one the host started.</summary>
        Friend Shared Running As AcadApplication

        Public ReadOnly Property ActiveDocument As AcadDocument
        Public ReadOnly Property Preferences As New AcadPreferences

        Public Sub New()
            ActiveDocument = New AcadDocument(Me)
        End Sub
    End Class

    Public Class AcadDocument
        ''' <summary>System variables set through SetVariable, by name, case aside.</summary>
        Friend ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Application As AcadApplication

        Friend Sub New(application As AcadApplication)
            Me.Application = application
        End Sub

        Public Sub SetVariable(Name As String, Value As Object)
            Variables(Name) = Value
        End Sub

        ''' <summary>Echoes the text on the command line, where AutoCAD would run it as typed.</summary>
        Public Sub SendCommand(Command As String)
            Console.WriteLine(Command)
        End Sub
    End Class

    Public Class AcadPreferences
        Public ReadOnly Property Files As New AcadPreferencesFiles
    End Class

    Public Class AcadPreferencesFiles
        ''' <summary>The folders AutoCAD searches for support files, separated by ';'.</summary>
        Public Property SupportPath As String
    End Class

End Namespace
