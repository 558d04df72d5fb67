' Stand-in for the Scripting.FileSystemObject COM class: there is no COM here, and CreateObject
' makes the class whose ProgId fits. Only the members the library calls: a "drive" is the filesystem
' a path lies on, named by its mount point, and its serial number is that filesystem's id.
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ''' <summary>The mount point of the filesystem that holds Path.</summary>
        Public Function GetDriveName(Path As String) As String
            Return Stat("-c %m", Path)
        End Function

        Public Function GetDrive(DriveSpec As String) As Drive
            Return New Drive(DriveSpec)
        End Function

        Friend Shared Function Stat(argomenti As String, percorso As String) As String
            Dim r = Esegui("stat", argomenti & " """ & percorso & """")
            Return If(r.Codice = 0, r.Uscita.Trim(), "")
        End Function
    End Class

    Public Class Drive
        Private ReadOnly Percorso As String

        Friend Sub New(percorso As String)
            Me.Percorso = percorso
        End Sub

        Public ReadOnly Property IsReady As Boolean
            Get
                Return Directory.Exists(Percorso)
            End Get
        End Property

        ''' <summary>The filesystem id (statfs f_fsid), folded into 32 bits as a volume serial number.</summary>
        Public ReadOnly Property SerialNumber As Integer
            Get
                Dim id As ULong = Convert.ToUInt64(FileSystemObject.Stat("-f -c %i", Percorso), 16)
                Return CInt((id Xor (id >> 32)) And &H7FFFFFFFUL)
            End Get
        End Property
    End Class

End Namespace
