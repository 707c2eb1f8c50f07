' Routes each dongle API call to Matrix32 or Matrix64, chosen by the pointer size of the running
' process. The constructor sets Is32bit once; each method then tests it, forwards its arguments
' unchanged and returns whatever the chosen side returns. ByRef data parameters are forwarded as
' ByRef, so a value the chosen side writes back reaches the caller. DongleLicense opens the API
' with Init_MatrixAPI before each dongle call and closes it with Release_MatrixAPI afterwards.
Imports System
Imports System.Runtime.InteropServices
Imports System.Security

Namespace VB_NET_Hardlock_Matrix.Hardlock_Matrix_API

    Public Class MatrixAPI

        ''' <summary>
        ''' False selects the Matrix64 path; the constructor switches it to True only in a 32-bit
        ''' process.
        ''' </summary>
        Private Is32bit As Boolean = False

        Public Sub New()

            'Determine 32bit or 64bit
            If IntPtr.Size = 4 Then
                Is32bit = True
            End If

        End Sub

        ''' <summary>
        ''' DongleLicense calls this at the start of every dongle method and stores the status
        ''' without acting on it.
        ''' </summary>
        Public Function Init_MatrixAPI() As Int16
            If Is32bit Then
                Return Matrix32.Init_MatrixAPI
            Else
                Return Matrix64.Init_MatrixAPI
            End If
        End Function

        ''' <summary>
        ''' Paired with Init_MatrixAPI; DongleLicense calls it on every exit path of its dongle
        ''' methods, failed reads included.
        ''' </summary>
        Public Function Release_MatrixAPI() As Int16
            If Is32bit Then
                Return Matrix32.Release_MatrixAPI
            Else
                Return Matrix64.Release_MatrixAPI
            End If
        End Function

        ''' <summary>
        ''' Returns an Integer, unlike the Int16 status of most wrappers here; DongleLicense does
        ''' not call it.
        ''' </summary>
        Public Function GetVersionAPI() As Integer
            If Is32bit Then
                Return Matrix32.GetVersionAPI
            Else
                Return Matrix64.GetVersionAPI
            End If
        End Function

        ''' <summary>
        ''' Same Integer result and same 32/64 selection as GetVersionAPI.
        ''' </summary>
        Public Function GetVersionDRV() As Integer
            If Is32bit Then
                Return Matrix32.GetVersionDRV
            Else
                Return Matrix64.GetVersionDRV
            End If
        End Function

        Public Function GetVersionDRV_USB() As Integer
            If Is32bit Then
                Return Matrix32.GetVersionDRV_USB
            Else
                Return Matrix64.GetVersionDRV_USB
            End If
        End Function

        ''' <summary>
        ''' Takes no arguments; nothing in this class ties it to a later ResumePrinterActivity call.
        ''' </summary>
        Public Function PausePrinterActivity() As Int16
            If Is32bit Then
                Return Matrix32.PausePrinterActivity
            Else
                Return Matrix64.PausePrinterActivity
            End If
        End Function

        Public Function ResumePrinterActivity() As Int16
            If Is32bit Then
                Return Matrix32.ResumePrinterActivity
            Else
                Return Matrix64.ResumePrinterActivity
            End If
        End Function

        ''' <summary>
        ''' Takes the same Int16 port argument that Dongle_Count receives.
        ''' </summary>
        Public Function GetPortAdr(ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.GetPortAdr(DNG_Port)
            Else
                Return Matrix64.GetPortAdr(DNG_Port)
            End If
        End Function

        Public Function Dongle_Find() As Int16
            If Is32bit Then
                Return Matrix32.Dongle_Find
            Else
                Return Matrix64.Dongle_Find
            End If
        End Function

        ''' <summary>
        ''' DongleLicense passes port 85 and uses the result both as a presence test, where positive
        ''' means present, and as the dongle number for its next call.
        ''' </summary>
        Public Function Dongle_Count(ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_Count(DNG_Port)
            Else
                Return Matrix64.Dongle_Count(DNG_Port)
            End If
        End Function

        Public Function Dongle_Version(ByVal DNG_Nummer As Int16, _
                                       ByVal DNG_Port As Int16) As Integer
            If Is32bit Then
                Return Matrix32.Dongle_Version(DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_Version(DNG_Nummer, DNG_Port)
            End If
        End Function

        Public Function Dongle_Model(ByVal DNG_Nummer As Int16, _
                                     ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_Model(DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_Model(DNG_Nummer, DNG_Port)
            End If
        End Function

        Public Function Dongle_MemSize(ByVal DNG_Nummer As Int16, _
                                       ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_MemSize(DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_MemSize(DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' Has the same arguments as Dongle_ReadDataEx except for the Fpos position.
        ''' </summary>
        Public Function Dongle_ReadData(ByVal UserCode As Integer, _
                                        ByRef DataIn As Long, _
                                        ByVal MaxVar As Int16, _
                                        ByVal DNG_Nummer As Int16, _
                                        ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_ReadData(UserCode, DataIn, MaxVar, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_ReadData(UserCode, DataIn, MaxVar, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' DongleLicense passes its position as Fpos and 1 as MaxVar, and on a negative result it
        ''' ignores whatever DataIn holds.
        ''' </summary>
        Public Function Dongle_ReadDataEx(ByVal UserCode As Integer, _
                                          ByRef DataIn As Long, _
                                          ByVal Fpos As Int16, _
                                          ByVal MaxVar As Int16, _
                                          ByVal DNG_Nummer As Int16, _
                                          ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_ReadDataEx(UserCode, DataIn, Fpos, MaxVar, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_ReadDataEx(UserCode, DataIn, Fpos, MaxVar, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' DataOut is ByRef although it carries data into the call, so a caller must pass a
        ''' variable rather than a bare expression to see any write-back.
        ''' </summary>
        Public Function Dongle_WriteData(ByVal UserCode As Integer, _
                                         ByRef DataOut As Long, _
                                         ByVal MaxVar As Int16, _
                                         ByVal DNG_Nummer As Int16, _
                                         ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_WriteData(UserCode, DataOut, MaxVar, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_WriteData(UserCode, DataOut, MaxVar, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' WriteDataValue passes its position as Fpos and 1 as MaxVar and discards the Int16
        ''' result.
        ''' </summary>
        Public Function Dongle_WriteDataEx(ByVal UserCode As Integer, _
                                           ByRef DataOut As Long, _
                                           ByVal Fpos As Int16, _
                                           ByVal MaxVar As Int16, _
                                           ByVal DNG_Nummer As Int16, _
                                           ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_WriteDataEx(UserCode, DataOut, Fpos, MaxVar, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_WriteDataEx(UserCode, DataOut, Fpos, MaxVar, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' KeyData is a single Integer passed ByRef, so a value written back by the chosen side
        ''' reaches the caller.
        ''' </summary>
        Public Function Dongle_WriteKey(ByVal UserCode As Integer, _
                                        ByRef KeyData As Integer, _
                                        ByVal DNG_Nummer As Int16, _
                                        ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_WriteKey(UserCode, KeyData, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_WriteKey(UserCode, KeyData, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' Returns an Integer rather than Int16; DongleLicense treats negative values as errors and
        ''' formats the others as the serial number.
        ''' </summary>
        Public Function Dongle_ReadSerNr(ByVal UserCode As Integer, _
                                         ByVal DNG_Nummer As Int16, _
                                         ByVal DNG_Port As Int16) As Integer
            If Is32bit Then
                Return Matrix32.Dongle_ReadSerNr(UserCode, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_ReadSerNr(UserCode, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' DataBlock is one Integer passed ByRef, so the transformed value comes back in the
        ''' caller's variable.
        ''' </summary>
        Public Function Dongle_EncryptData(ByVal UserCode As Integer, _
                                           ByRef DataBlock As Integer, _
                                           ByVal DNG_Nummer As Int16, _
                                           ByVal DNG_Port As Int16) As Int16
            If Is32bit Then
                Return Matrix32.Dongle_EncryptData(UserCode, DataBlock, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_EncryptData(UserCode, DataBlock, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' Shares its signature with Dongle_EncryptData, including the ByRef DataBlock.
        ''' </summary>
        Public Function Dongle_DecryptData(ByVal UserCode As Integer, _
                                           ByRef DataBlock As Integer, _
                                           ByVal DNG_Nummer As Int16, _
                                           ByVal DNG_Port As Int16) As Int16

            If Is32bit Then
                Return Matrix32.Dongle_DecryptData(UserCode, DataBlock, DNG_Nummer, DNG_Port)
            Else
                Return Matrix64.Dongle_DecryptData(UserCode, DataBlock, DNG_Nummer, DNG_Port)
            End If
        End Function

        ''' <summary>
        ''' The file name string is forwarded exactly as given, with no check here for Nothing or
        ''' empty text.
        ''' </summary>
        Public Function SetConfig_MatrixNet(ByVal nAccess As Int16, _
                                            ByVal nFile As String) As Int16
            If Is32bit Then
                Return Matrix32.SetConfig_MatrixNet(nAccess, nFile)
            Else
                Return Matrix64.SetConfig_MatrixNet(nAccess, nFile)
            End If
        End Function

        ''' <summary>
        ''' Takes the same three arguments as LogOut_MatrixNet, so a caller can pass the same slot
        ''' and dongle number to both.
        ''' </summary>
        Public Function LogIn_MatrixNet(ByVal UserCode As Integer, _
                                        ByVal AppSlot As Int16, _
                                        ByVal DNG_Nr As Int16) As Int16
            If Is32bit Then
                Return Matrix32.LogIn_MatrixNet(UserCode, AppSlot, DNG_Nr)
            Else
                Return Matrix64.LogIn_MatrixNet(UserCode, AppSlot, DNG_Nr)
            End If
        End Function

        Public Function LogOut_MatrixNet(ByVal UserCode As Integer, _
                                         ByVal AppSlot As Int16, _
                                         ByVal DNG_Nr As Int16) As Int16
            If Is32bit Then
                Return Matrix32.LogOut_MatrixNet(UserCode, AppSlot, DNG_Nr)
            Else
                Return Matrix64.LogOut_MatrixNet(UserCode, AppSlot, DNG_Nr)
            End If
        End Function

    End Class

End Namespace
