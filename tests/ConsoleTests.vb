''' <summary>
''' Hands bytes to clsConsole through PassByte, as a host does, and reads Data_Fields and the events.
''' </summary>
Public Class ConsoleTests
    Private ReadOnly Board As New ScoreboardConsole.clsConsole
    Private ReadOnly Ready As New List(Of String())
    Private ReadOnly Events As New List(Of String)
    Private ReadOnly Speeds As New List(Of Boolean)

    Public Sub New()
        AddHandler Board.DataReady, Sub(f) Ready.Add(CType(f.Clone(), String()))
        AddHandler Board.DataEvent, Sub(e) Events.Add(e)
        AddHandler Board.ChangeDrawSpeed, Sub(s) Speeds.Add(s)
    End Sub

    ' STX, the type and data characters, the checksum and ETX.
    Private Shared Function Packet(ByVal body As String) As Byte()
        Dim p As New List(Of Byte) From {2}
        p.AddRange(body.Select(Function(c) CByte(AscW(c))))
        ' The checksum is the sum of the STX byte and every body byte, cut to 7 bits and raised by
        ' 32 when below 32. For "hAB": 2+104+65+66=237, and 237 And 127 gives 109.
        Dim sum As Integer = p.Sum(Function(x) CInt(x)) And 127
        p.Add(CByte(If(sum < 32, sum + 32, sum)))
        ' Byte 13 ends each packet built here.
        p.Add(13)
        Return p.ToArray()
    End Function

    Private Sub Send(ByVal ParamArray bytes() As Byte)
        For Each b As Byte In bytes
            Board.PassByte(b)
        Next
    End Sub

    ' Clock, period, home and guest score, full timeouts, team fouls, spare byte, home and guest
    ' possession bytes, shot clock and the horn flags ("0" plus bits 0 to 2).
    Private Shared Function Timing(ByVal clock As String, ByVal period As String, ByVal home As String,
                                   ByVal guest As String, ByVal flags As String,
                                   Optional ByVal middle As String = "3281:5824") As Byte()
        Return Packet("t" & clock & period & home & guest & middle & flags)
    End Function

    <Fact>
    Public Sub Framing()
        ' A lone end byte, a start with no end, and a packet whose checksum byte (index 4) is off
        ' by one come first. Only the final "hAB" packet is expected to raise DataReady.
        Send(13)
        Send(2, AscW("h"), AscW("X"))
        Dim wrong = Packet("gZZ")
        wrong(4) += 1
        Send(wrong)
        Send(Packet("hAB"))
        Assert.Single(Ready)
        Assert.Equal("AB", Board.Data_Fields(54))
        ' The guest name field keeps "#", the value every field holds before any packet fills it.
        Assert.Equal("#", Board.Data_Fields(55))
    End Sub

    <Fact>
    Public Sub TimingPacketFillsFields()
        ' Bit 7 is set on some digits. The test expects "1" plus Chr(178) plus "34" to read as
        ' "12:34", and the flags "5" to give ON, OFF, ON.
        Dim p = Timing("1" & Chr(50 + 128) & "34", "2", Chr(50 + 128) & "5", "47", "5",
                       "3" & Chr(50 + 128) & "8" & Chr(49 + 128) & ":5824")
        Send(p)
        ' Sending the same packet a second time is expected to raise no second DataReady.
        Send(p)
        Assert.Single(Ready)
        Dim f = Ready(0)
        Assert.Equal({"12:34", "2", "125", "47", "3", "2", "8", "11", "1", "", "HOME", "2", "1", "1", "2", "24"}, f.Take(16))
        Assert.Equal({"T", "2nd"}, f.Skip(52).Take(2))
        Assert.Equal({"ON", "OFF", "ON"}, f.Skip(56))
    End Sub

    <Fact>
    Public Sub GameEvents()
        ' With bit 7 on the first clock digit, the first packet sets the baseline and is expected
        ' to raise no event.
        Send(Timing(Chr(49 + 128) & Chr(48 + 128) & "00", "1", "10", "20", "0"))
        Assert.Empty(Events)
        Send(Timing("1" & Chr(48 + 128) & "00", "2", "13", "22", "7"))
        Assert.Equal({"GameHornOn", "ShotHornOn", "EndOfPeriod", "2ndPeriodStarted", "Home3Pointer",
                      "Guest2Pointer", "GameClockStarted"}.Select(Function(e) e & "_TALRENIXBasketball"), Events)
        Events.Clear()
        Send(Timing(Chr(49 + 128) & Chr(48 + 128) & "00", "2", "13", "22", "7"))
        Assert.Equal({"GameClockStopped_TALRENIXBasketball"}, Events)
    End Sub

    <Fact>
    Public Sub ChangeDrawSpeedOnTenths()
        Send(Timing("573:", "1", "10", "20", "0"))
        Send(Timing("572:", "1", "10", "20", "0"))
        Send(Timing(Chr(53 + 128) & "72:", "1", "10", "20", "0"))
        ' Across the three packets, ChangeDrawSpeed is expected to fire exactly twice, True and
        ' then False.
        Assert.Equal({True, False}, Speeds)
    End Sub

    <Fact>
    Public Sub PlayerLinesFillTheirElements()
        Send(Packet("sH223415"))
        Send(Packet("sG607212"))
        ' This second line for home player 2 is expected to change only the number. The fouls and
        ' points from the first line stay.
        Send(Packet("sH245:99"))
        Assert.Equal(3, Ready.Count)
        Dim f = Board.Data_Fields
        Assert.Equal({"45", "4", "15"}, {f(17), f(23), f(29)})
        Assert.Equal({"07", "2", "12"}, {f(39), f(45), f(51)})
    End Sub

    <Fact>
    Public Sub TeamNames()
        Send(Packet("hEAGLES"))
        Send(Packet("gHAWKS"))
        Assert.Equal({"EAGLES", "HAWKS"}, Board.Data_Fields.Skip(54).Take(2))
    End Sub

    <Fact>
    Public Sub IgnoredPackets()
        ' A short timing packet, a score holding Chr(0) and a player line for slot 0 are each
        ' expected to leave every field and DataReady untouched.
        Send(Packet("t1" & Chr(48 + 128) & "001"))
        Send(Timing("1" & Chr(48 + 128) & "00", "1", "1" & Chr(0), "20", "0"))
        Send(Packet("sH023415"))
        Assert.All(Board.Data_Fields, Sub(f) Assert.Equal("#", f))
        Assert.Empty(Ready)
    End Sub
End Class
