' Wraps a hardware dongle behind simple license helpers: a presence check, the serial number,
' reading and writing one stored value, testing bits in such a value, and converting between dates
' and numeric year-plus-day codes. Every dongle method opens the API through one shared MatrixAPI
' instance and counts dongles on a fixed port. It passes that count as the dongle number, makes
' its one call and releases the API before returning. Status codes and the dongle number live in
' module fields that each call overwrites, so no result carries over between calls. The date
' helpers never touch the dongle.
Imports VB_NET_Hardlock_Matrix.Hardlock_Matrix_API

Namespace DongleLicensing
    Module DongleLicense

        ''' <summary>
        ''' Holds the status of the latest API call; every dongle method overwrites it, and only
        ''' ReadDataValue tests it.
        ''' </summary>
        Dim _apiResult As Short
        Dim _dongleCount As Short
        Dim _dongleNumber As Short
        Dim _serialNumber As Integer
        Dim _donglePort As Short = 85
        ''' <summary>
        ''' Created once for the module, so the 32-bit or 64-bit choice made in its constructor
        ''' holds for all calls.
        ''' </summary>
        Dim _matrixApi As New MatrixAPI
        ''' <summary>
        ''' Read once when the module initializes and passed as the user code to every serial, read
        ''' and write call.
        ''' </summary>
        Public _userCode As Integer = CInt(AppSettings.Usercode)

        Public Function IsDonglePresent() As Boolean
            Dim isPresent As Boolean

            'Init DNG-API
            _apiResult = _matrixApi.Init_MatrixAPI()

            ' Any positive count means present; the API is released before returning, so each
            ' later method has to open it again.
            _dongleCount = _matrixApi.Dongle_Count(_donglePort)

            If _dongleCount <= 0 Then
                isPresent = False
            Else
                isPresent = True
            End If

            _apiResult = _matrixApi.Release_MatrixAPI()

            Return isPresent

        End Function

        Public Function ReadSerialNumber() As String

            Dim serialText As String = ""

            'Init DNG-API
            _apiResult = _matrixApi.Init_MatrixAPI()

            ' The dongle count is passed as the dongle number, so with several dongles this
            ' addresses the one whose number equals the count.
            _dongleNumber = _matrixApi.Dongle_Count(_donglePort)

            _serialNumber = _matrixApi.Dongle_ReadSerNr(_userCode, _dongleNumber, _donglePort)

            ' A negative serial result yields an empty string; zero and above come back as decimal
            ' text.
            If _serialNumber < 0 Then
                _apiResult = _matrixApi.Release_MatrixAPI()
                Return serialText
            Else
                serialText = _serialNumber.ToString
                _apiResult = _matrixApi.Release_MatrixAPI()
                Return serialText
            End If

        End Function

        Public Function ReadDataValue(ByVal position As Integer) As Long

            Dim dataValue As Long = 0

            'Init DNG-API
            _apiResult = _matrixApi.Init_MatrixAPI()

            _dongleNumber = _matrixApi.Dongle_Count(_donglePort)

            Dim readValue As Long

            ' Reads one value at the given position; CShort throws an OverflowException when
            ' position lies outside -32768 to 32767.
            _apiResult = _matrixApi.Dongle_ReadDataEx(_userCode, readValue, CShort(position), 1, _dongleNumber, _donglePort)

            ' On a negative status the method returns 0, the same value a stored zero would give.
            If _apiResult < 0 Then
                _apiResult = _matrixApi.Release_MatrixAPI()
                Return dataValue
            Else
                dataValue = readValue
                _apiResult = _matrixApi.Release_MatrixAPI()
                Return dataValue
            End If

        End Function

        Public Function IsBitSet(ByVal value As Long, ByVal bit As Integer) As Boolean

            Dim isSet As Boolean = False

            Dim bitValues As Long() = Nothing
            ' Gives indexes 0 to 31, one power of two for each bit.
            ReDim Preserve bitValues(31)

            bitValues(0) = 1
            bitValues(1) = 2
            bitValues(2) = 4
            bitValues(3) = 8
            bitValues(4) = 16
            bitValues(5) = 32
            bitValues(6) = 64
            bitValues(7) = 128
            bitValues(8) = 256
            bitValues(9) = 512
            bitValues(10) = 1024
            bitValues(11) = 2048
            bitValues(12) = 4096
            bitValues(13) = 8192
            bitValues(14) = 16384
            bitValues(15) = 32768
            bitValues(16) = 65536
            bitValues(17) = 131072
            bitValues(18) = 262144
            bitValues(19) = 524288
            bitValues(20) = 1048576
            bitValues(21) = 2097152
            bitValues(22) = 4194304
            bitValues(23) = 8388608
            bitValues(24) = 16777216
            bitValues(25) = 33554432
            bitValues(26) = 67108864
            bitValues(27) = 134217728
            bitValues(28) = 268435456
            bitValues(29) = 536870912
            bitValues(30) = 1073741824
            bitValues(31) = 2147483648

            ' Bits are numbered from 1, so bit must be 1 to 32 or the index is out of range; for
            ' example value 5 with bit 3 tests 4 and returns True.
            If (value And bitValues(bit - 1)) <> 0 Then
                isSet = True
            Else
                isSet = False
            End If

            Return isSet

        End Function

        Public Function ParseExpiryDate(ByVal code As Integer) As Date
            Dim day As Integer = 1
            Dim year As Integer
            Dim startDate As Date = CDate(TextResources.GetString(5227))
            ' Codes above 2000 are split into a four-digit year and the day of the year, e.g.
            ' 2024045 gives year 2024 and day 45. Then day - 1 units of the interval named in
            ' resource text are added to a date built from resource text and that year.
            If code > 2000 Then
                year = CInt(Left(CStr(code), 4))
                day = CInt(Mid(CStr(code), 5))
                Return DateAdd(TextResources.GetString(5248), day - 1, TextResources.GetString(5251) + CStr(year))
            Else
                ' Every code of 2000 or less maps to the one date held in resource text 5227.
                Return CDate(TextResources.GetString(5227))
            End If

        End Function

        Public Function BuildDateKey(ByVal dateValue As Date) As String
            Dim key As String = TextResources.GetString(3250)
            Dim year As Integer
            Dim day As Integer
            year = dateValue.Year
            day = dateValue.DayOfYear
            ' Year and day of year are joined without padding, so day 45 of 2024 gives "202445",
            ' which ParseExpiryDate splits back into 2024 and 45.
            key = year.ToString + day.ToString
            Return key
        End Function

        Public Function IsExtendedYear(ByVal code As Integer) As Boolean
            Dim isExtended As Boolean = False
            ' Uses the same threshold as ParseExpiryDate, so True here means that method decodes
            ' the code instead of returning its fixed resource date.
            If code > 2000 Then
                isExtended = True
            Else
                isExtended = False
            End If
            Return isExtended
        End Function

        Function WriteDataValue(ByVal value As Long, ByVal position As Integer) As Object

            'Init DNG-API
            _apiResult = _matrixApi.Init_MatrixAPI()

            _dongleNumber = _matrixApi.Dongle_Count(_donglePort)

            ' This status is overwritten by the release call without being checked, and the method
            ' returns Nothing in every case.
            _apiResult = _matrixApi.Dongle_WriteDataEx(_userCode, value, CShort(position), 1, _dongleNumber, _donglePort)

            _apiResult = _matrixApi.Release_MatrixAPI()

            Return Nothing

        End Function

    End Module
End Namespace
