' Drives ArbWav's own Form1 with the driver stand-in: types an address, clicks its buttons and
' reads its list box, the block that Run downloaded and the stand-in's output lines.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each Fact, so every test gets its own form and
    ''' its own capture buffer.
    ''' </summary>
    Private ReadOnly Form As New ArbWav.Form1()
    Private ReadOnly Output As New StringWriter()
    ''' <summary>
    ''' The original writer is kept so that Dispose can put it back after the constructor redirects
    ''' the console.
    ''' </summary>
    Private ReadOnly ConsoleOut As TextWriter = Console.Out

    Public Sub New()
        ' The console is redirected before Show, so anything the form writes lands in Output.
        Console.SetOut(Output)
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(ConsoleOut)
        Form.Dispose()
    End Sub

    Private Function Find(name As String) As Control
        ' Child containers are searched too, and the first match is taken; a name with no match
        ' throws instead of returning Nothing.
        Return Form.Controls.Find(name, True)(0)
    End Function

    Private Sub Click(name As String)
        CType(Find(name), Button).PerformClick()
    End Sub

    Private ReadOnly Property Lines As String()
        Get
            Return CType(Find("listDisp"), ListBox).Items.Cast(Of String)().ToArray()
        End Get
    End Property

    <Fact>
    Public Sub ConnectShowsTheIdAndDisconnectGoesBack()
        Click("bttnConnect")
        ' Connect uses the address already in txtAddr.
        Assert.Equal({"Vendor 0x0957Model 0x1618 (TW46505507)1.0 (simulated)"}, Lines)
        Assert.Equal("Disconnect", Find("bttnConnect").Text)
        Assert.False(Find("txtAddr").Enabled)

        Click("bttnConnect")
        Assert.Equal("Connect", Find("bttnConnect").Text)
        Assert.True(Find("txtAddr").Enabled)
        Assert.False(Find("bttnAct1").Enabled)
    End Sub

    <Fact>
    Public Sub RunDownloadsTheDampedSineAndStartsAndStopStops()
        Click("bttnConnect")
        Click("bttnAct1")
        ' Skip(1) drops the identification line that Connect added.
        Assert.Equal({"Computing Waveform...", "Downloading Arbitrary...", "Download Complete", "Start Generation"}, Lines.Skip(1))

        ' GetValue returns Object, so the member access on the next line is late-bound.
        Dim driver = Form.GetType().GetField("Driver", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
        Dim arbitrary = driver.AnalogOut.Arbitrary
        Dim block As Short() = arbitrary.GetType().GetField("Block", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(arbitrary)
        ' 2001 points means indices 0 through 2000, so both end samples are checked here.
        Assert.Equal(2001, block.Length)
        Assert.Equal(0S, block(0))
        Assert.Equal(0S, block(2000))
        Assert.Equal(112S, block(350))
        Assert.StartsWith("AOut1 generates an arbitrary block of 2001 points", Output.ToString())

        Click("bttnAct2")
        Assert.Equal("Stop Generation", Lines.Last())
        Assert.EndsWith("Generation stopped" & Environment.NewLine, Output.ToString())
    End Sub

    <Fact>
    Public Sub RunIsOffBeforeConnectAndBadAddressesShowErrors()
        Assert.False(Find("bttnAct1").Enabled)

        For Each address In {"", "USB0::2391::TW46505507::INSTR"}
            Find("txtAddr").Text = address
            Click("bttnConnect")
            ' A failed connect must leave the button on "Connect", so the loop can try the next
            ' address.
            Assert.StartsWith("Error in Initialization : ", Lines.Last())
            Assert.Equal("Connect", Find("bttnConnect").Text)
        Next
    End Sub
End Class
