' Sends pending records from the protocollo table by email through a running Outlook instance,
' attaching each record's file and setting EmailInviata once Send returns. InviaEmailoutlook makes
' two passes over the shared Conn connection. The first pass handles records with a nonzero
' idavvocato, whose addresses come from avvocatiindirizzi. The second pass handles outgoing
' records with idavvocato 0, which carry their own email column. Each HTML body is read from a
' template file in the application directory, and only the first pass fills placeholders in it.
Imports System
Imports System.Management
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports ADODB.DataTypeEnum
Imports ADODB.ParameterDirectionEnum
Imports ADODB.CursorLocationEnum
Imports System.Net.mail

Public Partial Module Module1
    ''' <summary>
    ''' Shared ADODB connection behind every recordset in the module; nothing here opens or closes
    ''' it, so it must already be open when InviaEmailoutlook runs.
    ''' </summary>
    Public Conn As ADODB.Connection
    Sub InviaEmailoutlook()
        Dim RS As New ADODB.Recordset
        Dim RS1 As New ADODB.Recordset
        Dim RSpath As New ADODB.Recordset
        Dim nf, percorsofile As String
        ' Counts mails whose Send call returned without an exception.
        Dim contam As Int16
        ' Collects one text line for each record skipped because its file or its address is
        ' missing.
        Dim STRErr As String = ""
        contam = 0
        Dim Outlook As Boolean = False
        ' GetProcessesByName already filters by name, so Outlook becomes True as soon as any
        ' process named OUTLOOK is running; PROCESSNAME is read late-bound through Object.
        For Each p As Object In Process.GetProcessesByName("OUTLOOK")
            If p.PROCESSNAME = "OUTLOOK" Then Outlook = True
        Next
        If Not Outlook Then
            MsgBox("Aprire Outlook prima di inviare le email", vbExclamation)
            Exit Sub
        End If
        ' When percorsofile.txt exists, its first line replaces the application directory as the
        ' folder searched for attachment files; any read error keeps the default.
        Dim PERCORSO_FILE As String = My.Application.Info.DirectoryPath & "\percorsofile.txt"
        Dim percorso As String = My.Application.Info.DirectoryPath
        Try
            If File.Exists(PERCORSO_FILE) Then
                Using leggi As New StreamReader(PERCORSO_FILE)
                    Try
                        percorso = leggi.ReadLine
                    Catch
                    End Try
                End Using
            End If
        Catch
        End Try

        Dim mq, cm As String
        ' Static cursor with optimistic locking on the joined query; the left join keeps records
        ' that have no matching protocollooggetti row, leaving dd null for the subject.
        mq = "Select protocollo.*,protocollooggetti.oggetto as dd from protocollo left join protocollooggetti on protocollooggetti.id=protocollo.idoggetto where not EmailInviata and idavvocato<>0 and nomefile<>''"
        ' Static cursor with optimistic locking, so that the EmailInviata flag can be
        ' written back through RS.Update.
        RS.Open(mq, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        cm = ""
        Do While Not RS.EOF
            ' A new Outlook Application and mail item are created for each record and released to
            ' Nothing at the end of the iteration.
            Dim application As New Microsoft.Office.Interop.Outlook.Application
            Dim item As Microsoft.Office.Interop.Outlook._MailItem = application.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
            Dim testo, corpor As String
            testo = ""
            corpor = ""
            cm = ""
            ' For example, percorso "C:\dati" and nomefile "a.pdf" give "C:\dati\a.pdf"; if that
            ' file is absent, the record is only listed under "Manca file".
            nf = percorso & "\" & RS.Fields("nomefile").Value
            If File.Exists(nf) Then
                ' If no avvocati row matches, nothing is sent and no STRErr line is written; RS1
                ' is still closed for each record whose file exists.
                RS1.Open("Select * from avvocati where id=" & CLng(RS.Fields("idavvocato").Value), Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not RS1.BOF Then
                    RSpath.Open("Select * from avvocatiindirizzi where idavvocato=" & CLng(RS.Fields("idavvocato").Value) & " and ucase(tipo) in ('PEC')", Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While Not RSpath.EOF
                        If InStr(RSpath.Fields("indirizzo").Value, "@") > 0 Then
                            cm = cm & RSpath.Fields("indirizzo").Value & ";"
                        End If
                        RSpath.MoveNext()
                    Loop
                    RSpath.Close()
                    ' EMAIL entries are queried only when no PEC address qualified, so a record
                    ' never mixes the two kinds.
                    If cm = "" Then
                        'PROVO CON LA MAIL
                        RSpath.Open("Select * from avvocatiindirizzi where idavvocato=" & CLng(RS.Fields("idavvocato").Value) & " and ucase(tipo) in ('EMAIL')", Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        Do While Not RSpath.EOF
                            If InStr(RSpath.Fields("indirizzo").Value, "@") > 0 Then
                                cm = cm & RSpath.Fields("indirizzo").Value & ";"
                            End If
                            RSpath.MoveNext()
                        Loop
                        RSpath.Close()
                    End If
                    If cm <> "" Then
                        item.To = cm
                        item.Subject = NullotoVuoto(RS.Fields("dd").Value)
                        ' entrata selects corpoe.htm when true and corpou.htm otherwise; if
                        ' reading fails, corpor stays empty and the mail goes out with an empty
                        ' body.
                        If RS.Fields("entrata").Value Then
                            Try
                                Using leggi As New StreamReader(My.Application.Info.DirectoryPath & "\corpoe.htm")
                                    corpor = leggi.ReadToEnd
                                    leggi.Close()
                                    leggi.Dispose()
                                End Using
                            Catch
                            End Try

                        Else
                            Try
                                Using leggi As New StreamReader(My.Application.Info.DirectoryPath & "\corpou.htm")
                                    corpor = leggi.ReadToEnd
                                    leggi.Close()
                                    leggi.Dispose()
                                End Using
                            Catch
                            End Try

                        End If
                        testo = corpor
                        ' Each Replace is case-sensitive and changes every occurrence, so
                        ' "avvocato", "gg/mm/aaaa" or "000" appearing anywhere in the template is
                        ' overwritten; the date uses the culture's short date pattern "d".
                        testo = Replace(testo, "avvocato", RS1.Fields("titolo").Value & " " & RS1.Fields("nominativo").Value, 1, -1, vbBinaryCompare)
                        testo = Replace(testo, "gg/mm/aaaa", Strings.Format(RS.Fields("data").Value, "d"), 1, -1, vbBinaryCompare)
                        testo = Replace(testo, "000", RS.Fields("progressivo").Value, 1, -1, vbBinaryCompare)
                        item.HTMLBody = testo
                        Dim allegato As String = ""
                        If File.Exists(nf) Then
                            allegato = nf
                        End If
                        Dim posizione As String
                        ' The body length is stored as a string and converted back to a number in
                        ' posizione + 1, which places the attachment after the body text; the full
                        ' path doubles as display name.
                        posizione = item.HTMLBody.Length

                        Dim attachments As Microsoft.Office.Interop.Outlook.Attachments = item.Attachments
                        Dim attachment As Microsoft.Office.Interop.Outlook.Attachment
                        attachment = attachments.Add(allegato, , posizione + 1, allegato)
                        Try
                            ' The flag is set only after Send returns, so a failed send is tried
                            ' again on the next run.
                            item.Send()
                            contam = contam + 1
                            RS.Fields("emailinviata").Value = True
                            RS.Update()
                        Catch ex As Exception

                        End Try

                        attachment = Nothing
                        attachments = Nothing
                    Else
                        ' Records with no usable PEC or EMAIL address are listed with date,
                        ' progressivo and nominativo.
                        STRErr = STRErr & "Manca indirizzo: " & RS.Fields("data").Value & " " & RS.Fields("progressivo").Value & " " & RS1.Fields("nominativo").Value & vbNewLine
                    End If
                End If
                RS1.Close()
            Else
                STRErr = STRErr & "Manca file: " & RS.Fields("data").Value & " " & RS.Fields("progressivo").Value & vbNewLine
            End If
            application = Nothing
            item = Nothing
            RS.MoveNext()
        Loop
        RS.Close()

        ' Second pass: outgoing records (not entrata) with idavvocato 0 and an email column
        ' containing "@", still unsent and with a file name.
        mq = "Select protocollo.*,protocollooggetti.oggetto as dd from protocollo left join protocollooggetti on protocollooggetti.id=protocollo.idoggetto where not entrata and not EmailInviata and idavvocato=0 and email like '%@%' and nomefile<>''"
        RS.Open(mq, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        cm = ""
        Do While Not RS.EOF
            Dim application As New Microsoft.Office.Interop.Outlook.Application
            Dim item As Microsoft.Office.Interop.Outlook._MailItem = application.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
            Dim testo, corpor As String
            testo = ""
            corpor = ""
            cm = ""
            nf = percorso & "\" & RS.Fields("nomefile").Value
            If File.Exists(nf) Then
                ' The email column is used as the recipient unchanged, with no lookup in
                ' avvocatiindirizzi.
                cm = RS.Fields("email").Value

                item.To = cm
                item.Subject = NullotoVuoto(RS.Fields("dd").Value)
                Try
                    ' corpot.htm is sent as read, with no placeholder replacement.
                    Using leggi As New StreamReader(My.Application.Info.DirectoryPath & "\corpot.htm")
                        corpor = leggi.ReadToEnd
                        leggi.Close()
                        leggi.Dispose()
                    End Using
                Catch
                End Try

                testo = corpor
                item.HTMLBody = testo
                Dim allegato As String = ""
                If File.Exists(nf) Then
                    allegato = nf
                End If
                Dim posizione As String
                posizione = item.HTMLBody.Length

                Dim attachments As Microsoft.Office.Interop.Outlook.Attachments = item.Attachments
                Dim attachment As Microsoft.Office.Interop.Outlook.Attachment
                attachment = attachments.Add(allegato, , posizione + 1, allegato)
                Try
                    item.Send()
                    contam = contam + 1
                    RS.Fields("emailinviata").Value = True
                    RS.Update()
                Catch ex As Exception

                End Try
                attachment = Nothing
                attachments = Nothing
            End If
            application = Nothing
            item = Nothing
            RS.MoveNext()
        Loop
        RS.Close()

    End Sub
    ''' <summary>
    ''' Repeats the process check from the start of InviaEmailoutlook, returning True when any
    ''' process named OUTLOOK is running.
    ''' </summary>
    Function OutlookAperto() As Boolean
        OutlookAperto = False
        For Each p As Object In Process.GetProcessesByName("OUTLOOK")
            If p.PROCESSNAME = "OUTLOOK" Then OutlookAperto = True
        Next
    End Function
End Module
