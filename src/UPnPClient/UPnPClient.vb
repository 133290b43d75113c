' Asks the gateways of the local network interfaces, through UPnP, to add, delete or look up a
' port mapping. The public interface-level functions walk every interface and each of its
' gateways, calling per-gateway overloads, and stop at the first gateway that succeeds. Each
' per-gateway overload first sends an SSDP search to that gateway on UDP 1900, reads the Location
' header of the reply, downloads the device description and keeps its HTTP port. The service
' helpers then cut the controlURL that follows the WANIPConnection or WANPPPConnection service
' type out of that description and POST a SOAP action to it. Nothing is cached, so every call
' repeats discovery.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Net.NetworkInformation

Namespace UPnPClient
Module UPnPClient

    ''' <summary>
    ''' The same number is used as both external and internal port. Errors are swallowed, so False
    ''' means no gateway on any interface accepted the mapping or none answered.
    ''' </summary>
    Public Function OpenFirewallPort(ByVal port As Integer, ByVal protocol As ProtocolType) As Boolean
        Dim Nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        For Each ni As NetworkInterface In Nics
            Try
                ' Only the first IPv4 unicast address of each interface is used as the internal
                ' client. An interface with none throws here and is skipped.
                Dim LocalMachineIP As String = ni.GetIPProperties.UnicastAddresses.First(Function(u) u.Address.AddressFamily = AddressFamily.InterNetwork).Address.ToString
                For Each gateway As GatewayIPAddressInformation In ni.GetIPProperties.GatewayAddresses
                    Try
                        ' The per-gateway Catch lets a thrown SOAP or parse error fall through to
                        ' the next gateway instead of ending the search.
                        If OpenFirewallPort(LocalMachineIP, gateway.Address.ToString, port, protocol) Then Return True
                    Catch
                    End Try
                Next
            Catch
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only a mapping whose description equals APP.Name is deleted, so another program's mapping on
    ''' the same port and protocol is left alone. GetPortStatus runs discovery too, so each gateway
    ''' is searched twice on this path.
    ''' </summary>
    Public Function CloseFirewallPort(ByVal port As Integer, ByVal protocol As ProtocolType) As Boolean
        Dim Nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        If GetPortStatus(port, protocol, APP.Name) Then
            For Each ni As NetworkInterface In Nics
                Try
                    ' Here the first unicast address of any family is taken. The delete request
                    ' does not carry it. An interface with no unicast address throws and is
                    ' skipped by the outer Catch.
                    Dim LocalMachineIP As String = ni.GetIPProperties.UnicastAddresses(0).Address.ToString
                    For Each gateway As GatewayIPAddressInformation In ni.GetIPProperties.GatewayAddresses
                        Try
                            If CloseFirewallPort(LocalMachineIP, gateway.Address.ToString, port, protocol) Then Return True
                        Catch
                        End Try
                    Next
                Catch
                End Try
            Next
        Else
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when any gateway reports a mapping for this external port and protocol whose
    ''' description matches Description, ignoring case.
    ''' </summary>
    Public Function GetPortStatus(ByVal port As Integer, ByVal protocol As ProtocolType, ByVal Description As String) As Boolean
        Dim Nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        For Each ni As NetworkInterface In Nics
            Try
                Dim LocalMachineIP As String = ni.GetIPProperties.UnicastAddresses(0).Address.ToString
                For Each gateway As GatewayIPAddressInformation In ni.GetIPProperties.GatewayAddresses
                    Try
                        If GetPortStatus(LocalMachineIP, gateway.Address.ToString, port, protocol, Description) Then Return True
                    Catch
                    End Try
                Next
            Catch
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' WANPPPConnection is tried only when WANIPConnection returns False, which happens when that
    ''' service type is absent from the description. A failed SOAP call on the IP service throws to
    ''' the caller, so the PPP service is then not tried.
    ''' </summary>
    Function OpenFirewallPort(ByVal machineIP As String, ByVal firewallIP As String, ByVal openPort As Integer, ByVal protocol As ProtocolType) As Boolean
        Dim gatewayPort As Integer = -1

        Dim services As String = getServicesFromDevice(firewallIP, gatewayPort)

        ' gatewayPort stays -1 when no SSDP reply or no Location header was found, so no SOAP
        ' request is made.
        If gatewayPort < 0 Then Return False

        If openPortFromService(services, "urn:schemas-upnp-org:service:WANIPConnection:1", machineIP, firewallIP, gatewayPort, openPort, protocol) Then Return True

        If openPortFromService(services, "urn:schemas-upnp-org:service:WANPPPConnection:1", machineIP, firewallIP, gatewayPort, openPort, protocol) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Same discovery and service order as opening, but the helper sends DeletePortMapping.
    ''' </summary>
    Function CloseFirewallPort(ByVal machineIP As String, ByVal firewallIP As String, ByVal closePort As Integer, ByVal protocol As ProtocolType) As Boolean
        Dim gatewayPort As Integer = -1

        Dim services As String = getServicesFromDevice(firewallIP, gatewayPort)

        If gatewayPort < 0 Then Return False

        If closePortFromService(services, "urn:schemas-upnp-org:service:WANIPConnection:1", firewallIP, gatewayPort, closePort, protocol) Then Return True

        If closePortFromService(services, "urn:schemas-upnp-org:service:WANPPPConnection:1", firewallIP, gatewayPort, closePort, protocol) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Same discovery and service order as opening, but the helper sends
    ''' GetSpecificPortMappingEntry and checks the description in the reply.
    ''' </summary>
    Function GetPortStatus(ByVal machineIP As String, ByVal firewallIP As String, ByVal port As Integer, ByVal protocol As ProtocolType, ByVal Description As String) As Boolean
        Dim gatewayPort As Integer = -1

        Dim services As String = getServicesFromDevice(firewallIP, gatewayPort)

        If gatewayPort < 0 Then Return False

        If GetPortFromService(services, "urn:schemas-upnp-org:service:WANIPConnection:1", firewallIP, gatewayPort, port, protocol, Description) Then Return True

        If GetPortFromService(services, "urn:schemas-upnp-org:service:WANPPPConnection:1", firewallIP, gatewayPort, port, protocol, Description) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Returns the device description text, or "" on any failure. resPort is set from the Location
    ''' URL before the description is downloaded, so it can be valid while the returned text is
    ''' empty; the service helpers then return False on the empty text.
    ''' </summary>
    Private Function getServicesFromDevice(ByVal firewallIP As String, ByRef resPort As Integer) As String
        Dim response As String = ""
        resPort = -1

        Try
            ' The search is sent straight to the gateway address rather than to the SSDP multicast
            ' group; MX:3 asks the device to answer within three seconds.
            Dim strReq As String = "M-SEARCH * HTTP/1.1" & vbCrLf & _
                                    "Host:" & firewallIP & ":1900" & vbCrLf & _
                                    "ST:upnp:rootdevice" & vbCrLf & _
                                    "Man:""ssdp:discover""" & vbCrLf & _
                                    "MX:3" & vbCrLf & vbCrLf & vbCrLf


            Using sock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                Dim iep As New IPEndPoint(IPAddress.Parse(firewallIP), 1900)
                ' ReceiveFrom throws after 5000 ms without a reply; the empty Catch then leaves
                ' response as "".
                sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 5000)
                Dim req As Byte() = Encoding.ASCII.GetBytes(strReq)

                sock.SendTo(req, req.Length, SocketFlags.None, iep)

                Dim ep As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                Dim res(1023) As Byte
                sock.ReceiveFrom(res, ep)
                ' The whole 1024-byte buffer is decoded, so after any reply the string is 1024
                ' characters long, with NUL characters filling what the reply did not use.
                response = Encoding.ASCII.GetString(res)
            End Using
        Catch
        End Try

        ' Empty only when building, sending or receiving the search failed.
        If response.Length = 0 Then Return ""

        Dim s As String = ""
        Dim resArray As String() = response.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        For Each line As String In resArray
            If line.ToLower.StartsWith("location") Then
                s = line.Substring(line.IndexOf(":"c) + 1)
                Exit For
            End If
        Next

        If s.Length = 0 Then Return ""

        ' A malformed Location throws UriFormatException here; it is not caught in this function
        ' and reaches the public caller's Catch.
        Dim resUri As New Uri(s)
        ' Uri.Port gives the scheme's default, 80 for http, when the URL names no port. The SOAP
        ' requests reuse this port.
        resPort = resUri.Port

        Dim client As WebClient = New WebClient
        Try
            ' The description XML is fetched over HTTP; on failure the message is written to the
            ' console and "" is returned.
            Return client.DownloadString(s)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            client.Dispose()
        End Try

        Return ""
    End Function

    Private Function openPortFromService(ByVal services As String, ByVal serviceType As String, ByVal machineIP As String, ByVal firewallIP As String, ByVal gatewayPort As Integer, ByVal portToForward As Integer, ByVal protocol As ProtocolType) As Boolean
        If services.Length = 0 Then Return False

        ' Plain text search, not XML parsing: the first occurrence of the service type is found,
        ' and the next controlURL element after it is taken as that service's control path.
        Dim serviceIndex As Integer = services.IndexOf(serviceType)

        If serviceIndex = -1 Then Return False

        Dim controlUrlPath As String = services.Substring(serviceIndex)

        Dim controlTagBegin As String = "<controlURL>"
        Dim controlTagEnd As String = "</controlURL>"

        controlUrlPath = controlUrlPath.Substring(controlUrlPath.IndexOf(controlTagBegin) + controlTagBegin.Length)
        ' If no closing tag follows, IndexOf returns -1 and Substring throws, which the public
        ' caller's per-gateway Catch absorbs.
        controlUrlPath = controlUrlPath.Substring(0, controlUrlPath.IndexOf(controlTagEnd))

        Dim head As String = "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/ " + _
                             """ s:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/ " + _
                             """><s:Body><u:AddPortMapping xmlns:u=""" + serviceType + """>"
        ' An empty NewRemoteHost applies the mapping to any remote host. ProtocolType.Udp becomes
        ' "UDP" through ToString.ToUpper. A lease of 0 asks for a mapping with no expiry. The
        ' APP.Name description is what GetPortFromService later matches.
        Dim body As String = "<NewRemoteHost></NewRemoteHost><NewExternalPort>" + portToForward.ToString() + _
                             "</NewExternalPort><NewProtocol>" + _
                             protocol.ToString.ToUpper + _
                             "</NewProtocol><NewInternalPort>" + _
                             portToForward.ToString() + _
                             "</NewInternalPort><NewInternalClient>" + _
                             machineIP + _
       "</NewInternalClient><NewEnabled>1</NewEnabled><NewPortMappingDescription>" + APP.Name + "</NewPortMappingDescription><NewLeaseDuration>0</NewLeaseDuration>"
        Dim tail As String = "</u:AddPortMapping></s:Body></s:Envelope>"

        Dim fullMessageAsString As String = head + body + tail
        Dim fullMessageAsBytes() As Byte = Encoding.ASCII.GetBytes(fullMessageAsString)

        Dim finalControlUrl As String = "http://" + firewallIP + ":" + gatewayPort.ToString() + controlUrlPath

        Dim soapReq As WebRequest = WebRequest.Create(finalControlUrl)
        soapReq.Method = "POST"
        ' UPnP control requires the quoted SOAPAction header naming the service type and action,
        ' joined by "#".
        soapReq.Headers.Add("SOAPAction", """" + serviceType + "#AddPortMapping""")
        soapReq.ContentType = "text/xml;charset=""utf-8"""
        ' ContentLength must be set before GetRequestStream is opened; the body is ASCII bytes.
        soapReq.ContentLength = fullMessageAsBytes.Length

        Dim reqStream As Stream = soapReq.GetRequestStream()
        reqStream.Write(fullMessageAsBytes, 0, fullMessageAsBytes.Length)
        reqStream.Flush()
        reqStream.Close()

        ' GetResponse throws WebException when the device answers with an error status such as a
        ' SOAP fault, so True is returned only after a success status.
        Dim soapRes As WebResponse = soapReq.GetResponse()

        Dim sr As New StreamReader(soapRes.GetResponseStream())
        ' The reply body is read only to finish the exchange; its content is not checked.
        sr.ReadToEnd()
        sr.Close()

        Console.WriteLine("Setting port forwarding:" + portToForward.ToString())
        Return True
    End Function

    ''' <summary>
    ''' DeletePortMapping identifies a mapping by remote host, external port and protocol only, so
    ''' no internal client address is needed.
    ''' </summary>
    Private Function closePortFromService(ByVal services As String, ByVal serviceType As String, ByVal firewallIP As String, ByVal gatewayPort As Integer, ByVal port As Integer, ByVal protocol As ProtocolType) As Boolean
        If services.Length = 0 Then Return False

        Dim serviceIndex As Integer = services.IndexOf(serviceType)

        If serviceIndex = -1 Then Return False

        Dim controlUrlPath As String = services.Substring(serviceIndex)

        Dim controlTagBegin As String = "<controlURL>"
        Dim controlTagEnd As String = "</controlURL>"

        controlUrlPath = controlUrlPath.Substring(controlUrlPath.IndexOf(controlTagBegin) + controlTagBegin.Length)
        controlUrlPath = controlUrlPath.Substring(0, controlUrlPath.IndexOf(controlTagEnd))

        Dim head As String = "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/ " + _
                             """ s:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/ " + _
                             """><s:Body><u:DeletePortMapping xmlns:u=""" + serviceType + """>"
        Dim body As String = "<NewRemoteHost></NewRemoteHost><NewExternalPort>" + port.ToString() + _
                             "</NewExternalPort><NewProtocol>" + _
                             protocol.ToString.ToUpper + "</NewProtocol>"
        Dim tail As String = "</u:DeletePortMapping></s:Body></s:Envelope>"

        Dim fullMessageAsString As String = head + body + tail
        Dim fullMessageAsBytes() As Byte = Encoding.ASCII.GetBytes(fullMessageAsString)

        Dim finalControlUrl As String = "http://" + firewallIP + ":" + gatewayPort.ToString() + controlUrlPath

        Dim soapReq As WebRequest = WebRequest.Create(finalControlUrl)
        soapReq.Method = "POST"
        soapReq.Headers.Add("SOAPAction", """" + serviceType + "#DeletePortMapping""")
        soapReq.ContentType = "text/xml;charset=""utf-8"""
        soapReq.ContentLength = fullMessageAsBytes.Length

        Dim reqStream As Stream = soapReq.GetRequestStream()
        reqStream.Write(fullMessageAsBytes, 0, fullMessageAsBytes.Length)
        reqStream.Flush()
        reqStream.Close()

        Dim soapRes As WebResponse = soapReq.GetResponse()

        Dim sr As New StreamReader(soapRes.GetResponseStream())
        sr.ReadToEnd()
        sr.Close()

        Console.WriteLine("Delete port forwarding:" + port.ToString())
        Return True
    End Function

    ''' <summary>
    ''' A device with no matching entry answers with a SOAP fault, so GetResponse throws; the public
    ''' GetPortStatus catches that per gateway and treats it as not found.
    ''' </summary>
    Private Function GetPortFromService(ByVal services As String, ByVal serviceType As String, ByVal firewallIP As String, ByVal gatewayPort As Integer, ByVal port As Integer, ByVal protocol As ProtocolType, ByVal Description As String) As Boolean
        If services.Length = 0 Then Return False

        Dim serviceIndex As Integer = services.IndexOf(serviceType)

        If serviceIndex = -1 Then Return False

        Dim controlUrlPath As String = services.Substring(serviceIndex)

        Dim controlTagBegin As String = "<controlURL>"
        Dim controlTagEnd As String = "</controlURL>"

        controlUrlPath = controlUrlPath.Substring(controlUrlPath.IndexOf(controlTagBegin) + controlTagBegin.Length)
        controlUrlPath = controlUrlPath.Substring(0, controlUrlPath.IndexOf(controlTagEnd))

        Dim head As String = "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/ " + _
                             """ s:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/ " + _
                             """><s:Body><u:GetSpecificPortMappingEntry xmlns:u=""" + serviceType + """>"
        Dim body As String = "<NewRemoteHost></NewRemoteHost><NewExternalPort>" + port.ToString() + _
                             "</NewExternalPort><NewProtocol>" + _
                             protocol.ToString.ToUpper + "</NewProtocol>"
        Dim tail As String = "</u:GetSpecificPortMappingEntry></s:Body></s:Envelope>"

        Dim fullMessageAsString As String = head + body + tail
        Dim fullMessageAsBytes() As Byte = Encoding.ASCII.GetBytes(fullMessageAsString)

        Dim finalControlUrl As String = "http://" + firewallIP + ":" + gatewayPort.ToString() + controlUrlPath

        Dim soapReq As WebRequest = WebRequest.Create(finalControlUrl)
        soapReq.Method = "POST"
        soapReq.Headers.Add("SOAPAction", """" + serviceType + "#GetSpecificPortMappingEntry""")
        soapReq.ContentType = "text/xml;charset=""utf-8"""
        soapReq.ContentLength = fullMessageAsBytes.Length

        Dim reqStream As Stream = soapReq.GetRequestStream()
        reqStream.Write(fullMessageAsBytes, 0, fullMessageAsBytes.Length)
        reqStream.Flush()
        reqStream.Close()

        Dim soapRes As WebResponse = soapReq.GetResponse()

        Dim sr As New StreamReader(soapRes.GetResponseStream())
        Dim resString As String = sr.ReadToEnd()
        sr.Close()

        ' Both sides are upper-cased, so the description "App" matches a reply containing
        ' <NewPortMappingDescription>app</NewPortMappingDescription>. A mapping on the port with
        ' any other description gives False.
        Return resString.ToUpper.Contains("<NEWPORTMAPPINGDESCRIPTION>" + Description.ToUpper + "</NEWPORTMAPPINGDESCRIPTION>")
    End Function

End Module
End Namespace
