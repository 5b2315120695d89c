Partial Class FallingBlocksBoard

    Private timer1 As System.Windows.Forms.Timer
    Private timer2 As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer
    Private textBox1 As System.Windows.Forms.TextBox

#Region "Component Designer generated code"


    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.textBox1 = New System.Windows.Forms.TextBox
        Me.timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'timer1
        '
        AddHandler Me.timer1.Tick, AddressOf Me.timer1_Tick
        '
        'textBox1
        '
        Me.textBox1.Location = New System.Drawing.Point(100, 17)
        Me.textBox1.Name = "textBox1"
        Me.textBox1.Size = New System.Drawing.Size(0, 20)
        Me.textBox1.TabIndex = 0
        AddHandler Me.textBox1.KeyDown, AddressOf Me.textBox1_KeyDown
        '
        'timer2
        '
        Me.timer2.Interval = 1
        AddHandler Me.timer2.Tick, AddressOf Me.timer2_Tick
        '
        'FallingBlocksBoard
        '
        Me.Controls.Add(Me.textBox1)
        AddHandler Me.Click, AddressOf Me.FallingBlocksBoard_Click
        AddHandler Me.Resize, AddressOf Me.FallingBlocksBoard_Resize
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


#End Region

End Class
