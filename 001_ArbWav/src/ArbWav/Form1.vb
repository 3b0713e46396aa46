' Opens an instrument driver session from the typed address, then builds a damped sine, loads it
' onto an analog output channel as an arbitrary block, and starts or stops generation. The
' Connected flag and the shared Driver object tie the handlers together: Run and Stop are enabled
' only after Connect succeeds. Each handler catches driver errors and appends them to the list
' box.
Option Strict Off
Option Explicit On

Namespace ArbWav

    Partial Public Class Form1
        Inherits System.Windows.Forms.Form

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
        End Sub

        'Global Definitions
        Private Connected As Boolean 'Connection State
        Private Driver As Agilent.AgilentU254x.Interop.AgilentU254xClass 'IVI Driver

        'The Connect Button Click routine
        Private Sub bttnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnConnect.Click

            ' An open session is closed; otherwise a new one is opened. If Close throws, the
            ' handler exits before resetting state, so the form stays connected.
            If Connected = True Then
                Try
                    Driver.Close()
                Catch ex As Exception
                    listDisp.Items.Add("Error in Close : " & ex.Message)
                    Exit Sub
                End Try

                bttnConnect.Text = "Connect"
                Connected = False
                bttnAct1.Enabled = False
                bttnAct2.Enabled = False
                txtAddr.Enabled = True
            Else
                Driver = New Agilent.AgilentU254x.Interop.AgilentU254xClass

                Try
                    ' Following the IVI convention, the arguments are the resource address, an
                    ' ID-query flag, a reset flag and an option string. On failure the form stays
                    ' disconnected with Run and Stop disabled.
                    Driver.Initialize(txtAddr.Text, False, True, "Simulate=true, Cache=false, QueryInstrStatus=true")

                Catch ex As Exception
                    listDisp.Items.Add("Error in Initialization : " & ex.Message)
                    Exit Sub
                End Try

                ' The list is cleared only after a successful open, so earlier error lines vanish
                ' at that point.
                listDisp.Items.Clear()
                listDisp.Items.Add(GetInstrumentID)
                bttnConnect.Text = "Disconnect"
                Connected = True
                bttnAct1.Enabled = True
                bttnAct2.Enabled = True
                txtAddr.Enabled = False
            End If
        End Sub

        Private Sub bttnAct1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnAct1.Click
            Dim i As Integer
            Dim no_const As Integer
            Dim freq As Integer
            Dim dblPi As Double
            Dim sngwav As Short()
            Dim IAnalogOut As Agilent.AgilentU254x.Interop.IAgilentU254xAnalogOut  'Collection
            Dim DataResolution As Long

            ' This gives 2001 elements, indices 0 to 2000. The loop starts at 1, so index 0 keeps
            ' its default 0 and the last index is set to 0, and the block both starts and ends at
            ' zero.
            ReDim sngwav(2000)
            ' Any error below jumps to the label. Exit Sub keeps the normal path out of that
            ' handler.
            On Error GoTo err_bttnAct1

            freq = 10
            no_const = -5
            dblPi = 3.14159
            IAnalogOut = Driver.AnalogOut

            ' Enable AOut1 channel
            IAnalogOut.Enabled("AOut1") = True
            ' Set to Arbitrary
            IAnalogOut.Generation.Mode = Agilent.AgilentU254x.Interop.AgilentU254xAnalogOutModeEnum.AgilentU254xAnalogOutModeArbitrary
            IAnalogOut.Arbitrary.SampleRate = 1000
            IAnalogOut.Arbitrary.NumberOfStreams = 10

            listDisp.Items.Add("Computing Waveform...")
            DataResolution = IAnalogOut.DataResolution
            For i = 1 To sngwav.Length - 1
                If i < sngwav.Length - 1 Then
                    ' Example i=350: the sine argument is 2π·10·350/14000 ≈ π/2, and the decay is
                    ' exp(-0.125) ≈ 0.8825, giving about 1806.
                    sngwav(i) = CShort(Math.Sin(2 * dblPi * freq * i / 14000) * 2047 * Math.Exp(no_const * i / 14000))
                    If DataResolution = 12 Then
                        ' For 12-bit data, the arithmetic shift divides by 16 and rounds down, so
                        ' 1806 becomes 112 and -1806 becomes -113.
                        sngwav(i) = sngwav(i) >> 4
                    End If
                Else
                    sngwav(i) = 0
                End If
            Next i

            listDisp.Items.Add("Downloading Arbitrary...")
            IAnalogOut.Arbitrary.CreateBlock(sngwav)
            listDisp.Items.Add("Download Complete")
            IAnalogOut.Generation.Start()
            listDisp.Items.Add("Start Generation")
            Exit Sub

err_bttnAct1:
            listDisp.Items.Add("Error : " & Err.Description)
        End Sub

        Private Sub bttnAct2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnAct2.Click
            Try
                Driver.Generation.Stop()
                listDisp.Items.Add("Stop Generation")
            Catch ex As Exception
                listDisp.Items.Add("Error : " & ex.Message)
                Exit Sub
            End Try
        End Sub

        Private Function GetInstrumentID() As String
            On Error GoTo Err
            ' Manufacturer, model and firmware are joined with no separator. If a read throws, the
            ' function returns whatever was assigned before the failure.
            GetInstrumentID = Driver.Identity.InstrumentManufacturer
            GetInstrumentID = GetInstrumentID & ""
            GetInstrumentID = GetInstrumentID & Driver.Identity.InstrumentModel
            GetInstrumentID = GetInstrumentID & ""
            GetInstrumentID = GetInstrumentID & Driver.Identity.InstrumentFirmwareRevision
            If GetInstrumentID = "" Then
                GetInstrumentID = "Error : Could not read ID of instrument"
            End If
            Exit Function
Err:
            listDisp.Items.Add("Error in connection")
            Exit Function
        End Function

    End Class

End Namespace
