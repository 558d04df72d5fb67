' Stand-in for the Scripting.FileSystemObject COM class: there is no COM here, and CreateObject
' makes the class whose ProgId fits. Only the members the library calls.
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function GetDriveName(Path As String) As String
            Throw New NotImplementedException()
        End Function
        Public Function GetDrive(DriveSpec As String) As Object
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
