''' <summary>
''' Holds the application's process-wide state as public fields (settings, paths, session flags,
''' channel list) and the shared helpers that act on it. The helpers cover callsign, grid-square,
''' port and frequency checks and conversions, plus date formatting and parsing. Logging goes
''' through Exceptions, Exception and Log, which all take objLogLock and append to daily files named
''' by the UTC date. GenCRC16 writes a two-byte checksum after a data range, and CheckCRC16
''' recomputes the same register over all but the last two bytes to verify it. The path fields must
''' be set, and SetMainReference called, before the logging routines or objMain are used.
''' </summary>
Module Globals

#Region "Public Enumerations"
    Public Enum MuxState
        Unknown
        Aux1
        Aux2
        InternalUSB
        Mic
        MicPlusAux1
        MicPlusAux2
        Other
    End Enum
    ''' <summary>
    ''' StripTypeFromData casts the first byte to this enum, so byte values follow declaration
    ''' order: 0 is RcvdFEC, 3 is SentARQ and 5 is RcvdFECRbst.
    ''' </summary>
    Public Enum DataType
        RcvdFEC
        RcvdARQ
        SentFEC
        SentARQ
        StrikeThru
        RcvdFECRbst
    End Enum
#End Region

#Region "Declarations & Properties"
    ''' <summary>
    ''' objINIFileLock is a separate lock object declared alongside objINIFile, so code touching the
    ''' INI object can serialize on it without sharing the log lock.
    ''' </summary>
    Public objINIFile As INIFile, objINIFileLock As New Object
    Public objMain As Main
    ''' <summary>
    ''' Shared by Exceptions, Exception and Log so that appends from different threads go one at a
    ''' time and lines do not interleave.
    ''' </summary>
    Public objLogLock As New Object
    ''' <summary>
    ''' Queue.Synchronized wraps the queue so each single Enqueue or Dequeue is locked. A
    ''' check-then-dequeue sequence still needs its own lock.
    ''' </summary>
    Public queSessionEvents As Queue = Queue.Synchronized(New Queue)
    Public strExecutionDirectory As String, strLogsDirectory As String,
    strDataDirectory As String, strUserFilesDirectory As String
    Public intLogsTTLWeeks As Integer = 2
    Public strMyCallsign As String, strMyCallsignSuffix As String, strMyGS As String, strTargetARQCallsign As String,
    strLastCallsignCalled As String, strARQBeaconText As String, strFECBeaconText As String,
    strLastCallsignPINGed As String, strPingTarget As String
    ''' <summary>
    ''' The upper bound is 10, so the array has 11 slots, indexes 0 through 10.
    ''' </summary>
    Public strRecentCalls(10) As String
    Public lstChannels As New List(Of Channel)
    Public dttChannelsUpdated As Date, dttNextBeacon As Date
    Public enmMuxState As MuxState, enmData As DataType
    Public strContact As String, strCQText As String = "", strCharacterSet As String
    Public intTuning As Integer, intDriveLevel As Integer, intSerialBaud As Integer
    Public strBandwidth As String = "500Max", strSerialCOMport As String = "none", intTCPIPPort As Integer,
    strTCPIPAddress As String = "127.0.0.1", strBlueToothPairing As String = "none",
    strCaptureDevice As String, strPlaybackDevice As String,
    strMode As String, strFECMode As String = "", strFECFrameType As String = ""
    Public intDataPort As Integer, intCallRepeats As Integer, intBeaconInterval As Integer, intPingRepeats As Integer,
    intSquelch As Integer = 5, intBusyDet As Integer = 5,
    intTrailer As Integer = 0, intLeader As Integer = 160, intARQTimeout As Integer
    Public intSessionLeft As Integer, intSessionWidth As Integer,
    intSessionTop As Integer, intSessionHeight As Integer, intFontSize As Integer = 10
    Public blnAborting As Boolean, blnBusy As Boolean, blnCMDTrace As Boolean,
    blnARQConnected As Boolean, blnARQCalling As Boolean, blnARQCQ As Boolean, blnSendCR As Boolean,
    blnSendCtrlCr As Boolean, blnSendSpace As Boolean, blnSendWord As Boolean, blnRestarting As Boolean,
    blnShowTNC As Boolean, blnAutoID As Boolean, blnMorseId As Boolean, blnAbortAU As Boolean,
    blnEnableBeacon As Boolean, blnProgramClosing As Boolean, blnRefreshRequest As Boolean,
    blnEnableBusyBlocking As Boolean, blnReduceCPULoading As Boolean
    Public blnAutoupdateInProgress As Boolean, blnAutoUpdateInProgressLogged As Boolean = False,
    blnEnableAutoupdate As Boolean, blnAutoupdateRestart As Boolean, blnClosing As Boolean,
    blnDownloadingUpdates As Boolean, blnAutoUpdateTest As Boolean, blnInVSDevelopment As Boolean,
    strNewAUVersion As String, blnEnableDebugLogs As Boolean
