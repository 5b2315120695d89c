' Hosts a falling-blocks game board control on a Windows Forms form and maps each option control
' (checkboxes, radio buttons, track bar) onto a property of that board. Every option handler ends
' with FallingBlocksSetFocus, so the board gets focus back after the user clicks an option.
' Background music goes through the Windows MCI API: the MP3 is opened once under an alias, then
' played or stopped as its checkbox changes. That checkbox is hidden at load when the file is
' missing beside the executable.
Imports FallingBlocks
Imports System.Runtime.InteropServices

Public Class Form1

    ''' <summary>
    ''' Records that the MP3 has already been opened under the backgroundmusic alias, so later
    ''' checks skip the open command; it is never reset, so the device stays open after a stop.
    ''' </summary>
    Private _backgroundmusicloaded As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread; Application.Run then pumps
    ''' messages until this form closes.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main(ByVal args As String())
        Application.Run(New Form1())
    End Sub

	Private Sub cbSmoothAnimation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSmoothAnimation.CheckedChanged
		' Flips the board's value instead of copying cbSmoothAnimation.Checked, so checkbox and
		' board agree only if both start in the same state.
		fallingblocksShapeBoard2.SmoothAnimation = Not fallingblocksShapeBoard2.SmoothAnimation
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub cbPreview_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPreview.CheckedChanged
		If cbPreview.Checked Then
			' The preview is drawn in a separate shape control on the form; unchecking hides that
			' control and clears the board's reference to it.
			fallingblocksShapeBoard2.PreviewFallingBlocksShape = fallingblocksShapeShape6
		Else
			fallingblocksShapeShape6.Visible = False
			fallingblocksShapeBoard2.PreviewFallingBlocksShape = Nothing
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub tbTetrisDelay_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTetrisDelay.Scroll
		' The track bar value is passed through unchanged, so its Minimum and Maximum set the
		' allowed delay range.
		fallingblocksShapeBoard2.FallingBlocksDelay = tbTetrisDelay.Value
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub cbObstacle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbObstacle.CheckedChanged
		fallingblocksShapeBoard2.ToCreateObstacles = cbObstacle.Checked
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	''' <summary>
	''' CheckedChanged fires on both the button losing and the button gaining the check, so the If
	''' sets the shape only once per switch, while the focus call runs both times.
	''' </summary>
	Private Sub rbSquare_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSquare.CheckedChanged
		If rbSquare.Checked Then
			fallingblocksShapeBoard2.CellShape = CellShapeType.Square
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbBall_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBall.CheckedChanged
		If rbBall.Checked Then
			fallingblocksShapeBoard2.CellShape = CellShapeType.Circle
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbTriangle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbTriangle.CheckedChanged
		If rbTriangle.Checked Then
			fallingblocksShapeBoard2.CellShape = CellShapeType.Triangle
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbDiamond_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDiamond.CheckedChanged
		If rbDiamond.Checked Then
			fallingblocksShapeBoard2.CellShape = CellShapeType.Diamond
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbBlink_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBlink.CheckedChanged
		If rbBlink.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.Blink
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbSlideOff_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSlideOff.CheckedChanged
		If rbSlideOff.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.SlideOff
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbSinkIn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSinkIn.CheckedChanged
		If rbSinkIn.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.SinkIn
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbFadeOut_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFadeOut.CheckedChanged
		If rbFadeOut.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.FadeOut
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbSuckIn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSuckIn.CheckedChanged
		If rbSuckIn.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.SuckIn
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbExplode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExplode.CheckedChanged
		If rbExplode.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.Explode
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub rbRandom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRandom.CheckedChanged
		If rbRandom.Checked Then
			fallingblocksShapeBoard2.RowRemovalAnimation = RowRemovalAnimationType.Random
		End If
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub cbGridLines_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbGridLines.CheckedChanged
		fallingblocksShapeBoard2.GridLines = cbGridLines.Checked
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

	Private Sub fallingblocksShapeBoard2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
	End Sub

	Private Sub cbSoundOn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSoundOn.CheckedChanged
		fallingblocksShapeBoard2.SoundOn = cbSoundOn.Checked
		fallingblocksShapeBoard2.FallingBlocksSetFocus()
	End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim x As String = Application.StartupPath
        ' The path is built with a backslash under the startup folder, the same location
        ' HandleBackgroundMusic opens, so music is only offered when that file exists.
        If System.IO.File.Exists(x & "\BackgroundMusic.mp3") = False Then
            cbBackgroundMusic.Visible = False
        End If
    End Sub

    Private Sub HandleBackgroundMusic()
        If cbBackgroundMusic.Checked Then
            Dim strCommand As String = ""
            If _backgroundmusicloaded = False Then
                ' The path is wrapped in double quotes so a startup folder containing spaces stays
                ' one MCI argument; the alias lets the later play and stop commands name the
                ' device.
                strCommand = "open " & """" & Application.StartupPath & "\BackgroundMusic.mp3" & """" & " alias backgroundmusic"
                mciSendString(strCommand, Nothing, 0, IntPtr.Zero)
            End If
            _backgroundmusicloaded = True
            ' The repeat flag makes MCI loop the track. Because the open happens only once,
            ' re-checking the box issues just this play command.
            strCommand = "play backgroundmusic repeat"
            mciSendString(strCommand, Nothing, 0, IntPtr.Zero)
        Else
            ' Stops playback without closing the device, so the alias stays valid for the next
            ' play.
            Dim strCommand As String = "stop backgroundmusic"
            mciSendString(strCommand, Nothing, 0, IntPtr.Zero)
        End If
    End Sub

    Private Sub cbBackgroundMusic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBackgroundMusic.CheckedChanged
        HandleBackgroundMusic()
        fallingblocksShapeBoard2.FallingBlocksSetFocus()
    End Sub

    ''' <summary>
    ''' Translates an MCI error code into readable text, written into the caller's StringBuilder up
    ''' to buflen characters.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="mciGetErrorString")> _
    Public Shared Function mciGetErrorString(ByVal errCode As Integer, ByVal errMsg As System.Text.StringBuilder, ByVal buflen As Integer) As Integer
    End Function

    Private Sub fallingblocksShapeBoard2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles fallingblocksShapeBoard2.MouseHover
        ' Offsetting the point by the cursor height puts the tip below the pointer instead of
        ' under it; it disappears after 3000 milliseconds.
        toolTip1.Show("Click to start/stop game", fallingblocksShapeBoard2, fallingblocksShapeBoard2.PointToClient(MousePosition) + New Size(0, SystemInformation.CursorSize.Height), 3000)
    End Sub

    ''' <summary>
    ''' No reply buffer (Nothing, length 0) and no callback window are passed, so only the returned
    ''' code reports the outcome: zero on success, an MCI error code otherwise.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="mciSendString")> _
    Private Shared Function mciSendString(ByVal strCommand As String, ByVal strReturn As System.Text.StringBuilder, ByVal iReturnLength As Integer, ByVal hwndCallback As IntPtr) As Integer
    End Function
End Class
