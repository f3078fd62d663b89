Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' An identifier of this machine's hardware: the processor and machine identity, and the MAC
''' address of the first physical network adapter when UseMACAddress is True, hashed to hex digits.
''' </summary>
Module UniqueHardwareID

    Public Property UseMACAddress As Boolean = False

    Public Function CalculateHardwareID() As String

        Dim strID As String = Environment.ProcessorCount & "|" &
                              Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER") & "|" &
                              Environment.MachineName

        If UseMACAddress Then strID = strID & "|" & FirstMACAddress()

        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(strID))
            Return BitConverter.ToString(hash).Replace("-", "")
        End Using

    End Function

    ''' <summary>
    ''' The MAC address of the first Ethernet or wireless adapter, or "" when there is none or it
    ''' cannot be read.
    ''' </summary>
    Private Function FirstMACAddress() As String
        Try
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If nic.NetworkInterfaceType = NetworkInterfaceType.Ethernet Or
                   nic.NetworkInterfaceType = NetworkInterfaceType.Wireless80211 Then
                    Return nic.GetPhysicalAddress().ToString()
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function

End Module