#End Region

#Region "Subs, Functions and Structures"
    Public Structure Channel

        Public Callsign As String, Frequency As Integer, Mode As String, GridSquare As String
        Public Range As Integer, Bearing As Integer, PathQuality As Integer

    End Structure
    ''' <summary>
    ''' Splits a framed buffer whose first byte carries the DataType. For example {1, 72, 105} sets
    ''' enmType to RcvdARQ and returns {72, 105}. A one-byte input gives an empty array.
    ''' </summary>
    Public Function StripTypeFromData(ByVal bytData() As Byte, ByRef enmType As DataType) As Byte()
        Dim bytReturn(bytData.Length - 2) As Byte          ' Strip off first byte (type)

        Array.Copy(bytData, 1, bytReturn, 0, bytData.Length - 1)
        enmType = CType(bytData(0), DataType)
        Return bytReturn
    End Function

    Public Sub SetMainReference(ByVal objM As Main)

        objMain = objM
    End Sub

    ''' <summary>
    ''' Builds the day name and month name by slicing 3-character groups. DayOfWeek 0 is Sunday, so
    ''' the offset is 3*DayOfWeek, and month 3 takes Substring(6,3). The zone is always written as
    ''' -0000, so callers must pass a UTC value.
    ''' </summary>
    Public Function DateToRFC822Date(ByVal dtUTCDate As Date) As String
        Dim strDOW As String = "SunMonTueWedThuFriSat", strMonth As String = "JanFebMarAprMayJunJulAugSepOctNovDec", strReturn As String

        strReturn = strDOW.Substring(3 * dtUTCDate.DayOfWeek, 3) & ", "
        strReturn &= Format(dtUTCDate, "dd") & " " & strMonth.Substring(3 * (dtUTCDate.Month - 1), 3) & " "
        strReturn &= Format(dtUTCDate, "yyyy") & " " & Format(dtUTCDate, "HH:mm:ss") & " -0000"
        Return strReturn
    End Function

    ''' <summary>
    ''' Writes under strExecutionDirectory\Logs, not strLogsDirectory as Exception and Log do. The
    ''' message is also echoed to the debug output.
    ''' </summary>
    Public Sub Exceptions(ByVal strText As String)
        Dim strMsg As String

        SyncLock objLogLock
            ' Clean text

            Debug.WriteLine(strText.Trim)

            strMsg = TimestampEx() & " [" & Application.ProductVersion & "] " & strText.Trim & vbCrLf

            My.Computer.FileSystem.WriteAllText(strExecutionDirectory & "Logs\Chat Exceptions " &
                                                Format(Date.UtcNow, "yyyyMMdd") & ".log", strMsg, True)
        End SyncLock
    End Sub

    Public Function FormatDate(ByVal dttDate As Date) As String
        Return Format(dttDate, "yyyy/MM/dd HH:mm")
    End Function

    ''' <summary>
    ''' CDate uses the current culture and throws if the string cannot be read as a date.
    ''' </summary>
    Public Function FormatDate(ByVal strDate As String) As String
        Return Format(CDate(strDate), "yyyy/MM/dd HH:mm")
    End Function


    Public Function GetBaseCallsign(ByVal strCallsign As String) As String
        ' Keeps the text before the first dash, so "W1AW-7" becomes "W1AW". In VB a Nothing string
        ' compares equal to "", so Nothing also returns "".
        If strCallsign = "" Then Return "" Else Return strCallsign.Trim.Split(New Char() {"-"c})(0).Trim
    End Function

    Public Function GetBytes(ByVal strText As String) As Byte()
        ' Produces one byte per character, using the character code that Asc returns.
        Dim bytArray(strText.Length - 1) As Byte

        For intCtr As Integer = 0 To bytArray.Length - 1
            bytArray(intCtr) = Asc(strText.Substring(intCtr, 1))
        Next

        Return bytArray
    End Function

    ''' <summary>
    ''' Zero bytes are dropped rather than ending the string, so {72, 0, 105} gives "Hi". If
    ''' intFirst is past the end the result is "". If intLast is -1 or past the end it is clamped to
    ''' the last index.
    ''' </summary>
    Public Function GetString(ByVal bytBuffer() As Byte, Optional ByVal intFirst As Integer = 0, Optional ByVal intLast As Integer = -1) As String
        Dim strString As New System.Text.StringBuilder
        Dim bytByte As Byte

        If (intFirst > bytBuffer.GetUpperBound(0)) Then Return ""
        If ((intLast = -1) Or (intLast > bytBuffer.GetUpperBound(0))) Then intLast = bytBuffer.GetUpperBound(0)

        For intCtr As Integer = intFirst To intLast
            bytByte = bytBuffer(intCtr)
            If (bytByte <> 0) Then strString.Append(Chr(bytByte))
        Next
        Return strString.ToString
    End Function

    Public Function HzToKHz(ByVal intFrequency As Integer) As String
        Try
            With intFrequency.ToString
                ' Inserts a dot three digits from the right: 14070000 becomes "14070.000" and 500
                ' becomes ".500". A value with fewer than three digits gives a negative index,
                ' which throws, so 99 returns "0.000".
                Return .Insert(.Length - 3, ".")
            End With
        Catch
            Return "0.000"
        End Try
    End Function

    Public Function IsCMSSiteOnLine(ByVal strURL As String) As Boolean
        Try
            With New System.Net.Sockets.TcpClient()
                ' Connect blocks until the TCP handshake on port 3306 succeeds or fails, and any
                ' failure is reported as False.
                .Connect(strURL, 3306)
                .Close()
                Return True
            End With
        Catch
            Return False
        End Try
    End Function

    Public Function IsInSession() As Boolean
    End Function

    ''' <summary>
    ''' With no dash, the whole call must be 3-7 characters from A-Z and 0-9. With a dash, only the
    ''' length of the base part is checked. The suffix must then be a number from 0 to 15 or exactly
    ''' one letter, so "W1AW-15" and "W1AW-P" pass while "W1AW-16" fails.
    ''' </summary>
    Public Function CheckValidCallsignSyntax(ByVal strCallsign As String) As Boolean
        Dim intDash As Integer, strBase As String, strSkew As String,
        strValid As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        strCallsign = strCallsign.Trim.ToUpper
        intDash = strCallsign.IndexOf("-")

        If intDash = -1 Then
            ' This is a base callsign

            If strCallsign.Length > 7 Or strCallsign.Length < 3 Then Return False

            ' Check for invalid characters

            For intCtr As Integer = 0 To strCallsign.Trim.Length - 1
                If strValid.IndexOf(strCallsign.Substring(intCtr, 1)) = -1 Then Return False
            Next

            Return True
        Else
            ' This is a qualified callsign

            strBase = strCallsign.Substring(0, intDash).Trim

            ' Check for invalide length

            If strBase.Length > 7 Or strBase.Length < 3 Then Return False

            strSkew = strCallsign.Substring(intDash + 1).Trim

            If IsNumeric(strSkew) Then
                ' Numeric skew

                If CInt(strSkew) < 0 Or CInt(strSkew) > 15 Then Return False
                Return True
            Else
                ' Single Character Skew

                If strSkew.Length <> 1 Then Return False
                If "ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(strSkew) = -1 Then Return False
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Only lengths 4 and 6 are accepted. Because the length is fixed, the start-anchored pattern
    ''' covers the whole string: the first two letters are A-R, then two digits, then optionally two
    ''' letters A-X.
    ''' </summary>
    Public Function IsValidGridSquare(ByVal strGridSquare As String) As Boolean
        Dim strLocator As Text.RegularExpressions.Regex

        strGridSquare = strGridSquare.ToUpper.Trim

        If strGridSquare.Length = 6 Then
            strLocator = New Text.RegularExpressions.Regex("^[A-R][A-R][0-9][0-9][A-X][A-X]")
            Return strLocator.IsMatch(strGridSquare)
        ElseIf strGridSquare.Length = 4 Then
            strLocator = New Text.RegularExpressions.Regex("^[A-R][A-R][0-9][0-9]")
            Return strLocator.IsMatch(strGridSquare)
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The comparison is exact and case-sensitive against the ports the system reports at the time
    ''' of the call.
    ''' </summary>
    Public Function IsValidPortName(ByVal strPortToTest As String) As Boolean
        Dim strPorts() As String = System.IO.Ports.SerialPort.GetPortNames

        If strPorts.Length > 0 Then
            For Each strPort As String In strPorts
                If strPort = strPortToTest Then Return True
            Next
        End If
        Return False
    End Function

    Public Function IsValidTacticalAddress(ByVal strCallsign As String) As Boolean
        ' Validate TB- callsign.  If call contains numeric then SSID must be active. "TEST" is an allowed base call.

        Dim blnDashFound As Boolean = False

        strCallsign = strCallsign.ToUpper.Trim
        If strCallsign.Length < 3 Or strCallsign.Length > 12 Then Return False

        ' The dash flag is set before the character is tested. A leading dash therefore switches
        ' straight to the permissive branch, so "-AB" passes, while "N1-X" fails because a digit
        ' appears before the first dash.
        For Each CallChar As Char In strCallsign.ToCharArray
            If CallChar.CompareTo("-"c) = 0 Then blnDashFound = True

            If Not blnDashFound Then
                ' We are still looking for the first Dash. Must find allowed Char
                If CallChar.CompareTo("A"c) < 0 Or CallChar.CompareTo("Z"c) > 0 Then Return False

            Else
                ' Need to either find a Letter Char, a Number Char or a Dash

                If Not ((CallChar.CompareTo("A"c) >= 0 And CallChar.CompareTo("Z"c) <= 0) Or
                    (CallChar.CompareTo("0"c) >= 0 And CallChar.CompareTo("9"c) <= 0) Or
                    (CallChar.CompareTo("-"c) = 0)) Then Return False

            End If
        Next
        Return True
    End Function
    Public Function IsWEBSiteOnLine() As Boolean
    End Function

    ''' <summary>
    ''' Converts kHz text to whole Hz. A comma is treated as the decimal point, and anything from a
    ''' lowercase "w" onward is cut off.
    ''' </summary>
    Public Function KHzToHz(ByVal strKHz As String) As Integer
        Dim intDot As Integer, strConvert As String

        strConvert = strKHz.Replace(",", ".")

        intDot = strConvert.IndexOf("w")
        If intDot <> -1 Then strConvert = strConvert.Substring(0, intDot)

        intDot = strConvert.IndexOf(".")
        If intDot = -1 Then
            ' With no decimal point the value is whole kHz, so "3580" becomes "3580.000" and then
            ' 3580000.
            strConvert &= ".000"
            intDot = strConvert.IndexOf(".")
        Else
            ' Pads the fraction to exactly three digits. "14070.5" becomes "14070.500", which
            ' gives 1000*14070 + 500 = 14070500. Extra fraction digits are truncated.
            strConvert = (strConvert & "000").Substring(0, 4 + intDot)
        End If

        Try
            Return (1000 * CInt(strConvert.Substring(0, intDot)) + CInt(strConvert.Substring(intDot + 1, 3)))
        Catch
            ' Empty input returns 0 without logging. Any other unparseable text is logged through
            ' Exceptions before returning 0.
            If strKHz <> "" Then Exceptions("[KHzToHz] Input string: " & strKHz)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Reorders a month-first date to year-first when the first slash field is 12 or less.
    ''' "M/D/YYYY hh:mm" becomes "YYYY/M/D hh:mm", and strings that are not dates or whose first
    ''' field is over 12 come back unchanged.
    ''' </summary>
    Public Function ReformatDate(ByVal strSource As String) As String
        Dim strDate() As String, strTime() As String

        strSource = Trim(strSource)
        If IsDate(strSource) Then
            strDate = strSource.Split(CChar("/"))
            If CLng(strDate(0)) <= 12 Then
                strTime = strDate(2).Split(CChar(" "))
                ' A date without a time splits to a single element. The array is grown by one
                ' empty slot so strTime(1) exists, and the outer Trim removes the trailing space.
                If UBound(strTime) = 0 Then ReDim Preserve strTime(1)
                Return Trim(strTime(0) & "/" & strDate(0) & "/" & strDate(1) & " " & strTime(1))
            Else
                Return strSource
            End If
        Else
            Return strSource
        End If
    End Function

    Public Function RFC822DateToDate(ByVal sDate As String) As Date
        ' Find offset and extract Time Zone
        Dim blnAddOffset As Boolean = True, intHour As Integer = 0, intMinutes As Integer = 0, intMonth As Integer,
        strMonths As String = "   JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC", strParts() As String, dtmpDate As Date, strNewDate As String

        ' Without a leading day name the parts would shift left by one. Prefixing "---, " keeps
        ' day at index 1, month at 2, year at 3, time at 4 and zone at 5.
        If sDate.IndexOf(",") < 0 Then sDate = "---, " & sDate

        strParts = sDate.Split(CChar(" "))

        Try
            ' The three leading spaces put JAN at index 3, so IndexOf\3 gives 1 for JAN and 3 for
            ' MAR. An unknown month gives -1\3 = 0 and returns the current UTC time.
            intMonth = strMonths.IndexOf(strParts(2).ToUpper) \ 3
            If intMonth < 1 Then Return Date.UtcNow

            strNewDate = strParts(3) & "/" & intMonth & "/" & strParts(1) & " " & strParts(4)
            dtmpDate = CDate(strNewDate)

            Select Case strParts(5)
                Case "UT", "GMT", "Z"

                Case "A"
                    intHour = 1
                Case "M"
                    intHour = 12
                Case "N"
                    blnAddOffset = False
                    intHour = 1
                Case "Y"
                    blnAddOffset = False
                    intHour = 12
                Case "EDT"
                    intHour = 4
                Case "EST", "CDT"
                    intHour = 5
                Case "CST", "MDT"
                    intHour = 6
                Case "MST", "PDT"
                    intHour = 7
                Case "PST"
                    intHour = 8
                Case Else
                    ' A numeric offset like "-0500" keeps blnAddOffset True and adds 5 hours to
                    ' reach UTC, while "+0200" subtracts 2 hours. Any parse failure, including too
                    ' few parts, lands in the Catch and returns Date.UtcNow.
                    If strParts(5).Substring(0, 1) <> "-" Then blnAddOffset = False
                    intHour = CInt(strParts(5).Substring(1, 2))
                    intMinutes = CInt(strParts(5).Substring(3, 2))
            End Select

            If blnAddOffset Then
                dtmpDate = dtmpDate.AddHours(intHour)
                dtmpDate = dtmpDate.AddMinutes(intMinutes)
            Else
                dtmpDate = dtmpDate.AddHours(-intHour)
                dtmpDate = dtmpDate.AddMinutes(-intMinutes)
            End If
            RFC822DateToDate = dtmpDate
        Catch
            RFC822DateToDate = Date.UtcNow
        End Try
    End Function
    ''' <summary>
    ''' Doubles each backslash and writes a single quote as \'. Characters Chr(145) through Chr(146)
    ''' are also written as \'. All other characters pass through unchanged.
    ''' </summary>
    Public Function StringToSQL(ByVal strText As String) As String
        Dim strNew As New System.Text.StringBuilder

        For Each sChar As Char In strText
            If CStr(sChar) = "\" Then
                strNew.Append("\\")
            ElseIf sChar = "'" Then
                strNew.Append("\'")
            ElseIf sChar >= Chr(145) And sChar <= Chr(146) Then
                strNew.Append("\'")
            Else
                strNew.Append(sChar)
            End If
        Next
        Return strNew.ToString
    End Function
    ''' <summary>
    ''' UTC to the minute. TimestampEx below adds seconds and is the form used in the log lines.
    ''' </summary>
    Public Function Timestamp() As String
        Return Format(Date.UtcNow, "yyyy/MM/dd HH:mm")
    End Function

    Public Function TimestampEx() As String
        Return Format(Date.UtcNow, "yyyy/MM/dd HH:mm:ss")
    End Function
    ''' <summary>
    ''' Blank or whitespace-only text writes nothing. Each line is prefixed with the product version
    ''' and appended to the day's "Exceptions" file in strLogsDirectory.
    ''' </summary>
    Public Sub Exception(ByVal strText As String)
        Dim strMsg As String

        SyncLock objLogLock
            ' Clean text

            strText = strText.Trim

            If strText <> "" Then
                strMsg = TimestampEx() & " " & strText & vbCrLf
                Debug.Write("EXCEPTION: " & strMsg)
                My.Computer.FileSystem.WriteAllText(strLogsDirectory & Application.ProductName &
                                                    " Exceptions " & Format(Date.UtcNow, "yyyyMMdd") &
                                                    ".log", "[" & Application.ProductVersion & "] " & strMsg, True)
            End If
        End SyncLock
    End Sub

    Public Sub Log(ByVal strText As String)
        Dim strMsg As String

        SyncLock objLogLock
            ' Clean text

            strText = strText.Trim

            If strText <> "" Then
                ' The literal "BLANK" writes a separator line holding only the version tag.
                ' Embedded CRLFs are removed from other text so each entry stays on one line.
                If strText = "BLANK" Then
                    strMsg = vbCrLf
                Else
                    strMsg = TimestampEx() & " " & strText.Replace(vbCrLf, "") & vbCrLf
                End If
                My.Computer.FileSystem.WriteAllText(strLogsDirectory & Application.ProductName & " " &
                                                    Format(Date.UtcNow, "yyyyMMdd") & ".log", "[" & Application.ProductVersion & "] " & strMsg, True)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Shifts each byte into a 16-bit register most significant bit first, from intStartIndex
    ''' through intStopIndex inclusive. Whenever the register's top bit was set before the shift,
    ''' the result is XORed with &amp;H8810. The array must have two spare bytes after intStopIndex,
    ''' where the high byte and then the low byte are written.
    ''' </summary>
    Public Sub GenCRC16(ByRef Data() As Byte, ByVal intStartIndex As Integer, ByVal intStopIndex As Integer, Optional ByVal intSeed As Integer = &HFFFF)
        Const crc16poly As Integer = &H8810
        Dim LFSR As Integer = intSeed

        ' This sub calculates the two byte CRC and places it in data(DataStop+1) and data(datastop+2)
        ' The CRC is calculated starting with data(datastart), and continues up to and including data(strDataStop)
        ' if desired you can change the seed to a different value by changing the last parameter in the call

        For Index As Integer = intStartIndex To intStopIndex
            For bNum As Integer = 7 To 0 Step -1
                Dim bBit As Boolean = (Data(Index) And CByte(Math.Pow(2, bNum))) <> 0
                If (LFSR And &H8000) = &H8000 Then
                    If bBit Then LFSR = &HFFFF And ((2 * LFSR) + 1) Else LFSR = &HFFFF And (2 * LFSR)
                    LFSR = LFSR Xor crc16poly
                Else
                    If bBit Then LFSR = &HFFFF And ((2 * LFSR) + 1) Else LFSR = &HFFFF And (2 * LFSR)
                End If
            Next
        Next

        Data(intStopIndex + 1) = (LFSR And &HFF00) \ 256
        Data(intStopIndex + 2) = LFSR And &HFF

    End Sub

    ''' <summary>
    ''' Runs the same register as GenCRC16 from index 0 through Length-3 and compares the result
    ''' with the last two bytes, high byte first. A buffer produced by GenCRC16 with start 0, stop
    ''' Length-3 and the same seed returns True.
    ''' </summary>
    Public Function CheckCRC16(ByRef Data() As Byte, Optional ByVal intSeed As Integer = &HFFFF) As Boolean
        Const crc16poly As Integer = &H8810
        Dim bBit, blnMatch As Boolean, LFSR As Integer = intSeed

        ' The CRC is calculated starting with data(0) and continues to the data(data.length-3) bytes

        ' This function returns true if the CRC bytes match the calculated CRC for the data bytes
        ' It is assumed that the CRC bytes are part of the data and are in the last two bytes of the VB.net data array
        For Index As Integer = 0 To Data.Length - 3
            For bNum As Integer = 7 To 0 Step -1
                bBit = (Data(Index) And CByte(Math.Pow(2, bNum))) <> 0
                If (LFSR And &H8000) = &H8000 Then
                    If bBit Then LFSR = &HFFFF And ((2 * LFSR) + 1) Else LFSR = &HFFFF And (2 * LFSR)
                    LFSR = LFSR Xor crc16poly
                Else
                    If bBit Then LFSR = &HFFFF And ((2 * LFSR) + 1) Else LFSR = &HFFFF And (2 * LFSR)
                End If
            Next
        Next
        ' The low byte is compared only when the high byte already matches.
        blnMatch = (Data(Data.Length - 2) = CByte((LFSR And &HFF00) \ 256))
        If blnMatch Then blnMatch = (Data(Data.Length - 1) = CByte(LFSR And &HFF))
        Return blnMatch
    End Function
#End Region

End Module
