' Stand-in for Word's interop (Microsoft.Office.Interop.Word): Word is a host program that doesn't
' run here. Only the members the library calls.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdReplace
        wdReplaceNone = 0
        wdReplaceOne = 1
        wdReplaceAll = 2
    End Enum

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
        wdExportFormatXPS = 18
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As Documents
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Selection As Selection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub PrintOut()
            Throw New NotImplementedException()
        End Sub
        Public Sub Quit()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Documents
        Public Function Open(FileName As Object) As Document
            Throw New NotImplementedException()
        End Function
        Public Sub Close()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Selection
        Public ReadOnly Property Find As Find
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Replacement
        Public Property Text As String
        Public Sub ClearFormatting()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Find
        Public Property Text As String
        Public ReadOnly Property Replacement As New Replacement
        Public Property Forward As Boolean
        Public Property Wrap As WdFindWrap
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean
        Public Sub ClearFormatting()
            Throw New NotImplementedException()
        End Sub
        Public Function Execute(Optional Replace As Object = Nothing) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Document
        Public Property Saved As Boolean
        Public ReadOnly Property Tables As Tables
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub SaveAs(FileName As Object)
            Throw New NotImplementedException()
        End Sub
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Tables
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Table
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Table
        Public ReadOnly Property Rows As Rows
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Columns As Columns
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Rows
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Row
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function Add() As Row
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Columns
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Row
        Public ReadOnly Property Cells As Cells
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Cells
        Default Public ReadOnly Property Item(Index As Integer) As Cell
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Cell
        Public ReadOnly Property Range As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Range
        Public Property Text As String
    End Class

End Namespace
