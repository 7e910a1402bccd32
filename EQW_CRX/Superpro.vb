'-------------------------------------------------------------------------------
'　処理名　：USBキー（SuperPro）認証
'　関連tprg:SuperProNativeApi.vb, basMenuCheck.vb
'-------------------------------------------------------------------------------

''' <summary>
''' One SuperPro key session over sx32w.dll (SuperProNativeApi): the API packet, finding the key
''' and reading its cells. Every call returns the API status; SP_SUCCESS is 0.
''' </summary>
Public Class Superpro
    Public Const SP_SUCCESS As Short = 0
    Private Const PacketSize As Integer = 4112

    Private ReadOnly packet(PacketSize - 1) As Byte

    ''' <summary>
    ''' Formats and initializes the packet.
    ''' </summary>
    Public Function Initialize() As Short
        Dim size As Integer = PacketSize
        Dim status As Short = SuperProNativeApi.RNBOsproFormatPacket(packet, size)
        If status <> SP_SUCCESS Then Return status
        Return SuperProNativeApi.RNBOsproInitialize(packet)
    End Function

    ''' <summary>
    ''' Looks for the first key with the developer ID.
    ''' </summary>
    Public Function FindFirstUnit(ByVal developerID As Integer) As Short
        Return SuperProNativeApi.RNBOsproFindFirstUnit(packet, developerID)
    End Function

    ''' <summary>
    ''' Reads the integer in the key's cell address.
    ''' </summary>
    Public Function Read(ByVal address As Integer, ByRef data As Integer) As Short
        Return SuperProNativeApi.RNBOsproRead(packet, address, data)
    End Function
End Class

Module basSuperPro
    Public oSuperPro As Superpro

    ' The developer ID and the cell that hold this program's number are set when the keys are
    ' issued; they are not in the given sources.
    Private Const SP_DEVELOPER_ID As Integer = 0
    Private Const SP_PROGRAM_CELL As Integer = 8

    ''' <summary>
    ''' USB key mode: SP_MODE is 1 when a key is found whose program cell holds ProgramNum, and -1
    ''' (evaluation mode) otherwise.
    ''' </summary>
    Public Sub Sp_Pro_Env()
        Dim data As Integer = 0
        SP_MODE = -1
        If oSuperPro.Initialize() <> Superpro.SP_SUCCESS Then Exit Sub
        If oSuperPro.FindFirstUnit(SP_DEVELOPER_ID) <> Superpro.SP_SUCCESS Then Exit Sub
        If oSuperPro.Read(SP_PROGRAM_CELL, data) <> Superpro.SP_SUCCESS Then Exit Sub
        If data = ProgramNum Then
            SP_MODE = 1
        End If
    End Sub
End Module
