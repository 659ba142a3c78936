' Stand-in for AutoCAD 2007's managed Runtime namespace, not AutoCAD itself: only what Ez2007 uses.
Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Marks a method as the command whose global name a user types at the Command: prompt.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>The exception AutoCAD raises from its API calls.</summary>
    Public Class Exception
        Inherits System.Exception
    End Class

    ''' <summary>
    ''' Mono has no running object table, so its GetObject cannot attach to a running program. A bare
    ''' GetObject in a file that imports this namespace reaches this one, which hands back the stand-in
    ''' application that runs, and otherwise raises error 429 as Visual Basic does.
    ''' </summary>
    Public Module RunningObjects
        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            If AcadApplication.Running IsNot Nothing AndAlso String.Equals([Class], AcadApplication.ProgId, StringComparison.OrdinalIgnoreCase) Then
                Return AcadApplication.Running
            End If
            Err.Raise(429)
            Return Nothing
        End Function
    End Module

End Namespace
