' Stand-in for Excel's interop (Microsoft.Office.Interop.Excel): Excel is a host program that
' doesn't run here. Only the members the library calls.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFixedFormatType
        xlTypePDF = 0
        xlTypeXPS = 1
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As Workbooks
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Quit()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Workbook
            Throw New NotImplementedException()
        End Function
        Public Sub Close()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Workbook
        Public Property Saved As Boolean
        Public ReadOnly Property Worksheets As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Activate()
            Throw New NotImplementedException()
        End Sub
        Public Sub PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Worksheet
        Public ReadOnly Property Cells As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property UsedRange As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Pictures As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Range
        Default Public ReadOnly Property Item(Row As Object, Optional Column As Object = Nothing) As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Property Value As Object
        Public ReadOnly Property Address As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function Find(What As Object) As Range
            Throw New NotImplementedException()
        End Function
        Public Function Replace(What As Object, Replacement As Object, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing, Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing, Optional ReplaceFormat As Object = Nothing) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Throw New NotImplementedException()
        End Function
        Public Function Insert() As Object
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
