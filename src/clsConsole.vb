''' <summary>
''' Decodes the console's byte stream one byte at a time. PassByte frames packets between STX and
''' ETX, ValidatePacket checks the checksum, and ParsePacket fills Data_Fields and raises DataReady,
''' DataEvent and ChangeDrawSpeed.
''' </summary>
Public Class clsConsole
    Private bLORDENOR_SpecialCase As Boolean = False
    ''' <summary>
    ''' This 26-byte array is replaced by a fresh 76-byte buffer on the first STX, so its initial
    ''' size is never used for a packet.
    ''' </summary>
    Private myBytes(25) As Byte
    Private bMensGame As Boolean = True
    Public Event DataReady(ByVal Data_Fields() As String)
    Public Event DataEvent(ByVal EventDescription As String)
    Public Event ChangeDrawSpeed(ByVal HighSpeed As Boolean)
    Private HighSpeedDrawing As Boolean = False
    ''' <summary>
    ''' Data bytes are stored only while the state is InPacket. After ETX the state is EndReached,
    ''' and bytes are ignored until the next STX.
    ''' </summary>
    Dim rs As ReadState = ReadState.Created
    'Private Class variables to track progress during
    'packet collection
    Private iNextBytePos As Integer = 255
    Const STX As Integer = 2 'Area begins, packet is about to start
    Const ETX As Integer = 13
    Enum SerialPortInfo
        _Baud = 9600
        _DataBits = 8
        _Parity = 0
        _StopBit = 1
        _FlowCntrl = 0
    End Enum
    Enum ReadState
        Created = 0
        StartFound = 1
        InPacket = 2
        EndReached = 3
    End Enum
    Public SerialBaudRate As Integer = SerialPortInfo._Baud
    Public mySerialPortInfo As SerialPortInfo
    Public ConsoleDescription As String = "DRARIFEN-05-27"
    ''' <summary>
    ''' The bracketed number in each label is the index of that field in Data_Fields. Both arrays
    ''' must keep the same length and order.
    ''' </summary>
    Public AvailableDataFields() As String = {"GameTime[0]", "Period[1]", "HomeScore[2]", "GuestScore[3]", _
                                              "HomeFullTOL[4]", "GuestFullTOL[5]", "HomeTeamFouls[6]", "GuestTeamFouls[7]", _
                                              "HomePossession[8]", "GuestPossession[9]", "PossessionText[10]", "HomeBonus[11]", _
                                              "GuestBonus[12]", "Home20sTOL[13]", "Guest20sTOL[14]", "ShotClock[15]", _
                                              "Home_FloorPos1_Player#[16]", "Home_FloorPos2_Player#[17]", "Home_FloorPos3_Player#[18]", _
                                              "Home_FloorPos4_Player#[19]", "Home_FloorPos5_Player#[20]", "Home_FloorPos6_Player#[21]", _
                                              "Home_FloorPos1_Fouls[22]", "Home_FloorPos2_Fouls[23]", "Home_FloorPos3_Fouls[24]", _
                                              "Home_FloorPos4_Fouls[25]", "Home_FloorPos5_Fouls[26]", "Home_FloorPos6_Fouls[27]", _
                                              "Home_FloorPos1_Points[28]", "Home_FloorPos2_Points[29]", "Home_FloorPos3_Points[30]", _
                                              "Home_FloorPos4_Points[31]", "Home_FloorPos5_Points[32]", "Home_FloorPos6_Points[33]", _
                                              "Guest_FloorPos1_Player#[34]", "Guest_FloorPos2_Player#[35]", "Guest_FloorPos3_Player#[36]", _
                                              "Guest_FloorPos4_Player#[37]", "Guest_FloorPos5_Player#[38]", "Guest_FloorPos6_Player#[39]", _
                                              "Guest_FloorPos1_Fouls[40]", "Guest_FloorPos2_Fouls[41]", "Guest_FloorPos3_Fouls[42]", _
                                              "Guest_FloorPos4_Fouls[43]", "Guest_FloorPos5_Fouls[44]", "Guest_FloorPos6_Fouls[45]", _
                                              "Guest_FloorPos1_Points[46]", "Guest_FloorPos2_Points[47]", "Guest_FloorPos3_Points[48]", _
                                              "Guest_FloorPos4_Points[49]", "Guest_FloorPos5_Points[50]", "Guest_FloorPos6_Points[51]", _
                                              "GameClockRunning[52]", "PeriodText[53]", "HomeTeamName[54]", "GuestTeamName[55]", _
                                              "GameHornStatus[56]", "ShotHornStatus[57]", "EndOfPeriod[58]"}
    ''' <summary>
    ''' "#" marks a field that no packet has filled yet. ProcessDataEvents treats "#" as "no
    ''' previous value" and raises no event for it. This is why the first packet after start-up
    ''' never fires horn, period, score or clock events.
    ''' </summary>
    Public Data_Fields() As String = {"#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#", "#", _
                                       "#", "#", "#"}
    ''' <summary>
    ''' These are the only strings ever passed to DataEvent.
    ''' </summary>
    Public AvailableDataEvents() As String = {"Home2Pointer_TALRENIXBasketball", "Guest2Pointer_TALRENIXBasketball", "Home3Pointer_TALRENIXBasketball", "Guest3Pointer_TALRENIXBasketball", "1stPeriodStarted_TALRENIXBasketball", _
                                              "2ndPeriodStarted_TALRENIXBasketball", "3rdPeriodStarted_TALRENIXBasketball", "4thPeriodStarted_TALRENIXBasketball", _
                                              "5thPeriodStarted_TALRENIXBasketball", "6thPeriodStarted_TALRENIXBasketball", "7thPeriodStarted_TALRENIXBasketball", _
                                              "8thPeriodStarted_TALRENIXBasketball", "9thPeriodStarted_TALRENIXBasketball", "GameClockStopped_TALRENIXBasketball", "GameClockStarted_TALRENIXBasketball", _
                                              "GameHornOn_TALRENIXBasketball", "ShotHornOn_TALRENIXBasketball", "EndOfPeriod_TALRENIXBasketball"}
    Public Sub New()
        ' Both arrays hold 59 entries (indexes 0 to 58). A mismatch would break the label-to-index
        ' mapping, so it is reported at construction.
        If Data_Fields.Length <> AvailableDataFields.Length Then
            MsgBox("TALRENIX Serial Data Error: Data Field Length does not equal available field length", MsgBoxStyle.Critical, "Length Mismatch")
            Exit Sub
        End If
    End Sub

    Private myINI As Boolean
    Public Property Initialized() As Boolean
        Get
            Return myINI
        End Get
        Set(ByVal value As Boolean)
            myINI = value
        End Set
    End Property
    ''' <summary>
    ''' STX (2) and ETX (13) are control bytes wherever they appear, so a data byte can never carry
    ''' either value. Every other byte is data.
    ''' </summary>
    Public Sub PassByte(ByVal bPass As Byte)
        'Receives byte by byte
        'New class receives a byte that it MUST use or lose 
        'It watches for all the "change of state flag" characters:
        'StartOfPacket and End of packet primarily
        'All other bytes must be considered DATA
        Select Case bPass
            ' A new STX always restarts framing, even in the middle of a packet. The ReDim gives a
            ' zero-filled 76-byte buffer, so no bytes from an earlier packet survive, and the only
            ' 13 in it will be this packet's ETX.
            Case STX
                'Wherever we are, a new packet is beginning
                'So first reset: no matter what we were doing, it
                'ends here
                '
                rs = ReadState.StartFound
                'Now Reinitialize (or initialize for first time App is run
                'the class level array that holds the incoming bytes...
                'i know ReDim is a dicey thing to use, but here i think it is
                'the best option.
                ReDim myBytes(75)
                myBytes(0) = bPass
                'Change the state to indicate we are no loger looking for the start of 
                'a packet, but that we are IN A PACKET
                rs = ReadState.InPacket
                'Now Make sure the next position is 1 as we have just shoved the first Data Byte
                iNextBytePos = 1

            ' iNextBytePos still holds its initial 255 until the first STX. An ETX that arrives
            ' before any STX is dropped.
            Case ETX
                'UH-OH, Not good if we get an END OF PACKET CHARACTER we DID NOT EXPECT
                'But what would one do then???
                '
                'If we get an ETX when the iNextByte position is at 255 then something is wrong...
                '
                If iNextBytePos = 255 Then
                    'Some kind of error condition this should NOT happen
                    Exit Sub
                Else
                    ' ETX is stored at the current position without advancing it. That index
                    ' becomes iETX in ValidatePacket, and the checksum is the byte just before it.
                    myBytes(iNextBytePos) = bPass
                End If
                'At this point we should have the complete packet in the element array
                'So we should probably now go check the CheckSum and
                'if the Packet is OK, pass it to the "parsing/extracting" routine
                rs = ReadState.EndReached
                ' The whole 76-byte buffer is passed on. ValidatePacket trims it at the last ETX.
                ValidatePacket(myBytes)

            Case Else
                'We got some other byte... Normally this should just be put in the array
                'And the iNextBytePos should be incremented...
                If rs = ReadState.InPacket And rs <> ReadState.EndReached Then
                    ' Data positions stop at 71. Further data bytes are discarded, and the ETX
                    ' then lands at index 71, which still fits in the 0 to 75 buffer.
                    If iNextBytePos = 71 Then
                        'do nothing
                    Else
                        myBytes(iNextBytePos) = bPass
                        iNextBytePos = iNextBytePos + 1
                    End If
                Else
                    'do nothing
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Trims the buffer to STX..ETX, recomputes the checksum and parses only on a match. Packets
    ''' that fail are dropped silently.
    ''' </summary>
    Private Sub ValidatePacket(ByVal b() As Byte)
        'We are passed an array, we have to:
        'Extract it all out to just BeforeCheckSum and NOT any other stuff
        'Calculate the Check Sum of what is before as we do that...
        'When we find the checksum of what is before, compare it to the Checksum found in the element
        Dim iETX As Integer
        If b(1) = 115 Then
        End If
        'At this time, there can be garbage following the packet,
        'So first step is to find the real end of our packet...
        'The Caller should have validated that STX is the packet 0 element
        'and that there is at least one ETX in the packet...
        iETX = Array.FindLastIndex(b, AddressOf ETXFound)
        'BTW, ETXFound is a function on the bottom of this class...
        'I take the ByVal b and strip out everything after the
        'FieldLast
        'Declaration on the left is clearer in what i expect/allow
        Dim bTempPkt(iETX) As Byte
        Dim iInd As Integer
        Dim bCheckSum As Byte

        ' With no ETX, FindLastIndex returns -1 and bTempPkt is empty. iETX must be at least 2 so
        ' that index 0 is STX and iETX - 1 holds a checksum byte.
        If iETX > 1 Then
            'First things first, let's clean up the packet so we can get the checksum above it
            For iInd = 0 To iETX
                bTempPkt(iInd) = b(iInd)
            Next
            'Now find the checksum from the stripped out part of the new packet
            bCheckSum = GetChecksum(bTempPkt)
            'And fianlly call for is ~if the packet is OK
            If bCheckSum = bTempPkt(iETX - 1) Then
                ' Reached only when the computed checksum equals the byte just before ETX.
                ParsePacket(bTempPkt)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any byte other than 13 falls through and returns the default False.
    ''' </summary>
    Private Function ETXFound(ByVal b As Byte) As Boolean
        'Only called by a Find Last...
        If b = ETX Then
            Return True 'i.e STOP
        End If
    End Function
    ''' <summary>
    ''' Sums every byte from STX up to, but not including, the checksum byte. It keeps the low 7
    ''' bits and adds 32 when the result is below 32. The result is therefore always 32 to 127.
    ''' </summary>
    Private Function GetChecksum(ByVal b() As Byte) As Byte
        'passed the proper length array (starts with STX ends with just before the ETX 13th byte before after Checksum byte
        'The bytes are added, then compared to an Upper Limit AND a Lower Limit
        'The "working byte" is stripped of the first bit (reduce all up values by 128 is what "they" say to do
        'And i think that means to "and" it with 127
        'And finally if a byte (just before ETX) is less than 32, then another 32 is added
        'It must contain a value representing MOST OF the 128 displayable ASCII value
        'values since they are all postive integers.
        Dim iSum As Integer
        Dim iInd As Integer
        Dim ByteValue As Integer 'It can temporily be 256

        'Sum the bytes, tricky part: Don't go all way to ETX
        For iInd = 0 To b.Length - 3 'This is the reason the packet is passed "PRE-STRIPPED" of stuff after ETX
            ' Length - 3 is the last byte before the checksum, because the array ends with the
            ' checksum and then ETX.
            iSum = iSum + b(iInd)
        Next

        ' Example: bytes 2, 116, 65 sum to 183. 183 And 127 = 55, which is kept. A sum of 130
        ' gives 2, which becomes 34.
        ByteValue = iSum And 127 'Should strip off the upper bit
        If ByteValue < 32 Then
            'We have to bump up the packet value
            ByteValue = ByteValue + 32
        End If
        Return CByte(ByteValue)
    End Function
    ''' <summary>
    ''' Decodes one checksum-valid packet by its type byte b(1): 't' timing, 's' player line,
    ''' 'h'/'H' home name, 'g'/'G' guest name. Any other type is ignored.
    ''' </summary>
    Private Sub ParsePacket(ByVal b() As Byte)
        'If the packet contains a vlaid combined array with the checksum, only then are these functions called
        'So the only thing that must be done in this routine is:
        'Take the data out of the array and put in the console object
        'AND
        'raise the SINGLE DATAREADY Event if ANY of the data fields have change (just like before)
        'no TURN ON with several data events
        'OR
        'Discover any of the NEW EVENTS and RAISE ALL DATA EVENTS for each unique DATA EVENT discovered
        Dim IterationCount As Integer
        Dim sResv(0) As String
        Dim i As Integer
        Dim bBitHolder As System.Collections.BitArray

        'The only real byte that might have different names in the print out would Probably be
        'the "class code' eg MensGame = "t", WomansGame = "u",
        'Anyway assuming the middle element could change names, the first thing is delete
        'any existing contents of the array element "class.ClassMiddleElementPacketByteValue
        ReDim sResv(Data_Fields.Length - 1)
        IterationCount = -255
        IterationCount = sResv.Length - 1

        If IterationCount <> -255 Then
            'It is filled with something else we have to delete it
            Dim ir As Integer
            ' Every slot starts as an empty string, so a field this packet does not fill compares
            ' as empty.
            For ir = 0 To IterationCount
                sResv(ir) = ""

            Next
        Else
            ' it is LEFT EMPTY so do nothing...

        End If
        'Next we just extract all the right data bytes and place them in the Data Byte Array
        Select Case b(1)
            ' The timing packet reads up to b(20), the flag byte, so it needs at least 21 bytes.
            ' Shorter packets are ignored.
            Case 116 'letter t -- This is the Timing Data packet
                'For this part we make sure we have enough bytes
                If b.Length < 21 Then
                    Exit Sub
                End If
                'First we strip out any char(58) to 32 (OK kind of dicey, but...)
                For i = 6 To 19
                    ' A zero byte anywhere in positions 6 to 19 drops the whole packet before any
                    ' field is stored.
                    If b(i) = 0 Then
                        Exit Sub
                    End If
                    ' A colon (58) stands for a blank digit and is shown as a space.
                    If b(i) = 58 Then
                        b(i) = 32
                    End If
                Next

                'Clock goes into elements 0 (and 52)
                FigureOutClock(b(2), b(3), b(4), b(5), sResv(0), sResv(52))
                ' High-speed drawing is wanted only while the clock shows tenths (a "." separator)
                ' and is running ("T").
                Dim bHoldFlag As Boolean = False
                If sResv(0).Contains(".") And sResv(52).ToUpper.StartsWith("T") Then 'is Timed Out AND Running
                    ' It implies we should be set to high speed drawing
                    ' if not do nothing
                    bHoldFlag = True
                Else
                    bHoldFlag = False
                    ' do nothing
                End If

                ' ChangeDrawSpeed is raised only when the mode flips, not on every packet.
                If bHoldFlag <> HighSpeedDrawing Then
                    HighSpeedDrawing = bHoldFlag
                    RaiseEvent ChangeDrawSpeed(HighSpeedDrawing)
                Else
                    'No change
                End If
                bHoldFlag = Nothing
                'Period goes into element 1
                sResv(1) = Chr(b(6))
                ' PeriodText is set only for the digits 1 to 9. Any other period character leaves
                ' element 53 empty.
                If sResv(1).Trim <> "" Then
                    If IsNumeric(sResv(1).Trim) Then
                        Select Case sResv(1).Trim
                            Case "1"
                                sResv(53) = "1st"
                            Case "2"
                                sResv(53) = "2nd"
                            Case "3"
                                sResv(53) = "3rd"
                            Case "4"
                                sResv(53) = "4th"
                            Case "5"
                                sResv(53) = "5th"
                            Case "6"
                                sResv(53) = "6th"
                            Case "7"
                                sResv(53) = "7th"
                            Case "8"
                                sResv(53) = "8th"
                            Case "9"
                                sResv(53) = "9th"
                            Case Else
                                'do nothing
                        End Select

                    Else
                        'Do nothing
                    End If
                Else
                    ' Do nothing
                End If
                ' A score is two character bytes. If either byte carries the high bit, a leading
                ' "1" is added for the hundreds. Example: b(7) = 178 ('2' + 128) and b(8) = '5'
                ' give "125".
                Dim bHomeExtraDigit As Boolean = False
                'HomeScore goes into element 2
                If b(7) = 58 Then
                    b(7) = 32
                End If
                ' Only values above 128 count as the hundreds flag.
                If b(7) > 128 Then
                    b(7) = b(7) - 128
                    bHomeExtraDigit = True
                End If
                If b(8) = 58 Then
                    b(8) = 32
                End If
                If b(8) > 128 Then
                    b(8) = b(8) - 128
                    bHomeExtraDigit = True
                End If



                If bHomeExtraDigit Then
                    sResv(2) = "1" & Chr(b(7)) & Chr(b(8))
                Else
                    sResv(2) = Chr(b(7)) & Chr(b(8))
                End If
                Dim bGuestExtraDigit As Boolean = False
                'Guest score goes in element 3
                If b(9) = 58 Then
                    b(9) = 32
                End If
                If b(9) > 128 Then
                    b(9) = b(9) - 128
                    bGuestExtraDigit = True
                End If

                If b(10) = 58 Then
                    b(10) = 32
                End If
                If b(10) > 128 Then
                    b(10) = b(10) - 128
                    bGuestExtraDigit = True
                End If

                If bGuestExtraDigit Then
                    sResv(3) = "1" & Chr(b(9)) & Chr(b(10))
                Else
                    sResv(3) = Chr(b(9)) & Chr(b(10))
                End If

                'Home TO Left element 4
                If b(11) = 58 Then
                    b(11) = 32
                End If
                ' A timeout byte above '9' is taken to carry the high bit, and removing 128 leaves
                ' the digit. Example: 179 becomes 51, which is '3'.
                If b(11) > 57 Then
                    b(11) = b(11) - 128
                End If
                sResv(4) = Chr(b(11))

                'Guest TO Left goes in element 5
                If b(12) = 58 Then
                    b(12) = 32
                End If
                If b(12) > 57 Then
                    b(12) = b(12) - 128
                End If
                sResv(5) = Chr(b(12))

                ' Home team fouls set GuestBonus (element 12), and guest fouls set HomeBonus
                ' (element 11). In the men's game, 7 to 9 fouls give bonus "1", and 10 or more
                ' (high bit plus digit, shown as "1" and the digit) give "2". Example: b(13) = 178
                ' gives fouls "12" and bonus "2".
                If bMensGame = True Then
                    'Home Team Fouls go in elementt 6
                    If b(13) = 58 Then
                        b(13) = 32
                    End If
                    Dim iNumb As Integer
                    If b(13) > 57 Then
                        If b(13) >= 128 Then
                            iNumb = b(13) - 128
                            sResv(6) = "1" & Chr(iNumb)
                        Else
                            sResv(6) = Chr(b(13))
                        End If
                        sResv(12) = "2"
                    ElseIf b(13) >= 55 And b(13) <= 57 Then
                        sResv(6) = Chr(b(13))
                        sResv(12) = "1"
                    Else
                        sResv(6) = Chr(b(13))
                        sResv(12) = "0"
                    End If

                    'Guest Team Fouls goes into element 7
                    If b(14) = 58 Then
                        b(14) = 32
                    End If
                    If b(14) > 57 Then
                        If b(14) >= 128 Then
                            iNumb = b(14) - 128
                            sResv(7) = "1" & Chr(iNumb)
                        Else
                            sResv(7) = Chr(b(14))
                        End If
                        sResv(11) = "2"
                    ElseIf b(14) >= 55 And b(14) <= 57 Then
                        sResv(7) = Chr(b(14))
                        sResv(11) = "1"
                    Else
                        sResv(7) = Chr(b(14))
                        sResv(11) = "0"
                    End If
                Else
                    'WOMENS
                    'Home Team Fouls go in elementt 6
                    If b(13) = 58 Then
                        b(13) = 32
                    End If
                    Dim iNumb As Integer
                    ' In the women's game, 5 or more fouls give bonus "2". Fewer give "0", and
                    ' there is no "1" level.
                    If b(13) >= 53 Then
                        If b(13) >= 128 Then
                            iNumb = b(13) - 128
                            sResv(6) = "1" & Chr(iNumb)
                        Else
                            sResv(6) = Chr(b(13))
                        End If
                        sResv(12) = "2"
                    Else
                        sResv(6) = Chr(b(13))
                        sResv(12) = "0"
                    End If

                    'Guest Team Fouls goes into element 7
                    If b(14) = 58 Then
                        b(14) = 32
                    End If
                    If b(14) >= 53 Then
                        If b(14) >= 128 Then
                            iNumb = b(14) - 128
                            sResv(7) = "1" & Chr(iNumb)
                        Else
                            sResv(7) = Chr(b(14))
                        End If
                        sResv(11) = "2"
                    Else
                        sResv(7) = Chr(b(14))
                        sResv(11) = "0"
                    End If
                End If


                'Home Possesion Goes into element 8
                'Guest Possession goes into element 9
                Dim sHomeTeamValues(3) As String
                ' From b(16), element 0 of the result becomes HomePossession and element 3 becomes
                ' Home20sTOL. Elements 1 and 2 are not used.
                sHomeTeamValues = ExtractTeamValues(b(16)) 'Possession value
                sResv(8) = sHomeTeamValues(0) 'this is the home possession value 1 = home  0 = guest
                sResv(13) = sHomeTeamValues(3)
                Dim sGuestTeamValues(3) As String
                ' From b(17), element 0 of the result becomes GuestPossession and element 3
                ' becomes Guest20sTOL.
                sGuestTeamValues = ExtractTeamValues(b(17))
                sResv(9) = sGuestTeamValues(0)
                sResv(14) = sGuestTeamValues(3)

                'This couls be a hack, but if the AskLORDENOR changes code aain, 
                'might just want to change this variable
                'Only if this variable is TRUE can we do the "thing" below otherwise,
                'the T.O. Values are OK
                If bLORDENOR_SpecialCase = True Then
                    'NEED sResv(4) - sResv(13)
                    'and sResv(5) - sResv(14)
                    If sResv(4) IsNot Nothing And sResv(13) IsNot Nothing Then
                        ' When bLORDENOR_SpecialCase is set, the full timeouts shown become full
                        ' minus 20-second timeouts. Example: "4" full and "1" twenty give "3".
                        If IsNumeric(sResv(4)) And IsNumeric(sResv(13)) Then 'needs to be numeric to do any math

                            Dim iFull As Integer = -1
                            Dim iTwenty As Integer = -1
                            Dim iDif As Integer = -1

                            Try
                                iFull = CInt(sResv(4))
                            Catch ex As Exception
                                iFull = -1
                            End Try

                            Try
                                iTwenty = CInt(sResv(13))
                            Catch ex As Exception
                                iTwenty = -1
                            End Try

                            ' The subtraction is applied only when full > 0, twenty >= 0 and full
                            ' >= twenty, so the result is never negative. Otherwise the full value
                            ' is left as received.
                            If iFull > 0 And iTwenty >= 0 Then
                                If iFull >= iTwenty Then 'only do it if the full is greater than the 20 ??? could this get to be less than 0
                                    Try
                                        iDif = iFull - iTwenty
                                    Catch ex As Exception
                                        iDif = -1
                                    End Try
                                End If
                            Else
                                'LEAVE alone
                            End If
                            If iDif >= 0 Then
                                sResv(4) = iDif.ToString
                            Else
                                'leave alone
                            End If
                        Else
                            'can't do a thing
                        End If
                    Else
                        'Can't do a thing
                    End If

                    If sResv(5) IsNot Nothing And sResv(14) IsNot Nothing Then
                        If IsNumeric(sResv(5)) And IsNumeric(sResv(14)) Then 'needs to be numeric to do any math

                            Dim iFull As Integer = -1
                            Dim iTwenty As Integer = -1
                            Dim iDif As Integer = -1

                            Try
                                iFull = CInt(sResv(5))
                            Catch ex As Exception
                                iFull = -1
                            End Try

                            Try
                                iTwenty = CInt(sResv(14))
                            Catch ex As Exception
                                iTwenty = -1
                            End Try

                            If iFull > 0 And iTwenty >= 0 Then
                                If iFull >= iTwenty Then 'only do it if the full is greater than the 20 ??? could this get to be less than 0
                                    Try
                                        iDif = iFull - iTwenty
                                    Catch ex As Exception
                                        iDif = -1
                                    End Try
                                End If
                            Else
                                'LEAVE alone
                            End If
                            If iDif >= 0 Then
                                sResv(5) = iDif.ToString
                            Else
                                'leave alone
                            End If
                        Else
                            'can't do a thing
                        End If
                    Else
                        'Can't do a thing
                    End If

                Else 'just leave everything alone
                    'No don't fiddle with it
                End If

                'If and when we know what posseion was (Team 1 or 2
                If sResv(8) = "1" Then 'Yes val of "1" is for home
                    sResv(10) = "HOME"
                Else
                    ' Anything other than "1", including the empty value given when b(16) is below
                    ' '0', is shown as GUEST.
                    sResv(10) = "GUEST"
                End If
                'shot clock -- goes into element 15
                If b(18) = 58 Then
                    b(18) = 32
                End If
                If b(19) = 58 Then
                    b(19) = 32
                End If
                ' The shot clock is two characters. A blank digit arrives as a colon and is shown
                ' as a space.
                sResv(15) = Chr(b(18)) & Chr(b(19))
                Dim bHoldFlags() As Byte = New Byte(1) {}
                bHoldFlags(0) = b(20)
                ' BitArray bit 0 is the lowest bit of b(20). Bit 0 is the game horn, bit 1 the
                ' shot horn and bit 2 end of period. Example: b(20) = 5 gives game horn ON, shot
                ' horn OFF and end of period ON.
                bBitHolder = New System.Collections.BitArray(bHoldFlags)

                'Game Horn Flag AT ?? element 56 ", "ShotHornStatus[57]", "EndOfPeriod[58]"
                If bBitHolder.Get(0) Then
                    sResv(56) = "ON"
                Else
                    sResv(56) = "OFF"
                End If

                If bBitHolder.Get(1) Then
                    sResv(57) = "ON"
                Else
                    sResv(57) = "OFF"
                End If
                If bBitHolder.Get(2) Then
                    sResv(58) = "ON"
                Else
                    sResv(58) = "OFF"
                End If

                ' Only elements 0 to 15, 52 and 56 to 58 decide whether this packet changed
                ' anything. The timing packet never fills the player, name or PeriodText slots.
                Dim bDataChanged As Boolean = False
                Dim icnt As Integer
                For icnt = 0 To 15
                    If sResv(icnt) <> Data_Fields(icnt) Then
                        bDataChanged = True
                        Exit For
                    End If
                Next


                'Compare the rest of the NEW ARRAY WITH THE OLD
                'IterationCount has the length of the array...
                'Both the array could be full of ASCII digits and punctuation, 
                'and or CHR(0) 
                If bDataChanged = False Then
                    If sResv(52) <> Data_Fields(52) Then bDataChanged = True
                End If
                'CLOCK
                '
                If bDataChanged = False Then
                    If sResv(56) <> Data_Fields(56) Then bDataChanged = True
                End If
                'GAME HORN
                If bDataChanged = False Then
                    If sResv(57) <> Data_Fields(57) Then bDataChanged = True
                End If
                'SHOT Horn
                If bDataChanged = False Then
                    If sResv(58) <> Data_Fields(58) Then bDataChanged = True
                End If
                'End of Period
                If bDataChanged = True Then
                    ' This must run before the copy below, because ProcessDataEvents compares the
                    ' old Data_Fields with the incoming values.
                    ProcessDataEvents(sResv)
                    ' Only the slots this packet fills are copied. Copying all of sResv would wipe
                    ' player stats and team names with empty strings.
                    For i = 0 To 15
                        Data_Fields(i) = sResv(i)
                    Next

                    'Needs not to change its value but always 
                    Data_Fields(52) = sResv(52)
                    ' PeriodText is copied although it is not compared, because it only changes
                    ' together with the period in element 1.
                    Data_Fields(53) = sResv(53)
                    Data_Fields(56) = sResv(56)
                    Data_Fields(57) = sResv(57)
                    Data_Fields(58) = sResv(58)
                    ' Handlers receive the class's own Data_Fields array, not a copy, and later
                    ' packets overwrite it in place.
                    RaiseEvent DataReady(Data_Fields)
                End If


            ' Layout: b(2) is 'H' (72) or 'G' (71), b(3) is the floor position digit, b(4..5) are
            ' two characters, b(6) is one digit and b(7..8) are two characters. The packet needs
            ' at least 9 bytes.
            Case 115 'letter "s" -- This is the CLR TO AND FOULS Data packet
                'For this part we make sure we have enough bytes
                Dim bDataChanged As Boolean = False
                If b.Length > 8 Then
                    If IsNumeric(Chr(b(3))) Then
                        Dim iFloorPosition As Integer
                        ' Position 0 ends the packet with nothing stored. For home, positions 1 to
                        ' 6 map to elements 16 to 21, 22 to 27 and 28 to 33. For guest they map to
                        ' 34 to 39, 40 to 45 and 46 to 51.
                        iFloorPosition = Val(Chr(b(3)))
                        Select Case iFloorPosition
                            Case 0
                                Exit Sub
                            Case 3
                                'Need this to get the input. We actually don't care
                                'about his fouls because we get that elsewhere
                        End Select
                        'THIS ASSUMES THE INCOMING DATA SENDS DATA ONLY FOR FOULS AND FOR TIMEOUTS XXXXXXXXXXX 
                        If b(4) = 58 Then
                            b(4) = 32
                        End If
                        If b(5) = 58 Then
                            b(5) = 32

                        End If

                        ' Unlike the timing packet, this one writes straight into Data_Fields
                        ' field by field and raises no DataEvent.
                        If b(2) = 72 Then
                            ' then it is a home team
                            ' full tol
                            sResv(15 + iFloorPosition) = Chr(b(4)) & Chr(b(5))
                            If Data_Fields(15 + iFloorPosition) <> sResv(15 + iFloorPosition) Then
                                Data_Fields(15 + iFloorPosition) = sResv(15 + iFloorPosition)
                                bDataChanged = True
                            End If
                        ElseIf b(2) = 71 Then
                            sResv(33 + iFloorPosition) = Chr(b(4)) & Chr(b(5))
                            If Data_Fields(33 + iFloorPosition) <> sResv(33 + iFloorPosition) Then
                                Data_Fields(33 + iFloorPosition) = sResv(33 + iFloorPosition)
                                bDataChanged = True
                            End If
                        End If

                        If b(6) = 58 Then
                            b(6) = 32
                        End If
                        ' Leaving here still raises DataReady when the value in b(4..5) changed.
                        If Not IsNumeric(Chr(b(6))) Then
                            If bDataChanged = True Then RaiseEvent DataReady(Data_Fields)
                            Exit Sub
                        End If

                        'HOME  -- 21 -26 and GUEST 39 - 44
                        If b(2) = 72 Then
                            sResv(21 + iFloorPosition) = Chr(b(6))
                            If Data_Fields(21 + iFloorPosition) <> sResv(21 + iFloorPosition) Then
                                Data_Fields(21 + iFloorPosition) = sResv(21 + iFloorPosition)
                                bDataChanged = True
                            End If
                        ElseIf b(2) = 71 Then
                            sResv(39 + iFloorPosition) = Chr(b(6))
                            If Data_Fields(39 + iFloorPosition) <> sResv(39 + iFloorPosition) Then
                                Data_Fields(39 + iFloorPosition) = sResv(39 + iFloorPosition)
                                bDataChanged = True
                            End If
                        End If
                        'Now get the team TO
                        ' 2 digits

                        'TEAM TO???
                        If b(7) = 58 Then
                            b(7) = 32
                        End If
                        If b(8) = 58 Then
                            b(8) = 32
                        End If

                        If b(2) = 72 Then
                            sResv(27 + iFloorPosition) = Chr(b(7)) & Chr(b(8))
                            If Data_Fields(27 + iFloorPosition) <> sResv(27 + iFloorPosition) Then
                                Data_Fields(27 + iFloorPosition) = sResv(27 + iFloorPosition)
                                bDataChanged = True
                            End If
                        ElseIf b(2) = 71 Then
                            sResv(45 + iFloorPosition) = Chr(b(7)) & Chr(b(8))
                            If Data_Fields(45 + iFloorPosition) <> sResv(45 + iFloorPosition) Then
                                Data_Fields(45 + iFloorPosition) = sResv(45 + iFloorPosition)
                                bDataChanged = True
                            End If
                        End If

                    End If
                    ' DataReady is raised once per packet, and only if at least one stored field
                    ' actually changed.
                    If bDataChanged = True Then
                        RaiseEvent DataReady(Data_Fields)
                    Else
                        'do nothing
                    End If
                End If

            ' A team name is every byte between the type byte and the checksum.
            Case 104, 72 'letter "h" -- 
                'home team name
                Dim sName As String = ""
                ' Example: STX, 'h', 'A', 'B', checksum, ETX has length 6, so i runs 2 to 3 and
                ' the name is "AB".
                For i = 2 To b.Length - 3
                    sName = sName & Chr(b(i))

                Next i
                Data_Fields(54) = sName
                ' Unlike the other packet types, DataReady is raised even when the name has not
                ' changed.
                RaiseEvent DataReady(Data_Fields)
            Case 103, 71 'letter "g"
                'guest team name
                Dim sName As String = ""
                For i = 2 To b.Length - 3
                    sName = sName & Chr(b(i))

                Next i
                Data_Fields(55) = sName
                RaiseEvent DataReady(Data_Fields)
        End Select
        sResv = Nothing
    End Sub
    ''' <summary>
    ''' Compares incoming values with the still-unchanged Data_Fields and raises a DataEvent for
    ''' each detected transition. Several events can come from one packet. An old value that is
    ''' empty or "#" never raises anything.
    ''' </summary>
    Private Sub ProcessDataEvents(ByVal sIncomingValues() As String)
        'By the time we get here all data is all still loaded into the sResv data
        'and is not yet LOADED into the classROOM value
        'If the Classroom value is not equal to the existing value
        'and the NEW VALUE goes to a VALUE we care about then an event can be 
        'called. 
        'Unlike pervious apps there is no need to compare with SOME KIND of 
        'existing value, just use the  DataArray.DataElement= sResv.DataElement
        'and compare
        'We'd NEVER want to say that since the last change was 100 for the score and now here is a 
        'change for 102 that we would call two separate 3 pointer events ANY PROGRAM
        'using this console MUST get/acquire/update the DataArray PERIODICALLY AND REGULARLY
        'so that all changes such as described above are seen and used. 


        'ONLY HOME 3 or GUEST 3 Pointer events obviously
        'Both may happen on a given packet.
        'So the event should be BLISTERING FAST as to allow seeing multiple 

        'Just keep checking for data changes and then raingin an event if just any ONE byte changes

        'Find the 2's, 3's for both home and guest
        '""Home2Pointer", "Guest2Pointer", "Home3Pointer", "Guest3Pointer'
        'Fairly simple

        'Home and guest SCORE data is located in elements 2 and 3
        'These are the only direcrtly values that contain anything related to score...
        ' "GameClockStopped", "GameClockStarted"}

        ' one of the well published 3 rules of code
        ' don't do a lot of extra work and if you can place the most probable exclusions first in line
        ' ....worry about the less likely things later...

        'Any change or started different from what you are in and you are doing something, then the 
        'most much more likely start is, one of the "whole starts".
        'Couple of EXCLUSION RULES first
        'One, if the current value we had has a #
        Select Case sIncomingValues(56).Trim.ToUpper
            ' A horn or end-of-period event fires only on a change from a stored "OFF" to an
            ' incoming "ON". ON to ON raises nothing, so a held horn is reported once.
            Case "ON"
                If Data_Fields(56).Contains("#") Then
                    'Do nothing, commonly console plugin to puter when powered up can
                    'send an "ON state in any field if the scoreboard was turned on after
                    'the video board and game clock is on.
                    'Otherwise if we go to ON, it it is a real turn on
                Else
                    'If what we came in with was also "ON" then nothing is shutting off
                    'and then even with the new info, back to "ON" so NO RAISING in EVENT
                    'The only interesting incoming information is when only NEW infomation
                    'Is changing something from ON to OFF
                    If Data_Fields(56).Trim.ToUpper = "ON" Then
                        'Do nothing
                    ElseIf Data_Fields(56).ToUpper = "OFF" And sIncomingValues(56).ToUpper = "ON" Then
                        'then we know it is a new ON so just RAISE TE EVENT
                        'Otherwise there is not a lot of value in ever getting
                        'a "Game HORN is off message
                        If Data_Fields(56).Trim.ToUpper = "" Then
                            Exit Select
                        Else
                            If Data_Fields(56).Trim.ToUpper.Contains("#") Then
                                Exit Select
                            Else
                                RaiseEvent DataEvent("GameHornOn_TALRENIXBasketball")
                            End If
                        End If
                    Else
                        'Do nothing
                    End If

                End If
            Case "OFF"
                'Do nothing
                'since it is a TURN OFF FULL ON, THIS IS GOING to be an if not "on" then NOTHING
                'to this case
        End Select


        Select Case sIncomingValues(57).Trim.ToUpper   '"#"
            Case "ON"
                If Data_Fields(57).Contains("#") Then
                    'Do nothing, commonly console plugin to puter when powered up can
                    'send an "ON state in any field if the scoreboard was turned on after
                    'the video board and game clock is on.
                    'Otherwise if we go to ON, it it is a real turn on
                Else
                    'If what we came in with was also "ON" then nothing is shutting off
                    'and then even with the new info, back to "ON" so NO RAISING in EVENT
                    'The only interesting incoming information is when only NEW infomation
                    'Is changing something from ON to OFF
                    If Data_Fields(57).Trim.ToUpper = "ON" Then
                        'Do nothing
                    ElseIf Data_Fields(57).ToUpper = "OFF" And sIncomingValues(57).ToUpper = "ON" Then
                        'then we know it is a new ON so just RAISE TE EVENT
                        'Otherwise there is not a lot of value in ever getting
                        'a "Game HORN is off message
                        If Data_Fields(57).Trim.ToUpper = "" Then
                            Exit Select
                        Else
                            If Data_Fields(57).Trim.ToUpper.Contains("#") Then
                                Exit Select
                            Else
                                RaiseEvent DataEvent("ShotHornOn_TALRENIXBasketball")
                            End If
                        End If
                    Else
                        'Do nothing
                    End If

                End If
            Case "OFF"
                'Do nothing
                'since it is a TURN OFF FULL ON, THIS IS GOING to be an if not "on" then NOTHING
                'to this case
        End Select
        Select Case sIncomingValues(58).Trim.ToUpper
            Case "ON"
                If Data_Fields(58).Contains("#") Then
                    'Do nothing, commonly console plugin to puter when powered up can
                    'send an "ON state in any field if the scoreboard was turned on after
                    'the video board and game clock is on.
                    'Otherwise if we go to ON, it it is a real turn on
                Else
                    'If what we came in with was also "ON" then nothing is shutting off
                    'and then even with the new info, back to "ON" so NO RAISING in EVENT
                    'The only interesting incoming information is when only NEW infomation
                    'Is changing something from ON to OFF
                    If Data_Fields(58).Trim.ToUpper = "ON" Then
                        'Do nothing
                    ElseIf Data_Fields(58).ToUpper = "OFF" And sIncomingValues(58).ToUpper = "ON" Then
                        'then we know it is a new ON so just RAISE TE EVENT
                        'Otherwise there is not a lot of value in ever getting
                        'a "Game HORN is off message
                        If Data_Fields(58).Trim.ToUpper = "" Then
                            Exit Select
                        Else
                            If Data_Fields(58).Trim.ToUpper.Contains("#") Then
                                Exit Select
                            Else
                                RaiseEvent DataEvent("EndOfPeriod_TALRENIXBasketball")
                            End If
                        End If
                    Else
                        'Do nothing
                    End If

                End If
            Case "OFF"
                'Do nothing
                'since it is a TURN OFF FULL ON, THIS IS GOING to be an if not "on" then NOTHING
                'to this case
        End Select

        'Start with just the Period NEW EVENTS
        'So if the value at the start was a # AND the new value is a NOT A #, and a valid period value
        If Data_Fields(1).Trim.ToUpper = sIncomingValues(1).Trim.ToUpper Then
            'nothing to do the value hasn't changed, so no event, there are no period change events
        ElseIf Data_Fields(1).Trim.ToUpper = "" Then
            'Do nothing
        ElseIf Data_Fields(1).Trim.ToUpper.Contains("#") Then
            'Do nothing
        ElseIf sIncomingValues(1).Trim.ToUpper = "" Then
            'Do nothing
        Else
            'If you have gotten past all the nothing else cases, AND there is a digit
            Select Case sIncomingValues(1).Trim 'Whatever it is one of these numbers
                'Only needs to go to nine because Mens and Womens stop there
                Case "1" '
                    ' Reached only when the period changes from a known, non-empty value to a new
                    ' one. Only the digits 1 to 9 raise an event.
                    RaiseEvent DataEvent("1stPeriodStarted_TALRENIXBasketball")
                Case "2"
                    RaiseEvent DataEvent("2ndPeriodStarted_TALRENIXBasketball")
                Case "3"
                    RaiseEvent DataEvent("3rdPeriodStarted_TALRENIXBasketball")
                Case "4"
                    RaiseEvent DataEvent("4thPeriodStarted_TALRENIXBasketball")
                Case "5"
                    RaiseEvent DataEvent("5thPeriodStarted_TALRENIXBasketball")
                Case "6"
                    RaiseEvent DataEvent("6thPeriodStarted_TALRENIXBasketball")
                Case "7"
                    RaiseEvent DataEvent("7thPeriodStarted_TALRENIXBasketball")
                Case "8"
                    RaiseEvent DataEvent("8thPeriodStarted_TALRENIXBasketball")
                Case "9"
                    RaiseEvent DataEvent("9thPeriodStarted_TALRENIXBasketball")
                Case Else
                    'Raise nothing
            End Select
        End If



        'Assume Home
        If Data_Fields(2).Trim.ToUpper = sIncomingValues(2).Trim.ToUpper Then
            'nothing to do the value hasn't changed, so no event
            'There are no score change events. 
            'yes no not rasie no event, but one could update the database AND
            'raise the data ready here for just a home change.
            'But nothing here
            'HomeScore[2]", "GuestScore[3]"
        ElseIf Data_Fields(2).Trim.ToUpper = "" Then
            'Do nothing
        ElseIf Data_Fields(2).Trim.ToUpper.Contains("#") Then
            'Do nothing
        ElseIf sIncomingValues(2).Trim.ToUpper = "" Then
            'Do nothing
        Else
            'Now we can safely get the NEW score
            Try
                ' Both scores must convert to integers. A value that does not convert is caught
                ' and no event is raised.
                Dim iOld As Integer
                Dim iNew As Integer
                iOld = CInt(Data_Fields(2).Trim.ToUpper) 'This is the existing score (in the classroom loaded yet)
                iNew = CInt(sIncomingValues(2).Trim.ToUpper) 'This is the new score value coming in on Resv. 
                'the value that CLASS ROOM will take soon
                'if something happens, a change in score is allowed in any one event
                'So when the change happens -- So if iNew > iOld then something happend
                If iNew > iOld Then
                    Dim iDif As Integer
                    iDif = iNew - iOld
                    ' Only a rise of exactly 2 or 3 raises an event. Example: 98 to 101 raises
                    ' Home3Pointer. A rise of 1, a larger jump or a decrease raises nothing.
                    If iDif = 3 Then
                        RaiseEvent DataEvent("Home3Pointer_TALRENIXBasketball")
                    ElseIf iDif = 2 Then
                        RaiseEvent DataEvent("Home2Pointer_TALRENIXBasketball")
                    Else
                        'nithing to do, nobody likes 1 pointers
                        '++ and face it....the next event would figure that data, anybody
                        'who you need/want to raise an event for that, you just raise it
                        'and don't keep all two carry on conditions so your code gets smaller
                        'and easier to maintain and more readable. 
                    End If
                ElseIf iNew < iOld Then
                    'then nothing, 1) probably has a CLR TO 
                    '2) More importantly, one has that data from the Values Collection

                    'If the console ever puts out a DECREASE in score,
                    'one should go and find the "fock" OUT WHY ASAP
                    'not worry about codeing expdiency in scripting soft ware
                    'unless you are doing error logging it does not belong here ever
                Else
                    'Nothing to do nothing to log because the YOUR SCORE is NOT CHANGING
                End If
            Catch ex As Exception
                'ho, there is a problem with somehow a non-numneric value ending up
                'in the data collection data value that SHOULD be numeric
            End Try
        End If

        ' Guest is also needed
        If Data_Fields(3).Trim.ToUpper = sIncomingValues(3).Trim.ToUpper Then
            'nothing to do the value hasn't changed, so no event
            'There are no score change events. 
            '
            'GuestScore[3]"
        ElseIf Data_Fields(3).Trim.ToUpper = "" Then
            'Do nothing
        ElseIf Data_Fields(3).Trim.ToUpper.Contains("#") Then
            'Do nothing
        ElseIf sIncomingValues(3).Trim.ToUpper = "" Then
            'Do nothing
        Else
            'Now we can safely get the NEW score
            Try
                Dim iOld As Integer = CInt(Data_Fields(3).Trim.ToUpper) 'This is the existing score (in the classroom loaded yet)
                Dim iNew As Integer = CInt(sIncomingValues(3).Trim.ToUpper)
                'This is the new score value coming in on Resv. 
                'the value that CLASS ROOM will take soon
                'if something happens, a change in score is allowed in any one event
                'So when the change happens -- So if iNew > iOld then something happend
                If iNew > iOld Then
                    Dim iDif As Integer
                    iDif = iNew - iOld
                    If iDif = 3 Then
                        RaiseEvent DataEvent("Guest3Pointer_TALRENIXBasketball")
                    ElseIf iDif = 2 Then
                        RaiseEvent DataEvent("Guest2Pointer_TALRENIXBasketball")
                    Else
                        'nithing to do, nobody likes 1 pointers
                        '++ and face it....the next event would figure that data, anybody
                        'who you need/want to raise an event for that, you just raise it
                        'and don't keep all two carry on conditions so your code gets smaller
                        'and easier to maintain and more readable. 
                    End If
                ElseIf iNew < iOld Then
                    'then nothing, 1) probably has a CLR TO 
                    '2) More importantly, one has that data from the Values Collection

                    'If the console ever puts out a DECREASE in score,
                    'one should go and find the "fock" OUT WHY ASAP
                    'not worry about codeing expdiency in scripting soft ware
                    'unless you are doing error logging it does not belong here ever
                Else
                    'Nothing to do nothing to log because the YOUR SCORE is NOT CHANGING
                End If
            Catch ex As Exception
                'ho, there is a problem with somehow a non-numneric value ending up
                'in the data collection data value that SHOULD be numeric
            End Try
        End If


        'Clock events
        If Data_Fields(52).Trim.ToUpper = sIncomingValues(52).Trim.ToUpper Then
            'nothing to do the value hasn't changed, so no event
            ' "GameClockStopped", "GameClockStarted"}
        Else
            ' Clock events need a known old running state. The first value after "#" or an empty
            ' one raises nothing.
            If Data_Fields(52).Trim.ToUpper = "" Then
                'Do nothing
            ElseIf Data_Fields(52).Trim.ToUpper.Contains("#") Then
                'Do nothing
            ElseIf sIncomingValues(52).Trim.ToUpper = "" Then
                'Do nothing
            Else

                'Borrowed code to allow the one character code to be mapped
                'to EITHER an Up or Down version
                Select Case sIncomingValues(52).Trim.ToUpper
                    ' "T" and "F" come from FigureOutClock: "T" means the running flag was clear,
                    ' "F" means it was set.
                    Case "T"
                        RaiseEvent DataEvent("GameClockStarted_TALRENIXBasketball")
                    Case "F"
                        RaiseEvent DataEvent("GameClockStopped_TALRENIXBasketball")
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns four strings. Element 0 is "1" when bit 0 is set, element 1 is "GUEST" or "HOME"
    ''' from the same bit, element 2 is bit 1 as "1" or "0", and element 3 is bits 2 and 3 as "0" to
    ''' "3".
    ''' </summary>
    Private Function ExtractTeamValues(ByVal b As Byte) As String()
        Dim sReturnVals(3) As String

        sReturnVals(0) = "" 'This is possession 
        'value and home has it with a value of "1"
        sReturnVals(1) = "" 'possesion or bonus "HOME" or "GUEST"
        sReturnVals(2) = "" 'Personal Fouls 
        sReturnVals(3) = "" '"0"=none, "1"= bonus, "2"=double, "3"=trouble

        'bytes should be passed 111c0000 to 100c001
        'But they can not be as ASCII Displayable characters
        'A Byte has 8 bits
        'The top bit is to change the ASCII value for Take display
        ' c0000 means first two bits are 1 and 1
        'these mean possession for Guest. 
        'Home is possession 
        '00 c000 and bonus home with 1 bonus and 2 no bonus Guest

        Dim bitarray As System.Collections.BitArray
        Dim barray(1) As Byte

        ' A byte below '0' (48) leaves all four results as empty strings.
        If b < 48 Then 'Est no good it is NOT around here
            'Do Nothing
        Else
            b = b - 48
            'Should get the absolute last two digits except
            barray(0) = b
            ' Example: b = '5' (53), minus 48 is 5 (binary 0101). That gives element 0 "1",
            ' element 2 "0" and element 3 "1".
            bitarray = New System.Collections.BitArray(barray)

            If bitarray.Get(0) Then
                sReturnVals(0) = "1"
                sReturnVals(1) = "GUEST"
            Else
                sReturnVals(0) = ""
                sReturnVals(1) = "HOME"
            End If
            If bitarray.Get(1) Then
                'FOULS//////
                sReturnVals(2) = "1"
            Else

                sReturnVals(2) = "0"
            End If

            If Not bitarray.Get(2) And Not bitarray.Get(3) Then
                'Team is NOT in possession
                sReturnVals(3) = "0"
            ElseIf bitarray.Get(2) And Not bitarray.Get(3) Then
                sReturnVals(3) = "1"
            ElseIf Not bitarray.Get(2) And bitarray.Get(3) Then
                sReturnVals(3) = "2"
            ElseIf bitarray.Get(2) And bitarray.Get(3) Then
                sReturnVals(3) = "3"
            End If


        End If
        Return sReturnVals

    End Function
    ''' <summary>
    ''' Builds the clock text from four character bytes and reports the running flag through the
    ''' ByRef arguments. Example: '1', '2' + 128, '3', '4' give "12:34" with running "T". Example:
    ''' ':' + 128, '5', '7', ':' give "5.7" with running "F".
    ''' </summary>
    Private Function FigureOutClock(ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte, ByVal b4 As Byte, ByRef sClockText As String, ByRef sClockRunningText As String) As String
        'Clock is formed by using the high order bit for the byte as a way 
        'to set into the console either a '.' or a ':' between the seconds
        'and tenth's of seconds. If the bit is set, then it is to change the 
        'When the bit is 
        'This signals that ONLY FOR THE SECOND DIGIT, the display should be a '.'
        'instead of a ':'
        Dim sReturn As String
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim s3 As String = ""
        Dim s4 As String = ""

        sClockText = ""
        sClockRunningText = ""


        ' The high bit of the first byte is the stopped flag. Only values above 128 count as set.
        If b1 > 128 Then 'this is for the clock running
            sClockRunningText = "F"
            b1 = b1 - 128
        Else
            sClockRunningText = "T"
        End If
        If b1 = 58 Then
            s1 = ""
        Else
            s1 = Chr(b1)
        End If
        ' The high bit of the second byte selects ":" as the separator. Without it the separator
        ' is ".", which ParsePacket reads as a tenths display.
        If b2 > 128 Then
            b2 = b2 - 128
            s2 = Chr(b2) & ":"
        Else
            s2 = Chr(b2) & "."
        End If
        ' The high bit of the third byte is removed and has no other effect.
        If b3 > 128 Then
            b3 = b3 - 128
            s3 = Chr(b3)
        Else
            s3 = Chr(b3)
        End If

        If b4 > 128 Then
            b4 = b4 - 128
        End If
        ' A colon in the first or last position means no digit, so it adds nothing to the text.
        If b4 = 58 Then
            s4 = ""
        Else
            s4 = Chr(b4)
        End If
        sClockText = s1 & s2 & s3 & s4
        ' The callers use only the ByRef results, not this return value.
        Return sReturn

    End Function

End Class
