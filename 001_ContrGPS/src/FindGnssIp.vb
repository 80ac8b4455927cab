Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Finds the receiver on the local network for ReadGPS.OpenComWiFi, within My.Settings.WiFiTimeout
''' seconds: first the last known address, then the address the ARP table gives for the receiver's
''' MAC address, then the host named by the search key. A candidate counts when it accepts a TCP
''' connection on My.Settings.IpPorta. On failure IpAntenna is returned empty.
''' </summary>
Public Class FindGnssIp

    Public Sub New()
    End Sub

    Public Sub TrovaIpAntenna(ByRef IpAntenna As String, ByRef MacAddAnt As String, ByRef HostKey As String)
        ' A timeout under 5 seconds is replaced by 30. For example, a WiFiTimeout of 3 gives a
        ' 30-second deadline.
        Dim Limite As Date = Now.AddSeconds(If(My.Settings.WiFiTimeout < 5, 30, My.Settings.WiFiTimeout))
        Do
            ' The candidates are rebuilt on each pass, so ARP and DNS are read again once the
            ' receiver has had time to join the network.
            Dim Candidati As New List(Of String)
            If IpAntenna <> "" Then Candidati.Add(IpAntenna)
            If MacAddAnt.Trim <> "" Then Candidati.AddRange(IpDaMac(MacAddAnt))
            If HostKey.Trim <> "" Then
                Try
                    ' A name that does not resolve is ignored. Only IPv4 addresses are kept,
                    ' because the probe socket is InterNetwork only.
                    For Each Ip As IPAddress In Dns.GetHostAddresses(HostKey.Trim)
                        If Ip.AddressFamily = AddressFamily.InterNetwork Then Candidati.Add(Ip.ToString)
                    Next
                Catch ex As Exception
                End Try
            End If
            ' Distinct keeps the first occurrence, so the last known address is still probed
            ' first.
            For Each Ip As String In Candidati.Distinct
                If RispondeSuPorta(Ip, My.Settings.IpPorta) Then
                    IpAntenna = Ip
                    ' The MAC is replaced only when the ARP table has an entry for the found
                    ' address. Otherwise the caller's value stays.
                    Dim Mac As String = MacDaIp(Ip)
                    If Mac <> "" Then MacAddAnt = Mac
                    Exit Sub
                End If
            Next
            ' The deadline is checked only after a full round, and each probe can wait up to 2
            ' seconds, so the search can run past the limit.
            Threading.Thread.Sleep(1000)
        Loop While Now < Limite
        IpAntenna = ""
    End Sub

    Private Function RispondeSuPorta(Ip As String, Porta As Integer) As Boolean
        Using Sock As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Try
                Dim Esito As IAsyncResult = Sock.BeginConnect(Ip, Porta, Nothing, Nothing)
                ' The wait can end on a refused connection too, so Connected decides. Any
                ' exception counts as no answer.
                If Esito.AsyncWaitHandle.WaitOne(2000) AndAlso Sock.Connected Then
                    Sock.EndConnect(Esito)
                    Return True
                End If
            Catch ex As Exception
            End Try
        End Using
        Return False
    End Function

    ''' <summary>(IP, MAC) pairs of the ARP table, MAC as 12 lower-case hex digits.</summary>
    Private Function TabellaArp() As List(Of String())
        Dim Righe As New List(Of String())
        Dim Testo As String = ""
        Try
            ' The Linux kernel file is read where it exists. Otherwise the output of arp -a is
            ' parsed.
            If IO.File.Exists("/proc/net/arp") Then
                Testo = IO.File.ReadAllText("/proc/net/arp")
            Else
                Using Arp As Process = Process.Start(New ProcessStartInfo("arp", "-a") With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
                    Testo = Arp.StandardOutput.ReadToEnd()
                    Arp.WaitForExit()
                End Using
            End If
        Catch ex As Exception
        End Try
        For Each Riga As Match In Regex.Matches(Testo, "(\d+\.\d+\.\d+\.\d+)\S*\s+(?:\S+\s+){0,2}?([0-9a-fA-F]{2}(?:[-:][0-9a-fA-F]{2}){5})")
            Righe.Add({Riga.Groups(1).Value, NormMac(Riga.Groups(2).Value)})
        Next
        Return Righe
    End Function

    Private Function NormMac(Mac As String) As String
        ' Both sides are normalized, so "AA-BB-CC-DD-EE-FF" matches "aa:bb:cc:dd:ee:ff".
        Return Mac.Replace("-", "").Replace(":", "").Replace(" ", "").ToLower
    End Function

    Private Function IpDaMac(Mac As String) As IEnumerable(Of String)
        Return From r In TabellaArp() Where r(1) = NormMac(Mac) Select r(0)
    End Function

    Private Function MacDaIp(Ip As String) As String
        ' Returns Nothing when the address is absent, and the caller then keeps its own MAC.
        Return (From r In TabellaArp() Where r(0) = Ip Select r(1)).FirstOrDefault
    End Function
End Class
