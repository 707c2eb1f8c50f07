Imports System
Imports System.Runtime.InteropServices

Namespace VB_NET_Hardlock_Matrix.Hardlock_Matrix_API

    ''' <summary>
    ''' Entry points of the 32-bit dongle driver library Matrix32.dll, which MatrixAPI calls in a 32-bit
    ''' process.
    ''' </summary>
    Friend NotInheritable Class Matrix32

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Init_MatrixAPI() As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Release_MatrixAPI() As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function GetVersionAPI() As Integer
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function GetVersionDRV() As Integer
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function GetVersionDRV_USB() As Integer
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function PausePrinterActivity() As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function ResumePrinterActivity() As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function GetPortAdr(ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_Find() As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_Count(ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_Version(ByVal DNG_Nummer As Int16, ByVal DNG_Port As Int16) As Integer
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_Model(ByVal DNG_Nummer As Int16, ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_MemSize(ByVal DNG_Nummer As Int16, ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_ReadData(ByVal UserCode As Integer, _
                ByRef DataIn As Long, _
                ByVal MaxVar As Int16, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_ReadDataEx(ByVal UserCode As Integer, _
                ByRef DataIn As Long, _
                ByVal Fpos As Int16, _
                ByVal MaxVar As Int16, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_WriteData(ByVal UserCode As Integer, _
                ByRef DataOut As Long, _
                ByVal MaxVar As Int16, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_WriteDataEx(ByVal UserCode As Integer, _
                ByRef DataOut As Long, _
                ByVal Fpos As Int16, _
                ByVal MaxVar As Int16, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_WriteKey(ByVal UserCode As Integer, _
                ByRef KeyData As Integer, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_ReadSerNr(ByVal UserCode As Integer, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Integer
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_EncryptData(ByVal UserCode As Integer, _
                ByRef DataBlock As Integer, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function Dongle_DecryptData(ByVal UserCode As Integer, _
                ByRef DataBlock As Integer, _
                ByVal DNG_Nummer As Int16, _
                ByVal DNG_Port As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll", CharSet:=CharSet.Ansi)> _
        Friend Shared Function SetConfig_MatrixNet(ByVal nAccess As Int16, ByVal nFile As String) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function LogIn_MatrixNet(ByVal UserCode As Integer, _
                ByVal AppSlot As Int16, _
                ByVal DNG_Nr As Int16) As Int16
        End Function

        <DllImport("Matrix32.dll")> _
        Friend Shared Function LogOut_MatrixNet(ByVal UserCode As Integer, _
                ByVal AppSlot As Int16, _
                ByVal DNG_Nr As Int16) As Int16
        End Function

    End Class

End Namespace
