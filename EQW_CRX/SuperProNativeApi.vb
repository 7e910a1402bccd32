Imports System
Imports System.Runtime.InteropServices

'SuperProNativeApi クラス (sx32w.dllのAPI宣言) ******************************
Public Class SuperProNativeApi
    'Formats a packete given a returned string response.
    Declare Function RNBOsproFormatPacket Lib "sx32w.dll" (ByVal packet As Byte(), ByRef apiPacketSize As Integer) As Short
    'Initializes the API
    Declare Function RNBOsproInitialize Lib "sx32w.dll" (ByVal packet As Byte()) As Short
    'Get the full status of a cell address.
    'This command returns the hard and soft dates, lock limit, execution limit,
    'expiration time, maximum number of connections allowed, current number of
    'connections in use, maximum sharing time, and current sharing time of the license
    'specified by the cell address.
    Declare Function RNBOsproGetFullStatus Lib "sx32w.dll" (ByVal packet As Byte()) As Short
    'Get current runtime version numbers.
    '   *majorversion:   major runtime version number of dongle key device
    Declare Function RNBOsproGetVersion Lib "sx32w.dll" (ByVal packet As Byte(), ByRef majVersion As Byte, ByRef minVersion As Byte, ByRef revision As Byte, ByRef osDrvrType As Byte) As Short
    'Get the key information of the current dongle device.
    Declare Function RNBOsproGetKeyType Lib "sx32w.dll" (ByVal packet As Byte(), ByRef keyFamily As Integer, ByRef keyFormFactor As Integer, ByRef memorySize As Integer) As Short
    'Finds first physical copy of a specific software protection and seeds the system
    'library with a cell address.
    Declare Function RNBOsproFindFirstUnit Lib "sx32w.dll" (ByVal packet As Byte(), ByVal developerID As Integer) As Short
    'Finds successive physical copies of software protections within a master
    'software protection.
    Declare Function RNBOsproFindNextUnit Lib "sx32w.dll" (ByVal packet As Byte()) As Short
    'Read an integer from a nonvolatile memory cell.
    Declare Function RNBOsproRead Lib "sx32w.dll" (ByVal packet As Byte(), ByVal address As Integer, ByRef data As Integer) As Short
    'This function gets an integer from a cell of a nonvolatile 32 bit memory black
    'box in the SuperPro key.
    Declare Function RNBOsproExtendedRead Lib "sx32w.dll" (ByVal packet As Byte(), ByVal address As Integer, ByRef data As Integer, ByRef accessCode As Byte) As Short
    'Write an integer to a nonvolatile memory cell.
    Declare Function RNBOsproWrite Lib "sx32w.dll" (ByVal packet As Byte(), ByVal writePassword As Integer, ByVal address As Short, ByVal data As Integer, ByVal accessCode As Byte) As Short
    'Overwrite a 768 bit rewritable memory module.
    Declare Function RNBOsproOverwrite Lib "sx32w.dll" (ByVal packet As Byte(), ByVal writePassword As Integer, ByVal OverwritePassword1 As Integer, ByVal OverwritePassword2 As Integer, ByVal address As Short, ByVal datum As Integer, ByVal accessCode As Byte) As Short
    'Decrement an integer in nonvolatile memory.
    Declare Function RNBOsproDecrement Lib "sx32w.dll" (ByVal packet As Byte(), ByVal writePassword As Integer, ByVal address As Integer) As Short
    'Activate a cell for licensing.
    Declare Function RNBOsproActivate Lib "sx32w.dll" (ByVal packet As Byte(), ByVal writePassword As Integer, ByVal applicationPassword1 As Integer, ByVal applicationPassword2 As Integer, ByVal address As Short) As Short
    'Query a SuperPro key for data.
    Declare Function RNBOsproQuery Lib "sx32w.dll" (ByVal packet As Byte(), ByVal address As Short, ByVal queryString As Byte(), ByVal response As Byte(), ByRef response32 As Long, ByVal length As Short) As Short
    'Get the license manager hard limit for a given developer ID.
    Declare Function RNBOsproGetHardLimit Lib "sx32w.dll" (ByVal packet As Byte(), ByRef hardlimit As Integer) As Short
    'Get the contact server name.
    Declare Function RNBOsproGetContactServer Lib "sx32w.dll" (ByVal packet As Byte(), ByVal serverName As Byte(), ByVal bufferSize As Integer) As Short
    'Set the contact server name.
    Declare Function RNBOsproSetContactServer Lib "sx32w.dll" (ByVal packet As Byte(), <MarshalAs(UnmanagedType.VBByRefStr)> ByRef serverName As String) As Short
    'Get a sublicense lock string.
    Declare Function RNBOsproGetSubLicense Lib "sx32w.dll" (ByVal packet As Byte(), ByVal cellAddress As Short) As Short
    'Set the contact server protocol.
    Declare Function RNBOsproSetProtocol Lib "sx32w.dll" (ByVal packet As Byte(), ByVal protocolFlag As Short) As Short
    'Set the heartbeat time.
    Declare Function RNBOsproSetHeartBeat Lib "sx32w.dll" (ByVal packet As Byte(), ByVal heartbeat As Integer) As Short
    'Release the license.
    Declare Function RNBOsproReleaseLicense Lib "sx32w.dll" (ByVal packet As Byte(), ByVal cellAddress As Short, ByRef numOfLic As Integer) As Short
    'Enumerates all the servers which responded to the broadcast.
    Declare Function RNBOsproEnumServer Lib "sx32w.dll" (ByVal enumflag As Integer, ByVal developerID As Integer, ByVal serverBuffer As Byte(), ByRef numOfServers As Short) As Short
    'Specifies whether the current license is shareable or not.
    Declare Function RNBOsproSetSharedLicense Lib "sx32w.dll" (ByVal packet As Byte(), ByVal shareMainLic As Short, ByVal shareSubLic As Short) As Short
    'Get Super Key Pro information
    Declare Function RNBOsproGetKeyInfo Lib "sx32w.dll" (ByVal packet As Byte(), ByVal developerID As Integer, ByVal keyIndex As Short, ByVal keyBuffer As Byte()) As Short
    'Erase packet
    Declare Function RNBOsproCleanup Lib "sx32w.dll" () As VariantType
End Class
