Option Strict Off
Option Explicit On

Namespace ArbWav

    Partial Public Class Form1
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Connected Then
                    Driver.Generation.Stop()
                    Driver.Close()
                End If
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents txtAddr As System.Windows.Forms.TextBox
        Friend WithEvents bttnConnect As System.Windows.Forms.Button
        Friend WithEvents listDisp As System.Windows.Forms.ListBox
        Friend WithEvents bttnAct1 As System.Windows.Forms.Button
        Friend WithEvents bttnAct2 As System.Windows.Forms.Button
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox
            Me.txtAddr = New System.Windows.Forms.TextBox
            Me.bttnConnect = New System.Windows.Forms.Button
            Me.listDisp = New System.Windows.Forms.ListBox
            Me.bttnAct1 = New System.Windows.Forms.Button
            Me.bttnAct2 = New System.Windows.Forms.Button
            Me.GroupBox1.SuspendLayout()
            Me.SuspendLayout()
            '
            'GroupBox1
            '
            Me.GroupBox1.Controls.Add(Me.bttnConnect)
            Me.GroupBox1.Controls.Add(Me.txtAddr)
            Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(432, 48)
            Me.GroupBox1.TabIndex = 0
            Me.GroupBox1.TabStop = False
            '
            'txtAddr
            '
            Me.txtAddr.Location = New System.Drawing.Point(8, 16)
            Me.txtAddr.Name = "txtAddr"
            Me.txtAddr.Size = New System.Drawing.Size(312, 20)
            Me.txtAddr.TabIndex = 0
            Me.txtAddr.Text = "USB0::2391::5656::TW46505507::0::INSTR"
            '
            'bttnConnect
            '
            Me.bttnConnect.Location = New System.Drawing.Point(344, 16)
            Me.bttnConnect.Name = "bttnConnect"
            Me.bttnConnect.TabIndex = 1
            Me.bttnConnect.Text = "Connect"
            '
            'listDisp
            '
            Me.listDisp.Location = New System.Drawing.Point(8, 56)
            Me.listDisp.Name = "listDisp"
            Me.listDisp.Size = New System.Drawing.Size(312, 199)
            Me.listDisp.TabIndex = 1
            '
            'bttnAct1
            '
            Me.bttnAct1.Enabled = False
            Me.bttnAct1.Location = New System.Drawing.Point(344, 64)
            Me.bttnAct1.Name = "bttnAct1"
            Me.bttnAct1.TabIndex = 2
            Me.bttnAct1.Text = "Run"
            '
            'bttnAct2
            '
            Me.bttnAct2.Enabled = False
            Me.bttnAct2.Location = New System.Drawing.Point(344, 112)
            Me.bttnAct2.Name = "bttnAct2"
            Me.bttnAct2.TabIndex = 3
            Me.bttnAct2.Text = "Stop"
            '
            'Form1
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(432, 266)
            Me.Controls.Add(Me.bttnAct2)
            Me.Controls.Add(Me.bttnAct1)
            Me.Controls.Add(Me.listDisp)
            Me.Controls.Add(Me.GroupBox1)
            Me.Name = "Form1"
            Me.Text = "AgilentU254x Arbitrary Waveform Generation"
            Me.GroupBox1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
