Partial Class FallingBlocksShape

    ''' <summary>
    ''' Important when inheriting from user controls
    ''' </summary>
    Private Sub InitializeComponent()
        AddHandler MyBase.Resize, New EventHandler(AddressOf Me.FallingBlocksShape_Resize)
    End Sub

End Class
