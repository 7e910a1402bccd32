' Stand-in for AECLicense2.Class1, the web licence server's client (a COM class in the original,
' ProgId "AECLicense2.Class1"). It always refuses: login and every check fail, the dates and the
' network card are left unset, and nothing it protects ever reads back (ProtectedString gives an
' empty string, UnProtectedString gives an empty string for any input).
Imports System.Runtime.InteropServices

Namespace AECLicense2
    <ProgId("AECLicense2.Class1")>
    Public Class Class1
        Private Const Refused As Integer = -1

        Public Function login1(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String, UserPcno As String, Mode As Integer) As Integer
            Return Refused
        End Function
        Public Function LCheck(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String) As Integer
            Return Refused
        End Function
        Public Function logout(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String) As Integer
            Return Refused
        End Function
        Public Function ymd(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String, ByRef LMDate As String, ByRef TDDate As String, ByRef ModeFlag As Integer) As Boolean
            Return False
        End Function
        Public Function lock(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String) As Boolean
            Return False
        End Function
        Public Function Avoid(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String) As Boolean
            Return False
        End Function
        Public Function hms(ProgramNum As Integer, Company As String, Serial As String, UserID As String, UserPass As String, UserName As String, ByRef ts As Long, ByRef Msg As String, ByRef ModeFlag As Integer) As Boolean
            Return False
        End Function
        Public Function ProtectedString(Text As String) As String
            Return ""
        End Function
        Public Function UnProtectedString(Text As String) As String
            Return ""
        End Function
        ''' <summary>No network card is reported: -1, both strings left as they are.</summary>
        Public Function Get_Nic(ByRef NicInfo As String, ByRef MacAddr As String) As Integer
            Return Refused
        End Function
    End Class
End Namespace
