' Stand-in for the ActiveDs (ADSI) type library, a Windows COM library that can't be had here.
' The names come from the environment variables USERDNSDOMAIN and COMPUTERNAME, else from this
' machine's own names.

Public Class ADSystemInfo
    Public ReadOnly Property DomainDNSName() As String
        Get
            Dim s As String = Environment.GetEnvironmentVariable("USERDNSDOMAIN")
            If String.IsNullOrEmpty(s) Then s = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            Return s
        End Get
    End Property
End Class

Public Class WinNTSystemInfo
    Public ReadOnly Property ComputerName() As String
        Get
            Dim s As String = Environment.GetEnvironmentVariable("COMPUTERNAME")
            If String.IsNullOrEmpty(s) Then s = Environment.MachineName
            Return s
        End Get
    End Property
End Class

Public Enum ADS_SCOPEENUM
    ADS_SCOPE_SUBTREE = 2
End Enum

Public Enum ADS_CHASE_REFERRALS_ENUM
    ADS_CHASE_REFERRALS_SUBORDINATE = &H20
    ADS_CHASE_REFERRALS_EXTERNAL = &H40
End Enum
