''' <summary>Helpers of the DHCP plug-in: display forms, and reading and writing DHCP packets (RFC 2131).</summary>
Friend Module modDHCP

    Friend Const MsgDiscover As Byte = 1, MsgOffer As Byte = 2, MsgRequest As Byte = 3, MsgDecline As Byte = 4
    Friend Const MsgAck As Byte = 5, MsgNak As Byte = 6, MsgRelease As Byte = 7

    Friend Sub OpenBrowser(url As String)
        Try
            Process.Start(url)
        Catch ex As Exception
            MessageBox.Show("Could not open the following Internet address in your default Internet browser:" & vbCrLf & url & vbCrLf & vbCrLf & "Error: " & ex.Message,
                            "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Colon-separated, as the old config format writes MAC addresses: "00:15:5D:0A:0B:0C".</summary>
    Friend Function HWToString(hw As ByteLabel) As String
        Dim b(hw.Length - 1) As Byte
        hw.CopyBytesTo(b, 0)
        Return BitConverter.ToString(b).Replace("-", ":")
    End Function

    ''' <summary>The subnet mask of a prefix length: 24 gives 255.255.255.0.</summary>
    Friend Function IPFromMaskSize(maskSize As Byte) As SdnsIPv4
        Return New SdnsIPv4(UInt32.MaxValue).MaskFirst(maskSize)
    End Function

    ''' <summary>
    ''' Reads a client's BOOTREQUEST with its DHCP options; Nothing for anything else. msgType is
    ''' option 53, serverID option 54 (Nothing when absent).
    ''' </summary>
    Friend Function ParseRequest(pkt As Byte(), fromIP As SdnsIPv4, ByRef msgType As Byte, ByRef serverID As SdnsIPv4) As dhcpRequest
        msgType = 0
        serverID = Nothing
        If pkt.Length < 240 OrElse pkt(0) <> 1 OrElse pkt(2) > 16 Then Return Nothing
        If pkt(236) <> 99 OrElse pkt(237) <> 130 OrElse pkt(238) <> 83 OrElse pkt(239) <> 99 Then Return Nothing
        Dim rq As New dhcpRequest With {.FromIP = fromIP, .txID = ByteLabel.FromBytes(pkt, 4, 4), .HWType = pkt(1),
            .HWAddr = ByteLabel.FromBytes(pkt, 28, pkt(2)), .ClientIP = CType(SdnsIP.FromBytes(pkt, 12, 4), SdnsIPv4)}
        Dim i As Integer = 240
        While i < pkt.Length AndAlso pkt(i) <> 255
            If pkt(i) = 0 Then i += 1 : Continue While
            If i + 2 > pkt.Length OrElse i + 2 + pkt(i + 1) > pkt.Length Then Return Nothing
            Dim at As Integer = i + 2, len As Integer = pkt(i + 1)
            Select Case pkt(i)
                Case 53 : If len = 1 Then msgType = pkt(at)
                Case 50 : If len = 4 Then rq.WantsIP = CType(SdnsIP.FromBytes(pkt, at, 4), SdnsIPv4)
                Case 54 : If len = 4 Then serverID = CType(SdnsIP.FromBytes(pkt, at, 4), SdnsIPv4)
                Case 61 : If len > 0 Then rq.ClientID = ByteLabel.FromBytes(pkt, at, len)
                Case 12 : If len > 0 Then rq.ClientName = Text.Encoding.ASCII.GetString(pkt, at, len).TrimEnd(ChrW(0))
                Case 55 : rq.ParamsWanted = pkt.Skip(at).Take(len).ToArray
                Case 81
                    ' Client FQDN (RFC 4702): flags, two unused bytes, then the name; flag N (8) asks
                    ' the server not to update DNS, flag E (4) marks the name as wire format.
                    If len >= 3 Then
                        rq.UpdateOption = True
                        rq.NoName = (pkt(at) And 8) <> 0
                        If rq.ClientName Is Nothing AndAlso len > 3 Then
                            If (pkt(at) And 4) <> 0 Then
                                If pkt(at + 3) > 0 AndAlso at + 4 + pkt(at + 3) <= at + len Then rq.ClientName = Text.Encoding.ASCII.GetString(pkt, at + 4, pkt(at + 3))
                            Else
                                rq.ClientName = Text.Encoding.ASCII.GetString(pkt, at + 3, len - 3).Split("."c)(0)
                            End If
                        End If
                    End If
            End Select
            i = at + len
        End While
        Return rq
    End Function

    ''' <summary>
    ''' The answer to the request packet rq: msgType MsgOffer or MsgAck with address yiaddr and the
    ''' option set os, or MsgNak (yiaddr and os unused). rqInfo tells which options the client asked for.
    ''' </summary>
    Friend Function BuildReply(rq As Byte(), msgType As Byte, yiaddr As SdnsIPv4, cfg As dhcpConfig, os As DhcpOptionsSet,
                               hostName As String, rqInfo As dhcpRequest) As Byte()
        ' The fixed part keeps the request's hardware type, transaction ID, flags, ciaddr, giaddr
        ' and chaddr; hops, secs, yiaddr, siaddr, sname and file start empty.
        Dim head(235) As Byte
        Array.Copy(rq, head, 236)
        head(0) = 2
        head(3) = 0
        Array.Clear(head, 8, 2)
        Array.Clear(head, 16, 8)
        Array.Clear(head, 44, 192)
        If msgType = MsgNak Then
            Array.Clear(head, 12, 4)
        Else
            yiaddr.GetBytes.CopyTo(head, 16)
            ' The TFTP server goes out as siaddr ("next server"), the boot file in the file field.
            If os.TFTPServer IsNot Nothing Then os.TFTPServer.GetBytes.CopyTo(head, 20)
            Text.Encoding.ASCII.GetBytes(os.BootFile).CopyTo(head, 108)
        End If

        Dim b As New BABuilder(576)
        b.Append(head)
        b.Append(New Byte() {99, 130, 83, 99})
        AddOption(b, 53, {msgType})
        AddOption(b, 54, cfg.ServerIP.GetBytes)
        If msgType <> MsgNak Then
            ' A lease time of 0 (infinite) goes out as all ones.
            Dim lt As UInt32 = If(os.LeaseTime <= 0, UInt32.MaxValue, CUInt(os.LeaseTime))
            AddOption(b, 51, {CByte(lt >> 24), CByte((lt >> 16) And 255), CByte((lt >> 8) And 255), CByte(lt And 255)})
            AddOption(b, 1, IPFromMaskSize(cfg.SubNetMaskSize).GetBytes)
            If os.Gateway IsNot Nothing Then AddOption(b, 3, os.Gateway.GetBytes)
            Dim dns As New List(Of Byte)
            If os.DnsSelf Then dns.AddRange(cfg.ServerIP.GetBytes)
            os.DnsServers.ForEach(Sub(ip) dns.AddRange(ip.GetBytes))
            If dns.Count > 0 Then AddOption(b, 6, dns.ToArray)
            AddOption(b, 15, Text.Encoding.ASCII.GetBytes(cfg.DNSSuffix.ToString(False)))
            If Not String.IsNullOrEmpty(hostName) Then AddOption(b, 12, Text.Encoding.ASCII.GetBytes(hostName))
            If os.Routes.Count > 0 AndAlso rqInfo.WantsParam(121) Then
                ' Classless static routes (RFC 3442). A client that takes them ignores option 3,
                ' so the gateway is added as the route to 0.0.0.0/0.
                Dim rt As New List(Of Byte)
                For Each r As dhcpRoute In os.Routes
                    rt.Add(r.MaskSize)
                    rt.AddRange(r.DestFirstIP.GetBytes.Take((r.MaskSize + 7) \ 8))
                    rt.AddRange(r.Router.GetBytes)
                Next
                If os.Gateway IsNot Nothing Then rt.Add(0) : rt.AddRange(os.Gateway.GetBytes)
                AddOption(b, 121, rt.ToArray)
            End If
        End If
        b.Append(CByte(255))
        ' BOOTP relays and old clients expect at least 300 bytes.
        b.Pad(300, 0)
        Return b.ToBytes
    End Function

    Private Sub AddOption(b As BABuilder, code As Byte, data As Byte())
        b.Append(code)
        b.Append(CByte(data.Length))
        b.Append(data)
    End Sub

End Module
