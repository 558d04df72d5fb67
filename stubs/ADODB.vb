' Stand-in for Microsoft's ADO COM library (ADODB), which no registry serves and COM can't run here.
' It holds only the members the library calls and does the real work on MariaDB through MySql.Data:
' a Recordset is a static client-side cursor loaded in full when it opens.
Imports System.Globalization
Imports System.Text
Imports MySql.Data.MySqlClient

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBSTR = 8
        adBoolean = 11
        adVariant = 12
        adDecimal = 14
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adGUID = 72
        adBinary = 128
        adChar = 129
        adWChar = 130
        adNumeric = 131
        adDBDate = 133
        adDBTime = 134
        adDBTimeStamp = 135
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
        adVarBinary = 204
        adLongVarBinary = 205
    End Enum

    Public Enum ParameterDirectionEnum
        adParamUnknown = 0
        adParamInput = 1
        adParamOutput = 2
        adParamInputOutput = 3
        adParamReturnValue = 4
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdTable = 2
        adCmdStoredProc = 4
        adCmdUnknown = 8
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum FieldAttributeEnum
        adFldMayDefer = 2
        adFldUpdatable = 4
        adFldUnknownUpdatable = 8
        adFldFixed = 16
        adFldIsNullable = 32
        adFldMayBeNull = 64
        adFldLong = 128
        adFldRowID = 256
        adFldKeyColumn = 32768
    End Enum

    Public Class Connection
        Friend Db As MySqlConnection
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>Takes the ODBC-style string of the library; its Driver or Provider part is dropped.</summary>
        Public Sub Open(ConnectionString As String)
            ' ADO's Connection.Open also takes an optional user ID, password and options, and it
            ' can use a ConnectionString set beforehand. This stub needs the connection string
            ' passed in as its argument.
            Dim parti As New List(Of String)
            For Each parte As String In ConnectionString.Split(";"c)
                Dim chiave As String = parte.Split("="c)(0).Trim.ToUpperInvariant
                If parte.Trim <> "" AndAlso chiave <> "DRIVER" AndAlso chiave <> "PROVIDER" Then parti.Add(parte)
            Next
            Db = New MySqlConnection(String.Join(";", parti))
            Db.Open()
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                If Db IsNot Nothing AndAlso Db.State = Data.ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        ''' <summary>
        ''' ADO's Connection.Execute returns a Recordset and can report the number of records
        ''' affected. This stub runs the text as a non-query and returns nothing, so a SELECT passed
        ''' here yields no rows.
        ''' </summary>
        Public Sub Execute(CommandText As String)
            Using c As New MySqlCommand(CommandText, Db)
                c.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Db.Close()
        End Sub
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits List(Of Parameter)

        Public Sub Append(p As Parameter)
            Add(p)
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        ''' <summary>
        ''' CommandType is stored but never read, so every command runs its CommandText as SQL text.
        ''' ADO, by contrast, selects all rows of the named table for adCmdTable and calls the named
        ''' procedure for adCmdStoredProc.
        ''' </summary>
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Binds the parameters, in order, to the ? markers that stand outside quotes.</summary>
        Friend Function Prepara() As MySqlCommand
            Dim testo As New StringBuilder
            Dim virgolette As Char = Nothing
            Dim n As Integer = 0
            For Each ch As Char In CommandText
                If virgolette <> Nothing Then
                    If ch = virgolette Then virgolette = Nothing
                    testo.Append(ch)
                ElseIf ch = "'"c OrElse ch = """"c OrElse ch = "`"c Then
                    virgolette = ch
                    testo.Append(ch)
                ElseIf ch = "?"c Then
                    testo.Append("@p" & n)
                    n += 1
                Else
                    testo.Append(ch)
                End If
            Next
            Dim c As New MySqlCommand(testo.ToString, ActiveConnection.Db)
            For i As Integer = 0 To Parameters.Count - 1
                ' Only each parameter's Value is sent, in list order. Type, Size and Direction are
                ' ignored, so an output or return-value parameter never gets a value back as it
                ' would under ADO.
                c.Parameters.AddWithValue("@p" & i, If(Parameters(i).Value, DBNull.Value))
            Next
            Return c
        End Function

        ''' <summary>
        ''' ADO's Command.Execute returns a Recordset. Here the statement runs as a non-query and
        ''' nothing is returned.
        ''' </summary>
        Public Sub Execute()
            Using c As MySqlCommand = Prepara()
                c.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Friend Class Colonna
        Public Nome As String
        Public Tabella As String
        Public NomeBase As String
        Public Tipo As DataTypeEnum
        Public TipoNet As System.Type
        Public Chiave As Boolean
        Public AutoIncremento As Boolean
        Public Attributi As Integer
    End Class

    Public Class Recordset
        Friend Colonne As New List(Of Colonna)
        Friend Righe As New List(Of Object())
        Friend Modificate As New List(Of HashSet(Of Integer))
        Private Posizione As Integer
        Private Nuova As Boolean
        Private Db As Connection
        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly

        ''' <summary>
        ''' The Options argument is ignored, and CursorType and LockType are only stored. The result
        ''' is always loaded in full as a static set, whereas in ADO these arguments choose how the
        ''' cursor behaves.
        ''' </summary>
        Public Sub Open(Source As Object, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            Dim comando As Command = TryCast(Source, Command)
            If comando Is Nothing Then comando = New Command With {.ActiveConnection = TryCast(ActiveConnection, Connection), .CommandText = CStr(Source)}
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            Db = comando.ActiveConnection
            Colonne.Clear()
            Righe.Clear()
            Modificate.Clear()
            Using c As MySqlCommand = comando.Prepara(), lettore As MySqlDataReader = c.ExecuteReader()
                Dim schema As DataTable = lettore.GetSchemaTable()
                For Each r As DataRow In schema.Rows
                    Colonne.Add(NuovaColonna(r))
                Next
                While lettore.Read()
                    Dim valori(lettore.FieldCount - 1) As Object
                    lettore.GetValues(valori)
                    Righe.Add(valori)
                    Modificate.Add(New HashSet(Of Integer))
                End While
            End Using
            Posizione = 0
            Nuova = False
        End Sub

        Private Shared Function NuovaColonna(r As DataRow) As Colonna
            Dim c As New Colonna With {.Nome = CStr(r("ColumnName")), .Tabella = If(TypeOf r("BaseTableName") Is String, CStr(r("BaseTableName")), ""),
                .NomeBase = If(TypeOf r("BaseColumnName") Is String, CStr(r("BaseColumnName")), CStr(r("ColumnName"))),
                .TipoNet = CType(r("DataType"), System.Type), .Chiave = r("IsKey").Equals(True), .AutoIncremento = r("IsAutoIncrement").Equals(True)}
            Dim provider As MySqlDbType = CType(r("ProviderType"), MySqlDbType)
            Dim lungo As Boolean = False
            Select Case System.Type.GetTypeCode(c.TipoNet)
                Case TypeCode.Boolean : c.Tipo = DataTypeEnum.adBoolean
                Case TypeCode.SByte, TypeCode.Byte : c.Tipo = DataTypeEnum.adTinyInt
                Case TypeCode.Int16, TypeCode.UInt16 : c.Tipo = DataTypeEnum.adSmallInt
                Case TypeCode.Int32, TypeCode.UInt32 : c.Tipo = DataTypeEnum.adInteger
                Case TypeCode.Int64, TypeCode.UInt64 : c.Tipo = DataTypeEnum.adBigInt
                Case TypeCode.Single : c.Tipo = DataTypeEnum.adSingle
                Case TypeCode.Double : c.Tipo = DataTypeEnum.adDouble
                Case TypeCode.Decimal : c.Tipo = DataTypeEnum.adNumeric
                Case TypeCode.DateTime
                    c.Tipo = If(provider = MySqlDbType.Date OrElse provider = MySqlDbType.Newdate, DataTypeEnum.adDBDate, DataTypeEnum.adDBTimeStamp)
                Case TypeCode.String
                    lungo = CInt(r("ColumnSize")) > 65535 OrElse provider = MySqlDbType.Text OrElse provider = MySqlDbType.MediumText OrElse provider = MySqlDbType.LongText OrElse provider = MySqlDbType.TinyText OrElse provider = MySqlDbType.Blob
                    c.Tipo = If(lungo, DataTypeEnum.adLongVarWChar, DataTypeEnum.adVarWChar)
                Case Else
                    If c.TipoNet Is GetType(TimeSpan) Then
                        c.Tipo = DataTypeEnum.adDBTime
                    ElseIf c.TipoNet Is GetType(Guid) Then
                        c.Tipo = DataTypeEnum.adGUID
                    Else
                        c.Tipo = DataTypeEnum.adLongVarBinary
                        lungo = True
                    End If
            End Select
            c.Attributi = FieldAttributeEnum.adFldUnknownUpdatable
            If Not lungo AndAlso c.Tipo <> DataTypeEnum.adVarWChar Then c.Attributi += FieldAttributeEnum.adFldFixed
            If lungo Then c.Attributi += FieldAttributeEnum.adFldLong
            If r("AllowDBNull").Equals(True) Then c.Attributi += FieldAttributeEnum.adFldIsNullable + FieldAttributeEnum.adFldMayBeNull
            Return c
        End Function

        Public ReadOnly Property BOF As Boolean
            Get
                Return Righe.Count = 0 OrElse Posizione < 0
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Posizione >= Righe.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me, Posizione)
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            Posizione += 1
        End Sub

        Public Sub MoveFirst()
            Posizione = 0
        End Sub

        ''' <summary>
        ''' AddNew, and Update below, never check LockType, so they also work on a recordset opened
        ''' read-only. ADO raises an error there because such a recordset does not support updating.
        ''' ADO's Update also accepts optional Fields and Values arguments, which this stub does
        ''' not.
        ''' </summary>
        Public Sub AddNew()
            Dim valori(Colonne.Count - 1) As Object
            For i As Integer = 0 To valori.Length - 1
                valori(i) = DBNull.Value
            Next
            Righe.Add(valori)
            Modificate.Add(New HashSet(Of Integer))
            Posizione = Righe.Count - 1
            Nuova = True
        End Sub

        ''' <summary>
        ''' Writes the current row into the query's base table: a new row is inserted, a fetched one is
        ''' updated by its key. The row's fields are then read back as stored.
        ''' </summary>
        Public Sub Update()
            If EOF OrElse BOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            Dim cambiate As HashSet(Of Integer) = Modificate(Posizione)
            Dim tabella As String = Colonne(0).Tabella
            Dim riga As Object() = Righe(Posizione)
            Dim chiave As Integer = Colonne.FindIndex(Function(c) c.Tabella = tabella AndAlso c.Chiave)
            If chiave < 0 Then chiave = Colonne.FindIndex(Function(c) c.Tabella = tabella AndAlso c.AutoIncremento)
            Dim valoreChiave As Object = If(chiave >= 0, riga(chiave), Nothing)
            If cambiate.Count > 0 Then
                Using c As New MySqlCommand("", Db.Db)
                    Dim nomi As New List(Of String)
                    For Each i As Integer In cambiate
                        If Colonne(i).Tabella = tabella Then
                            nomi.Add("`" & Colonne(i).NomeBase & "`")
                            c.Parameters.AddWithValue("@p" & nomi.Count, riga(i))
                        End If
                    Next
                    If Nuova Then
                        Dim segnaposti As New List(Of String)
                        For i As Integer = 1 To nomi.Count
                            segnaposti.Add("@p" & i)
                        Next
                        c.CommandText = "insert into `" & tabella & "` (" & String.Join(",", nomi) & ") values (" & String.Join(",", segnaposti) & ")"
                    Else
                        For i As Integer = 0 To nomi.Count - 1
                            nomi(i) &= "=@p" & (i + 1)
                        Next
                        c.CommandText = "update `" & tabella & "` set " & String.Join(",", nomi) & " where `" & Colonne(chiave).NomeBase & "`=@chiave"
                        c.Parameters.AddWithValue("@chiave", valoreChiave)
                    End If
                    c.ExecuteNonQuery()
                    If Nuova AndAlso chiave >= 0 AndAlso Colonne(chiave).AutoIncremento Then valoreChiave = c.LastInsertedId
                    If Nuova AndAlso chiave >= 0 AndAlso Not Colonne(chiave).AutoIncremento Then valoreChiave = riga(chiave)
                End Using
                If chiave >= 0 Then
                    Using c As New MySqlCommand("select * from `" & tabella & "` where `" & Colonne(chiave).NomeBase & "`=@chiave", Db.Db)
                        c.Parameters.AddWithValue("@chiave", valoreChiave)
                        Using lettore As MySqlDataReader = c.ExecuteReader()
                            If lettore.Read() Then
                                For i As Integer = 0 To Colonne.Count - 1
                                    If Colonne(i).Tabella = tabella Then riga(i) = lettore(Colonne(i).NomeBase)
                                Next
                            End If
                        End Using
                    End Using
                End If
            End If
            cambiate.Clear()
            Nuova = False
        End Sub

        ''' <summary>
        ''' Calling Close a second time just clears the lists again without error, whereas ADO
        ''' raises an error when a Recordset that is already closed is closed.
        ''' </summary>
        Public Sub Close()
            Db = Nothing
            Righe.Clear()
            Modificate.Clear()
            Colonne.Clear()
        End Sub
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly Origine As Recordset
        Private ReadOnly Riga As Integer

        Friend Sub New(origine As Recordset, riga As Integer)
            Me.Origine = origine
            Me.Riga = riga
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Origine.Colonne.Count
            End Get
        End Property

        ''' <summary>A field by its position or by its name, in any case.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim i As Integer
                If TypeOf Index Is String Then
                    i = Origine.Colonne.FindIndex(Function(c) String.Equals(c.Nome, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If i < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & CStr(Index))
                Else
                    i = CInt(Index)
                End If
                Return New Field(Origine, Riga, i)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lista As New List(Of Field)
            For i As Integer = 0 To Count - 1
                lista.Add(New Field(Origine, Riga, i))
            Next
            Return lista.GetEnumerator()
        End Function
    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

    Public Class Properties
        Private ReadOnly Colonna As Colonna

        Friend Sub New(c As Colonna)
            Colonna = c
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As [Property]
            Get
                ' Only "IsAutoIncrement" is recognised and any other name throws here, while ADO's
                ' Field.Properties collection exposes further provider properties by name.
                Select Case CStr(Index).ToUpperInvariant
                    Case "ISAUTOINCREMENT" : Return New [Property] With {.Value = Colonna.AutoIncremento}
                End Select
                Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & CStr(Index))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One column of the row that was current when the field was taken, which it keeps after a move or Close. As under ADO, a field used as
    ''' a value stands for its Value: in conversions, operators, Format and a grid cell's text.
    ''' </summary>
    Public Class Field
        Implements IConvertible, IFormattable

        Private ReadOnly Colonna As Colonna
        ''' <summary>
        ''' An ADO Field reads whichever record is current in its Recordset, so a Field object kept
        ''' across MoveNext sees the new record. This one stays tied to the row array it captured
        ''' when it was created.
        ''' </summary>
        Private ReadOnly Riga As Object()
        Private ReadOnly Modificate As HashSet(Of Integer)
        Private ReadOnly Indice As Integer

        Friend Sub New(origine As Recordset, riga As Integer, indice As Integer)
            Colonna = origine.Colonne(indice)
            If riga >= 0 AndAlso riga < origine.Righe.Count Then
                Me.Riga = origine.Righe(riga)
                Modificate = origine.Modificate(riga)
            End If
            Me.Indice = indice
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Colonna.Nome
            End Get
        End Property

        Public ReadOnly Property Type As DataTypeEnum
            Get
                Return Colonna.Tipo
            End Get
        End Property

        Public ReadOnly Property Attributes As Integer
            Get
                Return Colonna.Attributi
            End Get
        End Property

        Public ReadOnly Property Properties As Properties
            Get
                Return New Properties(Colonna)
            End Get
        End Property

        Public Property Value As Object
            Get
                If Riga Is Nothing Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return Riga(Indice)
            End Get
            Set(v As Object)
                If Riga Is Nothing Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                If v Is Nothing OrElse TypeOf v Is DBNull Then
                    v = DBNull.Value
                ElseIf TypeOf v Is Field Then
                    v = DirectCast(v, Field).Value
                End If
                If Not TypeOf v Is DBNull AndAlso Not Colonna.TipoNet.IsInstanceOfType(v) Then
                    If Colonna.TipoNet Is GetType(Boolean) AndAlso TypeOf v Is String Then
                        v = CBool(v)
                    ElseIf TypeOf v Is IConvertible Then
                        v = Convert.ChangeType(v, Colonna.TipoNet, CultureInfo.CurrentCulture)
                    End If
                End If
                Riga(Indice) = v
                Modificate.Add(Indice)
            End Set
        End Property

        ''' <summary>The value as text; a null reads as an empty string.</summary>
        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, CultureInfo.CurrentCulture)
        End Function

        Public Overloads Function ToString(format As String, formatProvider As IFormatProvider) As String Implements IFormattable.ToString
            Dim f As IFormattable = TryCast(Value, IFormattable)
            If f Is Nothing Then Return ToString()
            Return f.ToString(format, formatProvider)
        End Function

        Private ReadOnly Property Convertibile As IConvertible
            Get
                Dim v As Object = Value
                If TypeOf v Is DBNull Then Return ""
                Return DirectCast(v, IConvertible)
            End Get
        End Property

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convertibile.GetTypeCode()
        End Function
        Public Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convertibile.ToBoolean(p)
        End Function
        Public Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convertibile.ToChar(p)
        End Function
        Public Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convertibile.ToSByte(p)
        End Function
        Public Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convertibile.ToByte(p)
        End Function
        Public Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convertibile.ToInt16(p)
        End Function
        Public Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convertibile.ToUInt16(p)
        End Function
        Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convertibile.ToInt32(p)
        End Function
        Public Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convertibile.ToUInt32(p)
        End Function
        Public Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convertibile.ToInt64(p)
        End Function
        Public Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convertibile.ToUInt64(p)
        End Function
        Public Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convertibile.ToSingle(p)
        End Function
        Public Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convertibile.ToDouble(p)
        End Function
        Public Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convertibile.ToDecimal(p)
        End Function
        Public Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convertibile.ToDateTime(p)
        End Function
        Public Overloads Function ToString(p As IFormatProvider) As String Implements IConvertible.ToString
            Return Convertibile.ToString(p)
        End Function
        Public Function ToType(t As System.Type, p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convertibile.ToType(t, p)
        End Function

        Private Shared Function V(o As Object) As Object
            If TypeOf o Is Field Then Return DirectCast(o, Field).Value
            Return o
        End Function

        Public Shared Narrowing Operator CType(f As Field) As String
            Return f.ToString()
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Decimal
            Return CDec(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Double
            Return CDbl(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Single
            Return CSng(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Long
            Return CLng(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Integer
            Return CInt(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Short
            Return CShort(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Boolean
            Return CBool(f.Value)
        End Operator
        Public Shared Narrowing Operator CType(f As Field) As Date
            Return CDate(f.Value)
        End Operator

        Public Shared Operator &(a As Field, b As Object) As String
            Return a.ToString() & CStr(V(b))
        End Operator
        Public Shared Operator &(a As Object, b As Field) As String
            Return CStr(V(a)) & b.ToString()
        End Operator
        Public Shared Operator &(a As Field, b As Field) As String
            Return a.ToString() & b.ToString()
        End Operator
        Public Shared Operator +(a As Field, b As Object) As Object
            Return a.Value + V(b)
        End Operator
        Public Shared Operator +(a As Object, b As Field) As Object
            Return V(a) + b.Value
        End Operator
        Public Shared Operator +(a As Field, b As Field) As Object
            Return a.Value + b.Value
        End Operator
        Public Shared Operator -(a As Field, b As Object) As Object
            Return a.Value - V(b)
        End Operator
        Public Shared Operator -(a As Object, b As Field) As Object
            Return V(a) - b.Value
        End Operator
        Public Shared Operator -(a As Field, b As Field) As Object
            Return a.Value - b.Value
        End Operator
        Public Shared Operator *(a As Field, b As Object) As Object
            Return a.Value * V(b)
        End Operator
        Public Shared Operator *(a As Object, b As Field) As Object
            Return V(a) * b.Value
        End Operator
        Public Shared Operator *(a As Field, b As Field) As Object
            Return a.Value * b.Value
        End Operator
        Public Shared Operator /(a As Field, b As Object) As Object
            Return a.Value / V(b)
        End Operator
        Public Shared Operator /(a As Object, b As Field) As Object
            Return V(a) / b.Value
        End Operator
        Public Shared Operator /(a As Field, b As Field) As Object
            Return a.Value / b.Value
        End Operator
        Public Shared Operator =(a As Field, b As Object) As Object
            Return a.Value = V(b)
        End Operator
        Public Shared Operator <>(a As Field, b As Object) As Object
            Return a.Value <> V(b)
        End Operator
        Public Shared Operator =(a As Object, b As Field) As Object
            Return V(a) = b.Value
        End Operator
        Public Shared Operator <>(a As Object, b As Field) As Object
            Return V(a) <> b.Value
        End Operator
        Public Shared Operator =(a As Field, b As Field) As Object
            Return a.Value = b.Value
        End Operator
        Public Shared Operator <>(a As Field, b As Field) As Object
            Return a.Value <> b.Value
        End Operator
        Public Shared Operator <(a As Field, b As Object) As Object
            Return a.Value < V(b)
        End Operator
        Public Shared Operator >(a As Field, b As Object) As Object
            Return a.Value > V(b)
        End Operator
        Public Shared Operator <=(a As Field, b As Object) As Object
            Return a.Value <= V(b)
        End Operator
        Public Shared Operator >=(a As Field, b As Object) As Object
            Return a.Value >= V(b)
        End Operator
    End Class

End Namespace
