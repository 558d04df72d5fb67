' Stand-in for WMI (System.Management): Mono's own throws NotImplementedException. Only the members
' the library calls, for the two classes it asks for: Win32_Printer answers with the printers that
' CUPS offers, and SetDefaultPrinter makes one the default through lpoptions;
' Win32_NetworkAdapterConfiguration answers with the machine's network interfaces but loopback.
Imports System.Drawing.Printing
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly Proprieta As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ParamArray coppie As Object())
            For i As Integer = 0 To coppie.Length - 1 Step 2
                Proprieta(CStr(coppie(i))) = coppie(i + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' A name the object lacks throws KeyNotFoundException here, where WMI throws
                ' ManagementException; objects carry only the few properties that Di gives them.
                Return Proprieta(propertyName)
            End Get
        End Property

        Public Function InvokeMethod(methodName As String, args As Object()) As Object
            If methodName <> "SetDefaultPrinter" Then Throw New ManagementException("Method not found: " & methodName)
            Return Esegui("lpoptions", "-d """ & CStr(Me("name")) & """").Codice
        End Function
    End Class

    Public Class ManagementException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)

        Friend Shared Function Di(classe As String) As ManagementObjectCollection
            Dim c As New ManagementObjectCollection
            Select Case classe.Trim.ToUpperInvariant
                Case "WIN32_PRINTER"
                    For Each nome As String In PrinterSettings.InstalledPrinters
                        c.Add(New ManagementObject("name", nome))
                    Next
                Case "WIN32_NETWORKADAPTERCONFIGURATION"
                    For Each n As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                        If n.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
                        Dim ipv4 As Boolean = n.GetIPProperties().UnicastAddresses.Any(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork)
                        Dim mac As String = String.Join(":", n.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                        c.Add(New ManagementObject("Description", n.Name, "IPEnabled", ipv4 AndAlso n.OperationalStatus = OperationalStatus.Up, "MacAddress", mac))
                    Next
                Case Else
                    Throw New ManagementException("Invalid class: " & classe)
            End Select
            Return c
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Classe As String

        ''' <summary>Takes a query of the form "Select * from Class".</summary>
        Public Sub New(queryString As String)
            ' Only the text after FROM is kept, so a WHERE clause makes Di throw an invalid-class
            ' error, where WMI would filter the instances.
            Classe = queryString.Substring(queryString.ToUpperInvariant.IndexOf(" FROM ") + 6)
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return ManagementObjectCollection.Di(Classe)
        End Function
    End Class

    Public Class ManagementClass
        Private ReadOnly Classe As String

        Public Sub New(path As String)
            Classe = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return ManagementObjectCollection.Di(Classe)
        End Function
    End Class

End Namespace
