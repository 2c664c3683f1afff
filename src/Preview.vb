''' <summary>
''' Shows a chosen LOD of a p3d model in the Render2 control, drawing it through a single p3dRender
''' instance. Display toggles live in private fields. CallRender copies them into
''' render.D3D_Settings before each draw, so toolstrip handlers only flip a field and call
''' CallRefreshInterface, which updates the buttons and redraws. Mouse handlers write camera, light
''' and zoom values straight into D3D_Settings. InitRender must run before anything is drawn,
''' because every draw path does nothing while render is Nothing; the toggles are saved to
''' My.Settings and read back from it around hide, show, load and resize.
''' </summary>
Public Class Preview
    Public model As p3d
    Public SelectedLod As P3dLod
    Public Textures As P3dTexture()
    Public selectedTexture As String = ""
    Public Dir As String = ""
    Dim render As p3dRender
    ''' <summary>
    ''' While True, CallRender returns at once, without copying settings or drawing.
    ''' </summary>
    Public LockRender As Boolean = False

    Dim bTopmost, bLight, bShowHidden, bShowSelected, bShowTexture As Boolean
    ''' <summary>
    ''' 0 means no checker; 1 and 2 match the X8 and X32 menu items in CallRefreshInterface. The
    ''' value goes unchanged into D3D_Settings.Checker.
    ''' </summary>
    Dim checker As Integer
    ''' <summary>
    ''' bMouseMove is 0 when idle, 1 while left-dragging (rotate, or light angle with Ctrl) and 2
    ''' while right-dragging (pan, or zoom with Ctrl). mouseX and mouseY hold the last pointer
    ''' position, so each move applies only the change since the previous event.
    ''' </summary>
    Dim mouseX As Integer = 0, mouseY As Integer = 0, bMouseMove As Integer = 0, bCtrlKey As Boolean = False
    ''' <summary>
    ''' Creates the renderer only once and binds it to Render2. The LOD is loaded only when the
    ''' renderer reports none, so repeated calls reuse the loaded geometry. It then sets up the
    ''' device and draws with a reload. Any exception is shown in a message box and not rethrown.
    ''' </summary>
    Public Sub InitRender()
        Try
            If render Is Nothing Then
                render = New p3dRender
                With render.D3D_Settings
                    .pic3d = Render2
                End With
            End If
            If Not render.P3dLoaded Then
                render.LoadP3dLod(SelectedLod, Textures)
            End If
            render.D3D_InitDevice()
            render.D3D_Render(True)
        Catch ex As Exception
            MsgBox("Error preview.ReloadModel: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    ''' <summary>
    ''' Only works after InitRender has run. It clears the device and drops the renderer, so
    ''' InitRender builds a fresh one; that new instance has nothing loaded, so the LOD is loaded
    ''' again.
    ''' </summary>
    Public Sub ResetRender()
        If render IsNot Nothing Then
            render.D3D_ClearDevice()
            render = Nothing
            InitRender()
        End If
    End Sub

    ''' <summary>
    ''' Pushes the current SelectedLod and Textures into the existing renderer and redraws with a
    ''' vertex reload. Before InitRender it has no effect.
    ''' </summary>
    Public Sub ReloadModel()
        If render IsNot Nothing Then
            render.LoadP3dLod(SelectedLod, Textures)
            CallRender(True)
        End If
    End Sub

    ''' <summary>
    ''' Does the same reload and redraw as ReloadModel.
    ''' </summary>
    Public Sub ReloadSelection()
        If render IsNot Nothing Then
            render.LoadP3dLod(SelectedLod, Textures)
            CallRender(True)
        End If
    End Sub


    ''' <summary>
    ''' When ReloadVertice is True, the renderer draws twice: first with True, then with False. When
    ''' it is False, it draws once.
    ''' </summary>
    Public Sub CallRender(ByVal ReloadVertice As Boolean)
        If Not LockRender Then
            ' A surface with zero width or height is skipped, so nothing is drawn while the
            ' control has no area.
            If render IsNot Nothing AndAlso (Render2.Size.Height <> 0 And Render2.Size.Width <> 0) Then
                render.D3D_Settings.ShowLight = bLight
                render.D3D_Settings.ShowHiddenFaces = bShowHidden
                render.D3D_Settings.ShowSelectedTexture = bShowTexture
                render.D3D_Settings.SelectedTexture = selectedTexture
                render.D3D_Settings.ShowSelectedFaces = bShowSelected
                render.D3D_Settings.Checker = checker
                If ReloadVertice Then render.D3D_Render(ReloadVertice)
                render.D3D_Render(False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The name is stored right away, but a redraw happens only while bShowTexture is on.
    ''' </summary>
    Public Sub SetSelectedTexture(ByVal strName As String)
        Debug.Print("selected Texture: " & strName)
        selectedTexture = strName
        If render IsNot Nothing Then
            render.D3D_Settings.SelectedTexture = selectedTexture
            If bShowTexture Then
                CallRender(False)
            End If
        End If
    End Sub

#Region "save/load setting"

    ''' <summary>
    ''' Saves only while the form is visible. Position and size are stored only in Normal state, so
    ''' maximized or minimized bounds never overwrite the restored ones.
    ''' </summary>
    Public Sub CallSaveMySettings()
        If Me.Visible Then
            My.Settings.PreviewMaximized = (Me.WindowState = FormWindowState.Maximized)
            If Me.WindowState = FormWindowState.Normal Then
                My.Settings.PreviewPosition = Me.Location
                My.Settings.PreviewSize = Me.Size
            End If
            My.Settings.PreviewShowLights = bLight
            My.Settings.PreviewShowHidden = bShowHidden
            My.Settings.PreviewShowSelected = bShowSelected
            My.Settings.PreviewShowTexture = bShowTexture
            My.Settings.PreviewChecker = checker
        End If
    End Sub


    ''' <summary>
    ''' When the maximized flag is set, the saved position and size are not applied. It neither
    ''' redraws nor updates the toolstrip; CallShow follows it with CallRefreshInterface for that.
    ''' </summary>
    Public Sub CallLoadMySettings()
        If My.Settings.PreviewMaximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Location = My.Settings.PreviewPosition
            Me.Size = My.Settings.PreviewSize
        End If
        bLight = My.Settings.PreviewShowLights
        bShowHidden = My.Settings.PreviewShowHidden
        bShowSelected = My.Settings.PreviewShowSelected
        bShowTexture = My.Settings.PreviewShowTexture
        checker = My.Settings.PreviewChecker
    End Sub

#End Region

    ''' <summary>
    ''' Updates the toolstrip images and check marks from the fields, then redraws with a reload. A
    ''' checker value outside 0 to 2 leaves the three menu items as they were.
    ''' </summary>
    Private Sub CallRefreshInterface()
        If bTopmost Then
            ToolStripTopMost.Image = My.Resources.TopmostPinned
        Else
            ToolStripTopMost.Image = My.Resources.TopmostUnpinned
        End If
        ToolStripShowHidden.Checked = bShowHidden
        ToolStripShowSelection.Checked = bShowSelected
        If bLight Then
            ToolStripLight.Image = My.Resources.LightsOn
        Else
            ToolStripLight.Image = My.Resources.LightsOff
        End If
        ToolStripShowTexture.Checked = bShowTexture
        Select Case checker
            Case 0
                NoneToolStripMenuItem.Checked = True
                X8ToolStripMenuItem.Checked = False
                X32ToolStripMenuItem.Checked = False
                ToolStripSplitChecker.Image = My.Resources.CheckerOff
            Case 1
                NoneToolStripMenuItem.Checked = False
                X8ToolStripMenuItem.Checked = True
                X32ToolStripMenuItem.Checked = False
                ToolStripSplitChecker.Image = My.Resources.Checker
            Case 2
                NoneToolStripMenuItem.Checked = False
                X8ToolStripMenuItem.Checked = False
                X32ToolStripMenuItem.Checked = True
                ToolStripSplitChecker.Image = My.Resources.Checker
        End Select

        CallRender(True)
    End Sub


    ''' <summary>
    ''' Settings are saved before hiding, because CallSaveMySettings does nothing once the form is
    ''' invisible.
    ''' </summary>
    Public Sub CallHide()
        CallSaveMySettings()
        Me.Visible = False
    End Sub


    ''' <summary>
    ''' The order matters. The form is made visible first, then settings are loaded, then the
    ''' interface is refreshed, so the buttons and the image show the loaded values.
    ''' </summary>
    Public Sub CallShow()
        Me.Visible = True
        CallLoadMySettings()
        CallRefreshInterface()
    End Sub


    ''' <summary>
    ''' Closing is always cancelled, and the request goes to Main.CallShowPreview, so this form
    ''' instance and its renderer stay alive.
    ''' </summary>
    Private Sub Preview_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Main.CallShowPreview()
        e.Cancel = True
    End Sub

#Region "render Event"

    ''' <summary>
    ''' Validated and Invalidated on Render2 both trigger a full redraw with a vertex reload.
    ''' </summary>
    Private Sub Render2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Render2.Validated
        CallRender(True)
    End Sub


    Private Sub Preview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        bCtrlKey = e.Control
    End Sub

    ''' <summary>
    ''' Any key released clears the Ctrl flag, even when a different key was let go.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        bCtrlKey = False
    End Sub

    Private Sub Preview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CallLoadMySettings()
    End Sub

    Private Sub Preview_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        CallSaveMySettings()
        CallRender(True)
    End Sub

    Private Sub Preview_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        CallSaveMySettings()
        CallRender(True)
    End Sub
    Private Sub Render2_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles Render2.Invalidated
        CallRender(True)
    End Sub

    ''' <summary>
    ''' Records where the drag starts and which mode it uses, and sets a cursor hint. Buttons other
    ''' than left and right leave bMouseMove unchanged.
    ''' </summary>
    Private Sub Render2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Render2.MouseDown
        mouseX = e.X
        mouseY = e.Y
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                If bCtrlKey Then
                    Me.Cursor = Cursors.NoMoveHoriz
                Else
                    Me.Cursor = Cursors.NoMove2D
                End If
                bMouseMove = 1
            Case Windows.Forms.MouseButtons.Right
                If bCtrlKey Then
                    Me.Cursor = Cursors.NoMoveVert
                Else
                    Me.Cursor = Cursors.SizeAll
                End If
                bMouseMove = 2
        End Select

    End Sub

    ''' <summary>
    ''' Example: a left drag of 20 px to the left (mouseX - e.X = 20) adds 0.2 to angleY, or 0.1 to
    ''' LightAngleY with Ctrl held. Only the view changes, so the draw skips the vertex reload.
    ''' </summary>
    Private Sub Render2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Render2.MouseMove
        If render IsNot Nothing Then
            With render.D3D_Settings
                Select Case bMouseMove
                    Case 1
                        If bCtrlKey Then
                            .LightAngleY += (mouseX - e.X) * 0.005
                        Else
                            .angleY += (mouseX - e.X) * 0.01
                            .angleX += (mouseY - e.Y) * 0.01
                        End If
                        mouseX = e.X
                        mouseY = e.Y
                        CallRender(False)

                    Case 2
                        Dim w As Single
                        ' Dragging up 100 px adds 0.05 to wScale. The result is then clamped
                        ' between minScale and maxScale.
                        If bCtrlKey Then                                        'zoom
                            w = .wScale
                            w = w + (mouseY - e.Y) * 0.0005
                            w = Math.Max(w, CType(.minScale, Single))                                      ' Don't let it go less than the settings.minScale property
                            w = Math.Min(w, CType(.maxScale, Single))                                      ' Don't let is go higher than the settings.maxScale property
                            .wScale = w
                        Else
                            ' Panning is scaled by wScale, so a zoomed-in view moves further per
                            ' pixel. Dragging 100 px right at wScale 2 adds 1.0 to offsetX.
                            ' offsetY is subtracted because screen Y grows downward.
                            .offsetX += (e.X - mouseX) * .wScale * 0.005
                            .offsetY -= (e.Y - mouseY) * .wScale * 0.005
                        End If

                        mouseX = e.X
                        mouseY = e.Y
                        CallRender(False)
                End Select
            End With
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag mode. Later MouseMove events then change nothing until the next MouseDown.
    ''' </summary>
    Private Sub Render2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Render2.MouseUp
        bMouseMove = 0
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' One standard wheel notch (Delta 120) adds 0.06 to wScale, and a notch in the other direction
    ''' removes 0.06. The result is clamped the same way as Ctrl-drag zoom.
    ''' </summary>
    Private Sub Render2_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Render2.MouseWheel
        If render IsNot Nothing Then
            With render.D3D_Settings
                Dim w As Single
                w = .wScale
                w = w + (e.Delta) * 0.0005
                w = Math.Max(w, CType(.minScale, Single))                                      ' Don't let it go less than the settings.minScale property
                w = Math.Min(w, CType(.maxScale, Single))                                      ' Don't let is go higher than the settings.maxScale property
                .wScale = w
                CallRender(False)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Windows Forms sends MouseWheel to the focused control. Focusing Render2 on hover lets wheel
    ''' zoom work without a click. This happens only when KeyPreview is on and this form is active.
    ''' </summary>
    Private Sub Render2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Render2.MouseHover
        If Me.KeyPreview And Not Render2.Focused And Form.ActiveForm Is Me Then
            Render2.Focus()
            CallRender(False)
        End If
    End Sub
#End Region

#Region "toolstrip"
    ''' <summary>
    ''' TopMost is set directly on the form. The refresh then swaps the pin image and redraws.
    ''' </summary>
    Private Sub ToolStripTopMost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTopMost.Click
        bTopmost = Not bTopmost
        Me.TopMost = bTopmost
        CallRefreshInterface()
    End Sub

    ''' <summary>
    ''' Each toggle below only flips its field and lets CallRefreshInterface update the button and
    ''' redraw. The new state reaches My.Settings only on the next CallSaveMySettings.
    ''' </summary>
    Private Sub ToolStripShowHidden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripShowHidden.Click
        bShowHidden = Not bShowHidden
        CallRefreshInterface()
    End Sub

    Private Sub ToolStripHideUnselected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripShowSelection.Click
        bShowSelected = Not bShowSelected
        CallRefreshInterface()
    End Sub

    Private Sub ToolStripLight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLight.Click
        bLight = Not bLight
        CallRefreshInterface()
    End Sub

    Private Sub ToolStripShowTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripShowTexture.Click
        bShowTexture = Not bShowTexture
        CallRefreshInterface()
    End Sub

    ''' <summary>
    ''' Checker choices are exclusive. CallRefreshInterface checks the matching item and unchecks
    ''' the other two.
    ''' </summary>
    Private Sub X32ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles X32ToolStripMenuItem.Click
        checker = 2
        CallRefreshInterface()
    End Sub

    Private Sub X8ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles X8ToolStripMenuItem.Click
        checker = 1
        CallRefreshInterface()
    End Sub

    Private Sub NoneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoneToolStripMenuItem.Click
        checker = 0
        CallRefreshInterface()
    End Sub

#End Region
End Class
