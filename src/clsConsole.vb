''' <summary>
''' Reassembles a byte stream into framed packets and turns each packet into display text held in
''' the 49-slot Data_Fields array. Bytes arrive one at a time through PassByte, which collects them
''' in myBytes between an STX and an ETX. The ETX hands the buffer to ValidatePacket, which trims it
''' at the last ETX and passes the frame to ParsePacket. ParsePacket reads a procedure code from
''' byte 17 and an event code from bytes 18 and 19, copies characters from fixed byte positions into
''' the matching slots, and for most codes raises DataReady with that same array. Clock text also
''' feeds DetermineHighSpeedDrawingByClock, which raises ChangeDrawSpeed. The framing state
''' (myBytes, iNextBytePos, rs) and Data_Fields persist across calls, so each packet updates only
''' its own slots and leaves the rest as earlier packets set them.
''' </summary>
Public Class clsConsole
    ''' <summary>
    ''' The members work as named numeric settings rather than as alternative choices. Both _Parity
    ''' and _FlowCntrl equal 0, so a variable of this type that holds 0 cannot tell them apart.
    ''' _Baud supplies the initial SerialBaudRate below.
    ''' </summary>
    Public Enum SerialPortInfo
        _Baud = 19200
        _DataBits = 8
        _Parity = 0
        _StopBit = 1
        _FlowCntrl = 0
    End Enum
#Region "Variables"
    ''' <summary>
    ''' Frame buffer shared by PassByte and ValidatePacket. It is declared with upper bound 701, but
    ''' every STX ReDims it to upper bound 700 (701 bytes, indexes 0 to 700) and zero-fills it. That
    ''' zero fill is what lets ValidatePacket find the frame end by searching for the last ETX.
    ''' </summary>
    Dim myBytes(701) As Byte
    Public Delegate Sub DataEventEventHandler(ByVal EventDescription As String)
    ''' <summary>
    ''' Handlers receive the class's own Data_Fields array, not a copy, because arrays are reference
    ''' types. A handler that keeps the array will see it change as later packets arrive.
    ''' </summary>
    Public Event DataReady(ByVal Data_Fields() As String)
    Public Event DataEvent As DataEventEventHandler
    Public Delegate Sub ChangeDrawSpeedEventHandler(ByVal HighSpeed As Boolean)
    ''' <summary>
    ''' Raised only from DetermineHighSpeedDrawingByClock. It carries True when the clock text
    ''' contains a '.' and is not "00.0", and False otherwise.
    ''' </summary>
    Public Event ChangeDrawSpeed As ChangeDrawSpeedEventHandler
    ''' <summary>
    ''' Framer state. It stays Created until the first STX, is InPacket while data bytes are
    ''' collected, and is EndReached from an ETX until the next STX. StartFound is set and replaced
    ''' within the same STX branch, so no caller ever sees it between calls.
    ''' </summary>
    Private rs As ReadState = ReadState.Created
    ''' <summary>
    ''' Holds -1 until the first STX, so an ETX that arrives before any frame has started is
    ''' ignored. After that it is the index where the next data byte goes. The ETX branch does not
    ''' reset it.
    ''' </summary>
    Dim iNextBytePos As Integer = -1
    ''' <summary>
    ''' STX and ETX are the frame markers. A byte with either value always restarts or ends a frame,
    ''' even when it sits in the middle of data.
    ''' </summary>
    Const STX As Integer = &H16
    Const ETX As Integer = &H17
    ''' <summary>
    ''' Starts at the _Baud value of 19200 and is a public field, so callers can change it.
    ''' </summary>
    Public SerialBaudRate As Integer = SerialPortInfo._Baud
    Public mySerialPortInfo As SerialPortInfo
    Public ConsoleDescription As String = "DAK_AS5100_BSK_20231207"
    'Class property to track if it has been initialized
    Private myInitialized As Boolean
    ''' <summary>
    ''' A plain get/set over myInitialized. Nothing in this class sets or reads it, so keeping it
    ''' current is up to callers.
    ''' </summary>
    Public Property Initialized() As Boolean
        Get
            Return Me.myInitialized
        End Get
        Set(ByVal value As Boolean)
            Me.myInitialized = value
        End Set
    End Property
    ''' <summary>
    ''' The values mark the framer's progress. Only InPacket and EndReached affect how PassByte
    ''' treats a later byte.
    ''' </summary>
    Public Enum ReadState
        Created = 0
        StartFound = 1
        InPacket = 2
        EndReached = 3
    End Enum
    ''' <summary>
    ''' There is one slot for each AvailableDataFields entry, indexes 0 to 48, and the number in
    ''' brackets there is the slot index used throughout ParsePacket. A placeholder ("##:##" for the
    ''' clock, "#" elsewhere) stays until a packet writes that slot. Because no packet clears the
    ''' array, it always holds the latest value received for every slot.
    ''' </summary>
    Public Data_Fields() As String = {"##:##", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#", _
                                     "#"}
    'Data Fields are the fields in the console that will be displayed
    Public AvailableDataFields() As String = {"Game_Time[0]", _
                                         "Period[1]", _
                                         "HomeScore[2]", _
                                         "GuestScore[3]", _
                                         "Home_Full_TOL[4]", _
                                         "Home_Partial_TOL[5]", _
                                         "Home_Total_TOL[6]", _
                                         "Guest_Full_TOL[7]", _
                                         "Guest_Partial_TOL[8]", _
                                         "Guest_Total_TOL[9]", _
                                         "HomePossession[10]", _
                                         "GuestPossession[11]", _
                                         "HomeTeamFouls[12]", _
                                         "GuestTeamFouls[13]", _
                                         "HomeBonus[14]", _
                                         "GuestBonus[15]", _
                                         "HomeTeamName[16]", _
                                         "GuestTeamName[17]", _
                                         "Home_OC1_Number[18]", _
                                         "Home_OC1_Fls[19]", _
                                         "Home_OC1_Pts[20]", _
                                         "Home_OC2_Number[21]", _
                                         "Home_OC2_Fls[22]", _
                                         "Home_OC2_Pts[23]", _
                                         "Home_OC3_Number[24]", _
                                         "Home_OC3_Fls[25]", _
                                         "Home_OC3_Pts[26]", _
                                         "Home_OC4_Number[27]", _
                                         "Home_OC4_Fls[28]", _
                                         "Home_OC4_Pts[29]", _
                                         "Home_OC5_Number[30]", _
                                         "Home_OC5_Fls[31]", _
                                         "Home_OC5_Pts[32]", _
                                         "Guest_OC1_Number[33]", _
                                         "Guest_OC1_Fls[34]", _
                                         "Guest_OC1_Pts[35]", _
                                         "Guest_OC2_Number[36]", _
                                         "Guest_OC2_Fls[37]", _
                                         "Guest_OC2_Pts[38]", _
                                         "Guest_OC3_Number[39]", _
                                         "Guest_OC3_Fls[40]", _
                                         "Guest_OC3_Pts[41]", _
                                         "Guest_OC4_Number[42]", _
                                         "Guest_OC4_Fls[43]", _
                                         "Guest_OC4_Pts[44]", _
                                         "Guest_OC5_Number[45]", _
                                         "Guest_OC5_Fls[46]", _
                                         "Guest_OC5_Pts[47]", _
                                         "ShotClock[48]"}
