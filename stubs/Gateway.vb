Imports System.Text.RegularExpressions

' A plain stand-in for a router's UPnP internet gateway device. It answers an M-SEARCH on UDP
' <address>:1900 with the LOCATION of its description, which names one WANIPConnection:1 service
' (or the service type it is given) and its control URL, and keeps a table of port mappings for
' AddPortMapping, GetSpecificPortMappingEntry and DeletePortMapping, printing each change.
Public Class Gateway
    Public ReadOnly Address As String
    Public ReadOnly ServiceType As String
    Public ReadOnly HttpPort As Integer
    ''' <summary>
    ''' "6112/TCP" -> internal client and description.
    ''' </summary>
    Public ReadOnly Mappings As New Dictionary(Of String, String())
    Private Ssdp As UdpClient
    Private Http As New HttpListener

    Public Sub New(ByVal Address As String, Optional ByVal ServiceType As String = "urn:schemas-upnp-org:service:WANIPConnection:1", Optional ByVal HttpPort As Integer = 49152)
        Me.Address = Address
        Me.ServiceType = ServiceType
        Me.HttpPort = HttpPort
    End Sub

    Public Sub Start()
        Ssdp = New UdpClient(New IPEndPoint(IPAddress.Parse(Address), 1900))
        Http.Prefixes.Add("http://" & Address & ":" & HttpPort & "/")
        Http.Start()
        For Each Work As Threading.ThreadStart In New Threading.ThreadStart() {AddressOf AnswerSearches, AddressOf AnswerRequests}
            Dim T As New Threading.Thread(Work)
            T.IsBackground = True
            T.Start()
        Next
        Console.WriteLine("IGD: " & ServiceType & " at " & Address)
    End Sub

    Public Sub [Stop]()
        Ssdp.Close()
        Http.Close()
    End Sub

    Private Sub AnswerSearches()
        Try
            Do
                Dim From As New IPEndPoint(IPAddress.Any, 0)
                Dim Request As String = Encoding.ASCII.GetString(Ssdp.Receive(From))
                If Request.StartsWith("M-SEARCH") Then
                    ' Answers every M-SEARCH, whatever its ST, always as upnp:rootdevice; a real
                    ' device replies only to a search target it matches.
                    Dim Reply() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf &
                        "ST: upnp:rootdevice" & vbCrLf &
                        "LOCATION: http://" & Address & ":" & HttpPort & "/description.xml" & vbCrLf &
                        "USN: uuid:battlecraft-stand-in::upnp:rootdevice" & vbCrLf & vbCrLf)
                    Ssdp.Send(Reply, Reply.Length, From)
                End If
            Loop
        Catch ex As Exception
            ' closed
        End Try
    End Sub

    Private Sub AnswerRequests()
        Do
            Dim C As HttpListenerContext
            Try
                C = Http.GetContext()
            Catch ex As Exception
                Return ' closed
            End Try
            Try
                Dim Status As Integer = 200
                Dim Body As String
                If C.Request.HttpMethod = "GET" Then
                    ' The service sits straight in the root device's list, where a standard IGD
                    ' nests WANIPConnection inside embedded WANDevice and WANConnectionDevice
                    ' devices.
                    Body = "<?xml version=""1.0""?><root xmlns=""urn:schemas-upnp-org:device-1-0""><device>" &
                           "<deviceType>urn:schemas-upnp-org:device:InternetGatewayDevice:1</deviceType><serviceList><service>" &
                           "<serviceType>" & ServiceType & "</serviceType><controlURL>/control</controlURL>" &
                           "</service></serviceList></device></root>"
                Else
                    Dim Soap As String = New IO.StreamReader(C.Request.InputStream).ReadToEnd()
                    Body = Control(C.Request.Headers("SOAPAction"), Soap, Status)
                End If
                Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Body)
                C.Response.KeepAlive = False
                C.Response.StatusCode = Status
                C.Response.ContentType = "text/xml"
                C.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                C.Response.Close()
            Catch ex As Exception
                Console.WriteLine("IGD: " & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Carries out one SOAP action on the mapping table; a missing entry is fault 714.
    ''' </summary>
    Private Function Control(ByVal Action As String, ByVal Soap As String, ByRef Status As Integer) As String
        Action = Regex.Match(Action, "#(\w+)").Groups(1).Value
        Dim Key As String = Field(Soap, "NewExternalPort") & "/" & Field(Soap, "NewProtocol")
        Dim Result As String = ""
        SyncLock Mappings
            If Action = "AddPortMapping" Then
                ' Overwrites any existing mapping and ignores NewInternalPort, NewEnabled and
                ' NewLeaseDuration; a real IGD stores them and refuses a mapping held by another
                ' client with error 718.
                Mappings(Key) = {Field(Soap, "NewInternalClient"), Field(Soap, "NewPortMappingDescription")}
                Console.WriteLine("IGD: added " & Key & " -> " & String.Join(" ", Mappings(Key)))
            ElseIf Not Mappings.ContainsKey(Key) Then
                Status = 500
                Return Envelope("<s:Fault><faultcode>s:Client</faultcode><faultstring>UPnPError</faultstring><detail>" &
                                "<UPnPError xmlns=""urn:schemas-upnp-org:control-1-0""><errorCode>714</errorCode>" &
                                "<errorDescription>NoSuchEntryInArray</errorDescription></UPnPError></detail></s:Fault>")
            ElseIf Action = "GetSpecificPortMappingEntry" Then
                ' NewInternalPort echoes the external port and the lease is always 0, whatever was
                ' added.
                Result = "<NewInternalPort>" & Key.Split("/"c)(0) & "</NewInternalPort><NewInternalClient>" & Mappings(Key)(0) &
                         "</NewInternalClient><NewEnabled>1</NewEnabled><NewPortMappingDescription>" & Mappings(Key)(1) &
                         "</NewPortMappingDescription><NewLeaseDuration>0</NewLeaseDuration>"
            ElseIf Action = "DeletePortMapping" Then
                Mappings.Remove(Key)
                Console.WriteLine("IGD: deleted " & Key)
            End If
        End SyncLock
        Return Envelope("<u:" & Action & "Response xmlns:u=""" & ServiceType & """>" & Result & "</u:" & Action & "Response>")
    End Function

    Private Shared Function Field(ByVal Soap As String, ByVal Name As String) As String
        Return Regex.Match(Soap, "<" & Name & ">([^<]*)</" & Name & ">").Groups(1).Value
    End Function

    Private Shared Function Envelope(ByVal Body As String) As String
        Return "<?xml version=""1.0""?><s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/"" " &
               "s:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/""><s:Body>" & Body & "</s:Body></s:Envelope>"
    End Function
End Class
