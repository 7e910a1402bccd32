' Holds soil layer values; Cal_Gd sets Gd to Ro times Vs squared, and Copy takes every field
' except Gd, so Gd needs Cal_Gd again afterwards.
Imports System.IO.File

Module Include_FESP
Structure Dos_Data
    Dim Hs As Double    'Soil Layer Height
    Dim Vs As Double    'Shear velocity
    Dim Gd As Double    'Go
    Dim Ro As Double    'Density
    Dim hk As Double    'Ko
    Sub Cal_Gd()
        Gd = Ro * Vs * Vs
    End Sub
    Sub Copy(ByVal mDs As Dos_Data)
        Hs = mDs.Hs
        Vs = mDs.Vs
        Ro = mDs.Ro
        hk = mDs.hk
    End Sub
End Structure
Public Ds() As Dos_Data
End Module
