''' <summary>
''' Feeds framed packets through clsConsole.PassByte and listens to DataReady and ChangeDrawSpeed,
''' as a caller does.
''' </summary>
Public Class clsConsoleTests
#Region "Variables"
    Private WithEvents myConsole As New clsConsole
    ''' <summary>
    ''' One line per event raised, in order: "DataReady" or "HighSpeed=True"/"HighSpeed=False".
    ''' </summary>
    Private myEvents As New List(Of String)
#End Region
#Region "Helpers"
    ''' <summary>
    ''' STX, 16 filler bytes, the 3 ID characters at 17-19, the text from byte 20 on, then ETX.
    ''' </summary>
    Private Function Frame(ByVal sId As String, ByVal sText As String) As String
        Return Chr(&H16) & Space(16) & sId & sText & Chr(&H17)
    End Function
    Private Sub Feed(ByVal sText As String)
        For Each x As Char In sText
            myConsole.PassByte(CByte(Asc(x)))
        Next
    End Sub
    ''' <summary>
    ''' Fields iFirst to iFirst + iCount - 1, joined with spaces.
    ''' </summary>
    Private Function Fields(ByVal iFirst As Integer, ByVal iCount As Integer) As String
        Return String.Join(" ", myConsole.Data_Fields, iFirst, iCount)
    End Function
    Private Sub myConsole_DataReady(ByVal Data_Fields() As String) Handles myConsole.DataReady
        myEvents.Add("DataReady")
    End Sub
    Private Sub myConsole_ChangeDrawSpeed(ByVal HighSpeed As Boolean) Handles myConsole.ChangeDrawSpeed
        myEvents.Add("HighSpeed=" & HighSpeed)
    End Sub
#End Region
#Region "Tests"
    <Fact>
    Public Sub Framing()
        ' An ETX before any STX, bytes outside packets, an unfinished packet and a short one.
        Feed(Chr(&H17) & "99" & Frame("107", "   45") & "   99" & Frame("111", "   38"))
        Feed(Chr(&H16) & Space(16) & "107   77" & Frame("107", "   12"))
        Feed(Chr(&H16) & "107" & Chr(&H17))
        Assert.Equal({"DataReady", "DataReady", "DataReady"}, myEvents)
        Assert.Equal("12 38", Fields(2, 2))
    End Sub
    <Fact>
    Public Sub GameClockAndDrawSpeed()
        Feed(Frame("000", " 45.3"))
        Assert.Equal({"HighSpeed=True", "DataReady"}, myEvents)
        Assert.Equal("45.3", myConsole.Data_Fields(0))
        Feed(Frame("000", " 12:34") & Frame("000", " 00.0"))
        Assert.Equal({"HighSpeed=True", "DataReady", "HighSpeed=False", "DataReady", "HighSpeed=False", "DataReady"}, myEvents)
        ' Event 3133: the clock at 39-43 wins, and the one at 21-25 is taken when 39-43 is blank.
        Feed(Frame("013", " 5:00" & Space(14) & " 0:45"))
        Assert.Equal("0:45", myConsole.Data_Fields(0))
        Feed(Frame("013", " 5:00" & Space(24)))
        Assert.Equal("5:00", myConsole.Data_Fields(0))
    End Sub
    <Fact>
    Public Sub FullGameRecord()
        ' sText starts at byte 20, so byte iPos is at Mid position iPos - 19.
        Dim sText As String = Space(510)
        Mid(sText, 21 - 19) = "12:00"
        Mid(sText, 68 - 19) = "RED HAWKS"
        Mid(sText, 88 - 19) = "LIONS"
        Mid(sText, 129 - 19) = " 45  38 3 1   4 2 0   2"
        Mid(sText, 162 - 19) = " 2"
        Mid(sText, 235 - 19) = "<"
        Mid(sText, 242 - 19) = "<<"
        Mid(sText, 325 - 19) = "23 212"
        Mid(sText, 524 - 19) = "45 127"
        Feed(Frame("000", sText.Substring(0, 179)))
        Assert.DoesNotContain("DataReady", myEvents)
        Feed(Frame("000", sText))
        Assert.Equal({"HighSpeed=False", "DataReady"}, myEvents)
        Assert.Equal("12:00 2 45 38 3 1 4 2 0 2 1 0 # # 2 0 REDHAWKS LIONS 23 2 12", Fields(0, 21))
        Assert.Equal("45 1 27", Fields(45, 3))
    End Sub
    <Fact>
    Public Sub LoadDataCharacters()
        Feed(Frame("107", "   12") & Frame("111", "    8") & Frame("141", " 4 "))
        Feed(Frame("115", "  3 199 4 2 099 2"))
        Assert.Equal(4, myEvents.Count)
        Assert.Equal("4 12 8 3 1 4 2 0 2", Fields(1, 9))
    End Sub
    <Fact>
    Public Sub PossessionFoulsAndShotClock()
        Feed(Frame("200", "  24      "))
        Assert.Empty(myEvents)
        Feed(Frame("209", "    >   ") & Frame("221", " <      >>      510"))
        Assert.Equal({"DataReady", "DataReady"}, myEvents)
        Assert.Equal("0 1 5 10 1 2", Fields(10, 6))
        Assert.Equal("24", myConsole.Data_Fields(48))
    End Sub
    <Fact>
    Public Sub Players()
        Dim sPlayers As String = "  04 1 8 05 2 6 10 0 4 11 3 2 12 410"
        Feed(Frame("303", sPlayers))
        Assert.Equal("04 1 8 05 2 6 10 0 4 11 3 2 12 4 10", Fields(18, 15))
        Feed(Frame("303", "  20 312"))
        Feed(Frame("310", "  21 1 1") & Frame("317", "  22 2 2") & Frame("324", "  23 3 3") & Frame("331", "  24 4 4"))
        Assert.Equal("20 3 12 21 1 1 22 2 2 23 3 3 24 4 4", Fields(18, 15))
        Feed(Frame("474", sPlayers))
        Assert.Equal("04 1 8 05 2 6 10 0 4 11 3 2 12 4 10", Fields(33, 15))
        Feed(Frame("481", "  31 1 1") & Frame("488", "  32 2 2") & Frame("495", "  33 3 3") & Frame("502", "  34 4 4"))
        Assert.Equal("04 1 8 31 1 1 32 2 2 33 3 3 34 4 4", Fields(33, 15))
        Assert.Equal(7, myEvents.Count)
    End Sub
    <Fact>
    Public Sub IgnoredInput()
        Feed(Frame("087", "   12") & Frame("999", "   12") & Frame(":00", "   12"))
        Assert.Empty(myEvents)
        Assert.Equal("##:## # #", Fields(0, 3))
    End Sub
#End Region
End Class