#End Region
#Region "Byte Functions"
    ''' <summary>
    ''' Call this once per received byte, in arrival order. A complete frame is parsed synchronously
    ''' inside the call that delivers its ETX, so DataReady and ChangeDrawSpeed handlers run on the
    ''' caller's thread.
    ''' </summary>
    Public Sub PassByte(ByVal bPass As Byte)
        ' The Byte is compared with Integer constants, so it is widened and matched by numeric
        ' value.
        Select Case bPass
            Case STX
                rs = ReadState.StartFound
                ' ReDim without Preserve throws away any unfinished frame. An STX that arrives
                ' before the previous ETX abandons the bytes collected so far.
                ReDim myBytes(700)
                myBytes(0) = bPass
                rs = ReadState.InPacket
                ' Index 0 holds the STX, so the first data byte goes to index 1.
                iNextBytePos = 1
            Case ETX
                ' No STX has been seen since the class was created, so there is no buffer position
                ' to write the ETX to.
                If iNextBytePos = -1 Then
                    Exit Sub
                End If
                ' The ETX is stored at the current position, and the position is not advanced. A
                ' second ETX before the next STX overwrites the same slot and sends the same bytes
                ' through ValidatePacket again, which re-raises the same events.
                myBytes(iNextBytePos) = bPass
                rs = ReadState.EndReached
                ' The whole 701-byte buffer is passed in. ValidatePacket cuts it down to the part
                ' that ends at the ETX.
                ValidatePacket(myBytes)
            Case Else
                ' Data bytes are kept only while InPacket. Anything between an ETX and the next
                ' STX is discarded.
                If rs = ReadState.InPacket And rs <> ReadState.EndReached Then
                    ' Once index 700 is reached, further data bytes are dropped but the state
                    ' stays InPacket. A frame therefore holds at most 699 data bytes (indexes 1 to
                    ' 699), and the closing ETX still fits at 700. For example, with 750 data
                    ' bytes only the first 699 are kept.
                    If iNextBytePos = 700 Then
                        Exit Sub
                    Else
                        myBytes(iNextBytePos) = bPass
                        iNextBytePos += 1
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Copies the frame from index 0 through its last ETX into a new exact-length array and passes
    ''' that to ParsePacket. It relies on PassByte's zero-filled buffer, so the last ETX in the
    ''' array is the one just stored.
    ''' </summary>
    Private Sub ValidatePacket(ByVal b() As Byte)
        'Trim ending bytes to just ETX delimeters 
        Dim iLastETX As Integer = Array.FindLastIndex(b, AddressOf ETXFound)
        Dim iTrimmedLength As Integer = iLastETX + 1
        Dim bTrimmed(iTrimmedLength - 1) As Byte
        ' A value of 1 would mean STX followed directly by ETX, so at least one data byte is
        ' required. For example, STX, 'A', ETX gives iLastETX = 2, and all three bytes, including
        ' both markers, are copied.
        If iLastETX > 1 Then
            Dim i As Integer = 0
            For i = 0 To iLastETX
                bTrimmed(i) = b(i)
            Next
            If Not (bTrimmed Is Nothing) Then
                If bTrimmed.Length > 0 Then
                    ParsePacket(bTrimmed)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Predicate for Array.FindLastIndex that matches the frame-end byte.
    ''' </summary>
    Private Function ETXFound(ByVal b As Byte) As Boolean
        If b = ETX Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Adds every byte except the last two and keeps the low 7 bits. Any result below 32 is raised
    ''' by 32, so the output is always between 32 and 127. For example, a sum of 300 gives 300 And
    ''' 127 = 44, and a sum of 272 gives 16, which becomes 48. Arrays shorter than 3 add nothing and
    ''' return 32.
    ''' </summary>
    Private Function GetChecksum(ByVal b() As Byte) As Byte
        Dim iSum As Integer
        For i As Integer = 0 To b.Length - 3
            iSum = iSum + b(i)
        Next
        Dim iLSB As Integer
        ' Masking with 127 removes every bit above the seventh, which also stops the Integer sum
        ' from mattering beyond its low bits.
        iLSB = iSum And 127 ' and each character with hex 7F
        If iLSB < 32 Then
            iLSB = iLSB + 32
        End If
        GetChecksum = CByte(iLSB)
    End Function
    ''' <summary>
    ''' Returns a string built from the characters that fall in the allowed code ranges, in their
    ''' original order. Nothing gives an empty string, so the callers never receive Nothing back.
    ''' </summary>
    Private Function CleanWeirdChrs(ByVal sClean As String) As String
        Dim sTemp = ""
        Dim x As Char
        If sClean Is Nothing Then
            Return sTemp
        Else
            For Each x In sClean
                If Not String.IsNullOrEmpty(x) Then
                    ' And binds tighter than Or, so this tests three separate ranges. The middle
                    ' range lies inside the third, so the characters kept are those with codes 46
                    ' to 58 or 62 to 121. Digits, '.', ':' and letters pass; spaces and '<' are
                    ' removed. For example, "1 2:3" becomes "12:3".
                    If Asc(x) > 45 And Asc(x) < 59 Or Asc(x) > 65 And Asc(x) < 90 Or Asc(x) > 61 And Asc(x) < 122 Then
                        sTemp = sTemp & x
                    End If
                End If
            Next
        End If
        Return sTemp
    End Function
#End Region
#Region "Read Functions"
    ''' <summary>
    ''' Receives a trimmed frame with the STX at index 0, and every byte index below counts from
    ''' that STX. Each procedure/event pair has a fixed layout. Each branch reads its bytes inside
    ''' its own Try, so a frame too short for its layout throws IndexOutOfRange. Slots assigned
    ''' before the failure keep their new values, and no DataReady is raised.
    ''' </summary>
    Private Sub ParsePacket(ByVal b() As Byte)
        Dim bError As Boolean = False
        Dim sProcId As String = String.Empty
        Dim sEventId As String = String.Empty
        ' Frames shorter than 20 bytes fail here, set bError, and are ignored completely.
        Try
            ' Hex writes the byte in hexadecimal without padding; for example, &H30 gives "30".
            ' The trimmed text is what the Case labels below compare against.
            sProcId = Str(Hex(b(17)))
            sProcId = sProcId.Trim
            ' The two hex strings are joined before conversion. For example, &H33 and &H31 give
            ' "3331". A byte below &H10 contributes a single digit, so such codes match none of
            ' the labels.
            sEventId = Str(Hex(b(18)) + Hex(b(19)))
            sEventId = sEventId.Trim
        Catch ex As Exception
            bError = True
        End Try
        If Not bError Then
            ' Any procedure or event code not listed falls through without a change or an event.
            Select Case sProcId
                Case "30" 'Clock Corrections Procedure
                    Select Case sEventId
                        Case "3030" 'Program clock data (use this, not the Live Clock Feed (Event ID=3636),if possible)
                            Try
                                ' The layout is chosen only by length. Under 57 bytes it is the
                                ' clock alone, and over 529 it is the full game record. A length
                                ' from 57 to 529 changes nothing and raises no event.
                                If b.Length < 57 Then
                                    ' The short form takes six characters, b(20) to b(25), while
                                    ' the long form below takes five, from b(21). The frame needs
                                    ' at least 26 bytes, or it is skipped by the Catch.
                                    Data_Fields(0) = Chr(b(20)) & Chr(b(21)) & _
                                                     Chr(b(22)) & Chr(b(23)) & Chr(b(24)) & Chr(b(25))
                                    Data_Fields(0) = Data_Fields(0).Trim
                                    Data_Fields(0) = CleanWeirdChrs(Data_Fields(0))
                                    ' The draw speed is decided from the cleaned clock text before
                                    ' DataReady fires, so handlers already know the speed when the
                                    ' data arrives.
                                    DetermineHighSpeedDrawingByClock(Data_Fields(0))
                                    RaiseEvent DataReady(Data_Fields)
                                ElseIf b.Length > 529 Then
                                    'FOR BASKETBALL:
                                    Data_Fields(16) = ""
                                    ' The full form reads up to b(529), so it needs at least 530
                                    ' bytes.
                                    Dim i As Integer = 0
                                    ' The home name is the 20 bytes from 68 to 87, and the guest
                                    ' name is the next 20 bytes, 88 to 107. Both are trimmed and
                                    ' then cleaned, so spaces inside a name are removed as well.
                                    For i = 68 To 87
                                        Data_Fields(16) = Data_Fields(16) & Chr(b(i))
                                    Next
                                    Data_Fields(16) = Data_Fields(16).Trim
                                    Data_Fields(16) = CleanWeirdChrs(Data_Fields(16))
                                    'guest
                                    Data_Fields(17) = ""
                                    For i = 88 To 107
                                        Data_Fields(17) = Data_Fields(17) & Chr(b(i))
                                    Next
                                    Data_Fields(17) = Data_Fields(17).Trim
                                    Data_Fields(17) = CleanWeirdChrs(Data_Fields(17))
                                    ' Same five clock positions that event 3133 uses as its
                                    ' fallback.
                                    Data_Fields(0) = Chr(b(21)) & Chr(b(22)) & _
                                        Chr(b(23)) & Chr(b(24)) & Chr(b(25))
                                    Data_Fields(0) = Data_Fields(0).Trim
                                    Data_Fields(0) = CleanWeirdChrs(Data_Fields(0))
                                    DetermineHighSpeedDrawingByClock(Data_Fields(0))
                                    ' The period is at 162 and 163, but the scores come earlier,
                                    ' at 129 to 131 and 133 to 135. Byte 132 is not read.
                                    Data_Fields(1) = Chr(b(162)) & Chr(b(163)) 'period
                                    Data_Fields(1) = Data_Fields(1).Trim
                                    Data_Fields(1) = CleanWeirdChrs(Data_Fields(1))
                                    Data_Fields(2) = Chr(b(129)) & Chr(b(130)) & Chr(b(131)) 'home score
                                    Data_Fields(2) = Data_Fields(2).Trim
                                    Data_Fields(2) = CleanWeirdChrs(Data_Fields(2))
                                    Data_Fields(3) = Chr(b(133)) & Chr(b(134)) & Chr(b(135)) 'guest score
                                    Data_Fields(3) = Data_Fields(3).Trim
                                    Data_Fields(3) = CleanWeirdChrs(Data_Fields(3))
                                    ' The timeout pairs come from 136 to 139, 142 to 143, 144 to
                                    ' 147 and 150 to 151. Bytes 140, 141, 148 and 149 are not
                                    ' read, which matches the gaps that event 3135 leaves in its
                                    ' short layout.
                                    Data_Fields(4) = Chr(b(136)) & Chr(b(137)) 'home full
                                    Data_Fields(4) = Data_Fields(4).Trim
                                    Data_Fields(4) = CleanWeirdChrs(Data_Fields(4))
                                    Data_Fields(5) = Chr(b(138)) & Chr(b(139)) 'home partial
                                    Data_Fields(5) = Data_Fields(5).Trim
                                    Data_Fields(5) = CleanWeirdChrs(Data_Fields(5))
                                    Data_Fields(6) = Chr(b(142)) & Chr(b(143)) 'home total
                                    Data_Fields(6) = Data_Fields(6).Trim
                                    Data_Fields(6) = CleanWeirdChrs(Data_Fields(6))
                                    Data_Fields(7) = Chr(b(144)) & Chr(b(145)) 'guest full
                                    Data_Fields(7) = Data_Fields(7).Trim
                                    Data_Fields(7) = CleanWeirdChrs(Data_Fields(7))
                                    Data_Fields(8) = Chr(b(146)) & Chr(b(147)) 'guest partial
                                    Data_Fields(8) = Data_Fields(8).Trim
                                    Data_Fields(8) = CleanWeirdChrs(Data_Fields(8))
                                    Data_Fields(9) = Chr(b(150)) & Chr(b(151)) 'guest total
                                    Data_Fields(9) = Data_Fields(9).Trim
                                    Data_Fields(9) = CleanWeirdChrs(Data_Fields(9))
                                    'game status codes
                                    Dim sStatus As String = ""
                                    Dim j As Integer = 0
                                    ' The 12 status bytes from 230 to 241 are joined and trimmed
                                    ' only, so the '<' and '>' marks survive; CleanWeirdChrs would
                                    ' drop '<'.
                                    For j = 230 To 241
                                        sStatus = sStatus & Chr(b(j))
                                    Next
                                    sStatus = sStatus.Trim
                                    ' '>' is tested first, so text that contains both marks sets
                                    ' slot 11 (GuestPossession). Text with neither mark clears
                                    ' both possession slots.
                                    If sStatus.Contains(">") Then
                                        Data_Fields(10) = "0"
                                        Data_Fields(11) = "1"
                                    ElseIf sStatus.Contains("<") Then
                                        Data_Fields(10) = "1"
                                        Data_Fields(11) = "0"
                                    Else
                                        Data_Fields(10) = "0"
                                        Data_Fields(11) = "0"
                                    End If
                                    ' The two bytes map to a count: "< " gives 1, "<<" gives 2 and
                                    ' two spaces give 0. Any other pair, such as " <", leaves slot
                                    ' 14 as an earlier packet set it.
                                    If b(242) = Asc("<") And b(243) = Asc(" ") Then
                                        Data_Fields(14) = "1"
                                    ElseIf b(242) = Asc("<") And b(243) = Asc("<") Then
                                        Data_Fields(14) = "2"
                                    ElseIf b(242) = Asc(" ") And b(243) = Asc(" ") Then
                                        Data_Fields(14) = "0"
                                    End If
                                    ' Same rule as slot 14, using '>' at 249 and 250 for slot 15.
                                    If b(249) = Asc(">") And b(250) = Asc(" ") Then
                                        Data_Fields(15) = "1"
                                    ElseIf b(249) = Asc(">") And b(250) = Asc(">") Then
                                        Data_Fields(15) = "2"
                                    ElseIf b(249) = Asc(" ") And b(250) = Asc(" ") Then
                                        Data_Fields(15) = "0"
                                    End If
                                    ' Player slots are trimmed but not cleaned. Each group of
                                    ' three two-byte fields is followed by one skipped byte: 325
                                    ' to 330, then 332 to 337, and so on up to 358. This fills
                                    ' home slots 18 to 32.
                                    Data_Fields(18) = Trim(Chr(b(325)) & Chr(b(326)))
                                    Data_Fields(19) = Trim(Chr(b(327)) & Chr(b(328)))
                                    Data_Fields(20) = Trim(Chr(b(329)) & Chr(b(330)))
                                    Data_Fields(21) = Trim(Chr(b(332)) & Chr(b(333)))
                                    Data_Fields(22) = Trim(Chr(b(334)) & Chr(b(335)))
                                    Data_Fields(23) = Trim(Chr(b(336)) & Chr(b(337)))
                                    Data_Fields(24) = Trim(Chr(b(339)) & Chr(b(340)))
                                    Data_Fields(25) = Trim(Chr(b(341)) & Chr(b(342)))
                                    Data_Fields(26) = Trim(Chr(b(343)) & Chr(b(344)))
                                    Data_Fields(27) = Trim(Chr(b(346)) & Chr(b(347)))
                                    Data_Fields(28) = Trim(Chr(b(348)) & Chr(b(349)))
                                    Data_Fields(29) = Trim(Chr(b(350)) & Chr(b(351)))
                                    Data_Fields(30) = Trim(Chr(b(353)) & Chr(b(354)))
                                    Data_Fields(31) = Trim(Chr(b(355)) & Chr(b(356)))
                                    Data_Fields(32) = Trim(Chr(b(357)) & Chr(b(358)))
                                    ' Guest slots 33 to 47 follow the same pattern, from 496 to
                                    ' 529.
                                    Data_Fields(33) = Trim(Chr(b(496)) & Chr(b(497)))
                                    Data_Fields(34) = Trim(Chr(b(498)) & Chr(b(499)))
                                    Data_Fields(35) = Trim(Chr(b(500)) & Chr(b(501)))
                                    Data_Fields(36) = Trim(Chr(b(503)) & Chr(b(504)))
                                    Data_Fields(37) = Trim(Chr(b(505)) & Chr(b(506)))
                                    Data_Fields(38) = Trim(Chr(b(507)) & Chr(b(508)))
                                    Data_Fields(39) = Trim(Chr(b(510)) & Chr(b(511)))
                                    Data_Fields(40) = Trim(Chr(b(512)) & Chr(b(513)))
                                    Data_Fields(41) = Trim(Chr(b(514)) & Chr(b(515)))
                                    Data_Fields(42) = Trim(Chr(b(517)) & Chr(b(518)))
                                    Data_Fields(43) = Trim(Chr(b(519)) & Chr(b(520)))
                                    Data_Fields(44) = Trim(Chr(b(521)) & Chr(b(522)))
                                    Data_Fields(45) = Trim(Chr(b(524)) & Chr(b(525)))
                                    Data_Fields(46) = Trim(Chr(b(526)) & Chr(b(527)))
                                    Data_Fields(47) = Trim(Chr(b(528)) & Chr(b(529)))
                                    ' A single event is raised after every slot is set, so
                                    ' handlers never see a half-updated full record from this
                                    ' branch.
                                    RaiseEvent DataReady(Data_Fields)
                                End If
                            Catch ex As Exception
                                bError = True
                            End Try
                            ' Nothing follows the outer Select, so this early exit has the same
                            ' effect as falling through. The same holds for each later Exit Sub.
                            If bError Then
                                Exit Sub
                            End If
                        ' This layout needs at least 44 bytes, because it reads up to b(43).
                        Case "3133" 'available for clock 1 data (up to 5 characters)
                            Try
                                Dim sAvailableTwo As String = String.Empty
                                Dim sAvailableOne As String = String.Empty
                                sAvailableTwo = Chr(b(39)) & Chr(b(40)) & _
                                     Chr(b(41)) & Chr(b(42)) & Chr(b(43))
                                sAvailableTwo = sAvailableTwo.Trim
                                sAvailableTwo = CleanWeirdChrs(sAvailableTwo)
                                sAvailableOne = Chr(b(21)) & Chr(b(22)) & _
                                     Chr(b(23)) & Chr(b(24)) & Chr(b(25))
                                sAvailableOne = sAvailableOne.Trim
                                sAvailableOne = CleanWeirdChrs(sAvailableOne)
                                ' The text at 39 to 43 wins whenever anything is left after
                                ' trimming and cleaning. For example, if those five bytes are all
                                ' spaces, the clock comes from 21 to 25 instead.
                                If Not String.IsNullOrEmpty(sAvailableTwo) Then
                                    Data_Fields(0) = sAvailableTwo
                                Else
                                    Data_Fields(0) = sAvailableOne
                                End If
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' The code is recognized but changes nothing and raises no event.
                        Case "3837" 'Information Message-Full and Partial Team Fouls
                            'DO NOTHING
                            Try
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
                Case "32" 'Force Clock Count Procedure 
                    Select Case sEventId
                        ' Seven bytes, 21 to 27, are checked with the same possession rule as the
                        ' full record, and they are not cleaned. The frame needs at least 28
                        ' bytes.
                        Case "3039" 'Availiable Clock Data
                            Try
                                Dim sAvailable As String = ""
                                Dim i As Integer = 0
                                For i = 21 To 27
                                    sAvailable = sAvailable & Chr(b(i))
                                Next
                                sAvailable = sAvailable.Trim
                                If sAvailable.Contains(">") Then
                                    Data_Fields(10) = "0"
                                    Data_Fields(11) = "1"
                                ElseIf sAvailable.Contains("<") Then
                                    Data_Fields(10) = "1"
                                    Data_Fields(11) = "0"
                                Else
                                    Data_Fields(10) = "0"
                                    Data_Fields(11) = "0"
                                End If
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' Slot 48 is written but no DataReady is raised, so handlers see the new
                        ' shot clock only when a later packet raises the event. This layout needs
                        ' at least 30 bytes.
                        Case "3030"
                            Try
                                Data_Fields(48) = _
                                                   Chr(b(21)) & Chr(b(22)) & _
                                                    Chr(b(23)) & Chr(b(24)) & Chr(b(25)) & _
                                                    Chr(b(26)) & Chr(b(27)) & Chr(b(28)) & Chr(b(29))
                                Data_Fields(48) = Data_Fields(48).Trim
                                Data_Fields(48) = CleanWeirdChrs(Data_Fields(48))
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' Team fouls for slots 12 and 13 come from 35 to 38. The bonus marks at 21
                        ' to 22 and 28 to 29 use the same pair rule as the full record, so an
                        ' unmatched pair leaves slot 14 or 15 unchanged.
                        Case "3231"
                            Try
                                Data_Fields(12) = Chr(b(35)) & Chr(b(36))
                                Data_Fields(12) = Data_Fields(12).Trim
                                Data_Fields(12) = CleanWeirdChrs(Data_Fields(12))
                                Data_Fields(13) = Chr(b(37)) & Chr(b(38))
                                Data_Fields(13) = Data_Fields(13).Trim
                                Data_Fields(13) = CleanWeirdChrs(Data_Fields(13))
                                If b(21) = Asc("<") And b(22) = Asc(" ") Then
                                    Data_Fields(14) = "1"
                                ElseIf b(21) = Asc("<") And b(22) = Asc("<") Then
                                    Data_Fields(14) = "2"
                                ElseIf b(21) = Asc(" ") And b(22) = Asc(" ") Then
                                    Data_Fields(14) = "0"
                                End If
                                If b(28) = Asc(">") And b(29) = Asc(" ") Then
                                    Data_Fields(15) = "1"
                                ElseIf b(28) = Asc(">") And b(29) = Asc(">") Then
                                    Data_Fields(15) = "2"
                                ElseIf b(28) = Asc(" ") And b(29) = Asc(" ") Then
                                    Data_Fields(15) = "0"
                                End If
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
                ' Each event in this group updates one score, the period, or the timeout set, and
                ' raises DataReady.
                Case "31" 'Load Data Character Procedure
                    Select Case sEventId
                        Case "3037"
                            Try
                                ' Home score is three characters starting at 22, and guest score
                                ' (event 3131) uses the same positions. The frame needs at least
                                ' 25 bytes.
                                Data_Fields(2) = Chr(b(22)) & Chr(b(23)) & Chr(b(24))
                                Data_Fields(2) = Data_Fields(2).Trim
                                Data_Fields(2) = CleanWeirdChrs(Data_Fields(2))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3131"
                            Try
                                Data_Fields(3) = Chr(b(22)) & Chr(b(23)) & Chr(b(24))
                                Data_Fields(3) = Data_Fields(3).Trim
                                Data_Fields(3) = CleanWeirdChrs(Data_Fields(3))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3431"
                            Try
                                ' Period is two characters at 21 and 22.
                                Data_Fields(1) = Chr(b(21)) & Chr(b(22))
                                Data_Fields(1) = Data_Fields(1).Trim
                                Data_Fields(1) = CleanWeirdChrs(Data_Fields(1))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' Timeout slots 4 to 9 come from 21 to 24, 27 to 32 and 35 to 36. Bytes
                        ' 25, 26, 33 and 34 are not read. This layout needs at least 37 bytes.
                        Case "3135"
                            Try
                                Data_Fields(4) = Chr(b(21)) & Chr(b(22))
                                Data_Fields(4) = Data_Fields(4).Trim
                                Data_Fields(4) = CleanWeirdChrs(Data_Fields(4))
                                Data_Fields(5) = Chr(b(23)) & Chr(b(24))
                                Data_Fields(5) = Data_Fields(5).Trim
                                Data_Fields(5) = CleanWeirdChrs(Data_Fields(5))
                                Data_Fields(6) = Chr(b(27)) & Chr(b(28))
                                Data_Fields(6) = Data_Fields(6).Trim
                                Data_Fields(6) = CleanWeirdChrs(Data_Fields(6))
                                Data_Fields(7) = Chr(b(29)) & Chr(b(30))
                                Data_Fields(7) = Data_Fields(7).Trim
                                Data_Fields(7) = CleanWeirdChrs(Data_Fields(7))
                                Data_Fields(8) = Chr(b(31)) & Chr(b(32))
                                Data_Fields(8) = Data_Fields(8).Trim
                                Data_Fields(8) = CleanWeirdChrs(Data_Fields(8))
                                Data_Fields(9) = Chr(b(35)) & Chr(b(36))
                                Data_Fields(9) = Data_Fields(9).Trim
                                Data_Fields(9) = CleanWeirdChrs(Data_Fields(9))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
                Case "33" '  User-Defined Label
                    Select Case sEventId
                        ' This event carries home player groups. The long form covers all five
                        ' groups, and the short form covers only the first.
                        Case "3033"
                            Try
                                ' The long form reads up to b(55), so it needs at least 56 bytes.
                                ' A length of 54 or 55 matches neither branch but still raises
                                ' DataReady with nothing changed.
                                If b.Length > 55 Then 'Only 5 players
                                    ' The long form reads 22 to 55 in groups of six bytes,
                                    ' skipping bytes 28, 35, 42 and 49 between groups, and fills
                                    ' slots 18 to 32 in order.
                                    Data_Fields(18) = _
                                                  Trim(Chr(b(22)) & Chr(b(23)))
                                    Data_Fields(19) = _
                                                   Trim(Chr(b(24)) & Chr(b(25)))
                                    Data_Fields(20) = _
                                                  Trim(Chr(b(26)) & Chr(b(27)))
                                    Data_Fields(21) = _
                                                   Trim(Chr(b(29)) & Chr(b(30)))
                                    Data_Fields(22) = _
                                                  Trim(Chr(b(31)) & Chr(b(32)))
                                    Data_Fields(23) = _
                                                   Trim(Chr(b(33)) & Chr(b(34)))
                                    Data_Fields(24) = _
                                                  Trim(Chr(b(36)) & Chr(b(37)))
                                    Data_Fields(25) = _
                                                   Trim(Chr(b(38)) & Chr(b(39)))
                                    Data_Fields(26) = _
                                                  Trim(Chr(b(40)) & Chr(b(41)))
                                    Data_Fields(27) = _
                                                   Trim(Chr(b(43)) & Chr(b(44)))
                                    Data_Fields(28) = _
                                                  Trim(Chr(b(45)) & Chr(b(46)))
                                    Data_Fields(29) = _
                                                   Trim(Chr(b(47)) & Chr(b(48)))
                                    Data_Fields(30) = _
                                                  Trim(Chr(b(50)) & Chr(b(51)))
                                    Data_Fields(31) = _
                                                   Trim(Chr(b(52)) & Chr(b(53)))
                                    Data_Fields(32) = _
                                                  Trim(Chr(b(54)) & Chr(b(55)))
                                ElseIf b.Length < 54 Then
                                    ' The short form reads 22 to 27 into slots 18 to 20, so it
                                    ' needs at least 28 bytes.
                                    Data_Fields(18) = _
                                                  Trim(Chr(b(22)) & Chr(b(23)))
                                    Data_Fields(19) = _
                                                   Trim(Chr(b(24)) & Chr(b(25)))
                                    Data_Fields(20) = _
                                                  Trim(Chr(b(26)) & Chr(b(27)))
                                End If
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' Events 3130, 3137, 3234 and 3331 each carry one group at the same
                        ' positions, 22 to 27. They fill slots 21 to 23, 24 to 26, 27 to 29 and 30
                        ' to 32 respectively, and each raises DataReady. Each needs at least 28
                        ' bytes.
                        Case "3130" 'Available Information Field b
                            Try
                                Data_Fields(21) = _
                                   Trim(Chr(b(22)) & Chr(b(23)))

                                Data_Fields(22) = _
                                    Trim(Chr(b(24)) & Chr(b(25)))

                                Data_Fields(23) = _
                                   Trim(Chr(b(26)) & Chr(b(27)))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3137" 'User-Defined Label Field g
                            Try
                                Data_Fields(24) = Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(25) = Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(26) = Trim(Chr(b(26)) & Chr(b(27)))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3234" 'User-Defined Label Field h
                            Try
                                Data_Fields(27) = Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(28) = Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(29) = Trim(Chr(b(26)) & Chr(b(27)))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3331" 'User-Defined Label Field i
                            Try
                                Data_Fields(30) = Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(31) = Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(32) = Trim(Chr(b(26)) & Chr(b(27)))
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
                ' The guest counterparts of the home group events write slots 33 to 47. Only event
                ' 3734 raises DataReady.
                Case "34" 'Special Score Board Data Procedure
                    Select Case sEventId
                        ' Same length rules and byte layout as event 3033, applied to guest slots
                        ' 33 to 47. Lengths of 54 and 55 also raise DataReady here without
                        ' changing any slot.
                        Case "3734" '(available for full timeouts ~TO) 
                            Try
                                If b.Length > 55 Then
                                    Data_Fields(33) = _
                                             Trim(Chr(b(22)) & Chr(b(23)))
                                    Data_Fields(34) = _
                                               Trim(Chr(b(24)) & Chr(b(25)))
                                    Data_Fields(35) = _
                                            Trim(Chr(b(26)) & Chr(b(27)))
                                    Data_Fields(36) = _
                                             Trim(Chr(b(29)) & Chr(b(30)))
                                    Data_Fields(37) = _
                                               Trim(Chr(b(31)) & Chr(b(32)))
                                    Data_Fields(38) = _
                                            Trim(Chr(b(33)) & Chr(b(34)))
                                    Data_Fields(39) = _
                                             Trim(Chr(b(36)) & Chr(b(37)))
                                    Data_Fields(40) = _
                                               Trim(Chr(b(38)) & Chr(b(39)))
                                    Data_Fields(41) = _
                                            Trim(Chr(b(40)) & Chr(b(41)))
                                    Data_Fields(42) = _
                                             Trim(Chr(b(43)) & Chr(b(44)))
                                    Data_Fields(43) = _
                                            Trim(Chr(b(45)) & Chr(b(46)))
                                    Data_Fields(44) = _
                                            Trim(Chr(b(47)) & Chr(b(48)))
                                    Data_Fields(45) = _
                                               Trim(Chr(b(50)) & Chr(b(51)))
                                    Data_Fields(46) = _
                                             Trim(Chr(b(52)) & Chr(b(53)))
                                    Data_Fields(47) = _
                                             Trim(Chr(b(54)) & Chr(b(55)))
                                ElseIf b.Length < 54 Then
                                    Data_Fields(33) = _
                                             Trim(Chr(b(22)) & Chr(b(23)))
                                    Data_Fields(34) = _
                                               Trim(Chr(b(24)) & Chr(b(25)))
                                    Data_Fields(35) = _
                                            Trim(Chr(b(26)) & Chr(b(27)))
                                End If
                                RaiseEvent DataReady(Data_Fields)
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        ' Events 3831, 3838 and 3935 each write one three-slot guest group (36 to
                        ' 38, 39 to 41 and 42 to 44) from bytes 22 to 27. They raise no event, so
                        ' the values reach handlers only with a later DataReady.
                        Case "3831" '(available for full and partial timeouts ~FTO  
                            Try
                                Data_Fields(36) = _
                                    Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(37) = _
                                    Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(38) = _
                                   Trim(Chr(b(26)) & Chr(b(27)))
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3838" ' (available for full and partial timeouts ~PTO: 
                            Try
                                Data_Fields(39) = _
                                    Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(40) = _
                                   Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(41) = _
                                   Trim(Chr(b(26)) & Chr(b(27)))
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                        Case "3935" 'player group One, Two and 3
                            Try
                                Data_Fields(42) = _
                                         Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(43) = _
                                        Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(44) = _
                                          Trim(Chr(b(26)) & Chr(b(27)))
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
                Case "35" '  Start Up and Comfirm Procedure
                    Select Case sEventId
                        ' Fills the last guest group, slots 45 to 47, from bytes 22 to 27. Like
                        ' the other guest group events, it raises no event.
                        Case "3032" 'Configuration File Data (show victory and bonus codes) 
                            Try
                                Data_Fields(45) = _
                                          Trim(Chr(b(22)) & Chr(b(23)))
                                Data_Fields(46) = _
                                           Trim(Chr(b(24)) & Chr(b(25)))
                                Data_Fields(47) = _
                                          Trim(Chr(b(26)) & Chr(b(27)))
                            Catch ex As Exception
                                bError = True
                            End Try
                            If bError Then
                                Exit Sub
                            End If
                    End Select
            End Select 'END Select Case sProcId
        End If 'END If Not bError
    End Sub

    ''' <summary>
    ''' Maps clock text to a draw-speed flag. For example, "45.3" gives True, "12:34" gives False,
    ''' "00.0" gives False and "0.0" gives True.
    ''' </summary>
    Private Sub DetermineHighSpeedDrawingByClock(ByVal sClock As String)
        ' Nothing raises no event at all. Both callers pass text from CleanWeirdChrs, which never
        ' returns Nothing, so in practice they always get an event.
        If sClock Is Nothing Then
            Exit Sub
        Else
            ' Empty text, such as a clock whose characters were all removed by cleaning, gives
            ' False.
            If sClock.Trim = "" Then
                RaiseEvent ChangeDrawSpeed(False)
            Else
                If sClock.Contains(".") Then
                    ' Only this exact text counts as zero. A clock written another way with a '.',
                    ' such as "0.0", still gives True.
                    If sClock.Trim = "00.0" Then
                        RaiseEvent ChangeDrawSpeed(False)
                    Else
                        RaiseEvent ChangeDrawSpeed(True)
                    End If
                Else
                    RaiseEvent ChangeDrawSpeed(False)
                End If
            End If
        End If
    End Sub
#End Region
End Class
