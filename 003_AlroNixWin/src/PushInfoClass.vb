' Gathers a one-time snapshot of the machine and its Windows account, with Company copied from
' GLOBAL_Company. The constructor fills every property except UserName and FullName, which callers
' must set themselves.
Imports AlroNix.Module

Public Class PushInfoClass
    Public Property Company As String
    Public Property ComputerName As String
    Public Property ComputerIPAddress As String
    Public Property ComputerUserName As String
    Public Property ComputerUserDomainName As String
    ''''''User''''''
    Public Property UserName As String
    Public Property FullName As String

    ''' <summary>
    ''' Captures company, machine name, IPv4 addresses and Windows user once, at construction.
    ''' UserName and FullName stay unset here.
    ''' </summary>
    Public Sub New()
        Me.Company = GLOBAL_Company
        Me.ComputerName = System.Environment.MachineName
        Me.ComputerIPAddress = GetIPv4Address()
        Me.ComputerUserName = System.Environment.UserName
        Me.ComputerUserDomainName = System.Environment.UserDomainName
    End Sub

    ''' <summary>
    ''' Resolves this host's own name through DNS and joins its IPv4 addresses with semicolons, in
    ''' list order, so entries A and B give "A;B"; with no IPv4 entry the result is empty.
    ''' </summary>
    Private Function GetIPv4Address() As String
        Dim szIP As String = ""
        Dim szHostName As String = System.Net.Dns.GetHostName()
        Dim ipEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(szHostName)
        Dim ipAddr As System.Net.IPAddress() = ipEntry.AddressList

        For Each item As System.Net.IPAddress In ipAddr
            ' IPv6 entries are skipped.
            If item.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                ' An empty string marks the first match, so no leading separator is written.
                If szIP = "" Then
                    szIP = item.ToString()
                Else
                    szIP = szIP & ";" & item.ToString()
                End If
            End If
        Next
        Return szIP
    End Function
End Class
