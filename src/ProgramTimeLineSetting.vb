' Opens an editor for one program timeline and gets it ready before any edits are made. The
' constructor copies the main form's timeline range and sets default state. It sets up the
' embedded timeline and the property controls, then lays out controls scaled by the main window
' magnification. The embedded timeline is given the same effect and loop lists as the passed
' timeline, and copies of both are kept as backups. The user effects for the timeline's group type
' are copied from the main form, and tabs or selector panels are trimmed by palette type.
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    Dim AnotherPickupLevelTables() As Integer = {20, 40, 60, 80, 100, 0}
    Dim SwPickupLevelTables() As Integer = {255, 0}
    ''' <summary>
    ''' Index i labels SwPickupLevelTables(i), so 255 shows "ON" and 0 shows "OFF"; both arrays must
    ''' stay the same length.
    ''' </summary>
    Dim SwPickupLevelStrTables() As String = {"ON", "OFF"}


    Public programTimeLineColorObjectBackUp As New List(Of Object)
    Public colorLoopListBackup As New List(Of List(Of Integer))
    Public userEffectList As New List(Of Object)
    Public userEffectCommands As New List(Of Integer)
    Public userEffectParameters As New List(Of String)
    Public userEffectAddObjectList As New List(Of Object)



    Private UserEffectIndexList As New List(Of List(Of Integer))

    Public undoList As New List(Of UnRedoObject)
    Public redoList As New List(Of UnRedoObject)

    Public Sub New(ByVal _main As MainForm, ByVal patternId As Integer, ByVal pgTl As ProgramTimeLine)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' Simulation and drag state start cleared; -1 means no library or canvas item is selected
        ' or grabbed.
        fCancel = False
        timeline_start = _main.timeline_start
        timeline_end = _main.timeline_end
        timeline_len = _main.timeline_len
        simulateCurrentColor = Color.Black
        simulateCurrentAnother = 0
        firstFadeColor = Color.Black
        isSimulate = False
        setupLibraryItemSelectIndex = -1
        setupLibraryItemGrabIndex = -1
        setupCanvasItemGrabIndex = -1
        main = _main
        myPatternId = patternId
        ' The embedded timeline is its own control and takes only the passed timeline's name and
        ' id; the main form and this form are set before the simulate fixtures are created.
        programTimeLine.setMain(_main)
        programTimeLine.setParrentObject(Me)
        programTimeLine.setName(pgTl.myName)
        programTimeLine.setId(pgTl.myId)

        programTimeLine.createSimulateFixtures()

        SimpleColorObjectPropertyControl.setParam(main, Me)
        RandomFlashEffectPropertyControl.setParam(main, Me)
        ColorFlashEffectPropertyControl.setParam(main, Me)
        UserSimpleColorEffectBasePropertyControl.setParam(main, Me)
        UserSimpleColorEffectPropertyControl.setParam(main, Me)
        RainbowEffectPropertyControl.setParam(main, Me)
        ChaseEffectPropertyControl.setParam(main, Me)
        SwitchEffectPropertyControl.setParam(main, Me)
        RandomEffectPropertyControl.setParam(main, Me)
        WaveEffectPropertyControl.setParam(main, Me)

        activeTimelineLabel.Text = "00:00:00.00"

        ' These assign references to pgTl's own lists, so edits made here change pgTl directly;
        ' the copies taken further down are the only record of the state before editing.
        programTimeLine.colorObjectList = pgTl.colorObjectList
        programTimeLine.colorLoopList = pgTl.colorLoopList

        programTimeLine.setMs_width(2400)
        programTimeLine.setNum_punc(10)
        ' Sizes and positions are scaled by the main window magnification; with a width
        ' magnification of 1.5, the width 710 becomes 1065. MinimumSize is set equal so the
        ' timeline cannot shrink below its starting size.
        programTimeLine.Size = New Size(710 * main.windowWidthMag, 530 * main.windowHeightMag)
        programTimeLine.MinimumSize = programTimeLine.Size
        programTimeLine.Location = New Point(268 * main.windowWidthMag, 72 * main.windowHeightMag)
        programTimeLine.setCtrlMode(2)
        programTimeLine.nameLabel.Visible = False
        groupNameLabel.Text = programTimeLine.myName
        rightTimeMoveButton.Location = New Point(565 * main.windowWidthMag, 175 * main.windowHeightMag)
        leftTimeMoveButton.Location = New Point(532 * main.windowWidthMag, 175 * main.windowHeightMag)

        Dim tmp As Point
        tmp = New Point(programTimeLine.Location)

        ' Centers the simulation panel over the graph area in form coordinates: timeline X + graph
        ' area X + half its width - half the panel width. For example, 268 + 0 + 300 - 100 gives
        ' 468. The divisions yield Double values that are converted to Integer.
        simulationControlPanel.Location = New Point(tmp.X + programTimeLine.graphAreaPanel.Location.X + programTimeLine.graphAreaPanel.Width / 2 - simulationControlPanel.Width / 2, tmp.Y + programTimeLine.graphAreaPanel.Location.Y + programTimeLine.graphAreaPanel.Height / 2 - simulationControlPanel.Height / 2)
        simulationControlPanel.updateTimeCode(0, main.time_punc)


        ' Both drag-preview panels start hidden and draw themselves in their Paint handlers.
        grabColorPanel = New customPanel
        grabColorPanel.Size = New Size(20 * main.windowWidthMag, 20 * main.windowHeightMag)
        AddHandler grabColorPanel.Paint, AddressOf grabColorPanel_paint
        grabColorPanel.Visible = False

        grabItemPanel = New customPanel
        AddHandler grabItemPanel.Paint, AddressOf grabItemPanel_paint
        grabItemPanel.Visible = False

        ' Layout is suspended so the three controls are added in a single layout pass.
        Me.SuspendLayout()
        Me.Controls.Add(programTimeLine)
        Me.Controls.Add(grabColorPanel)
        Me.Controls.Add(grabItemPanel)
        Me.ResumeLayout()

        ft = New Font("MS UI Gothic", 8)
        ' palette.png must sit beside the executable; if it is missing, Image.FromFile throws and
        ' the form is never built. The icon is drawn once, scaled to the select panel's size.
        palette_icon = Image.FromFile(IO.Path.Combine(Common.GetExePath(), "palette.png"))
        palette_bmp = New Bitmap(simpleColorEffectSelectPanel.Width, simpleColorEffectSelectPanel.Height)
        Dim a_g As Graphics = Graphics.FromImage(palette_bmp)
        a_g.DrawImage(palette_icon, 0, 0, palette_bmp.Width, palette_bmp.Height)
        a_g.Dispose()


        TimePatternButton_7.Checked = True

        userEffectSelectIndex = -1

        programTimeLineColorObjectBackUp.Clear()
        ' Each effect is copied with its own type's copy constructor. An effect whose type matches
        ' none of these eight cases is left out, so the backup can be shorter than colorObjectList
        ' and its indexes can differ.
        For i As Integer = 0 To programTimeLine.colorObjectList.Count - 1
            Dim tmp2 As Object = Nothing
            Select Case Common.getEffectType(programTimeLine.colorObjectList(i))
                Case EFFECT_TYPE.SIMPLE
                    tmp2 = New SimpleColorEffect(CType(programTimeLine.colorObjectList(i), SimpleColorEffect))
                Case EFFECT_TYPE.RANDOM_FLASH
                    tmp2 = New RandomFlashEffect(CType(programTimeLine.colorObjectList(i), RandomFlashEffect))
                Case EFFECT_TYPE.COLOR_FLASH
                    tmp2 = New ColorFlashEffect(CType(programTimeLine.colorObjectList(i), ColorFlashEffect))
                Case EFFECT_TYPE.USER_SIMPLE
                    tmp2 = New UserSimpleColorEffect(CType(programTimeLine.colorObjectList(i), UserSimpleColorEffect))
                Case EFFECT_TYPE.RAINBOW
                    tmp2 = New RainbowEffect(CType(programTimeLine.colorObjectList(i), RainbowEffect))
                Case EFFECT_TYPE.CHASE
                    tmp2 = New ChaseEffect(CType(programTimeLine.colorObjectList(i), ChaseEffect))
                Case EFFECT_TYPE.WAVE
                    tmp2 = New WaveEffect(CType(programTimeLine.colorObjectList(i), WaveEffect))
                Case EFFECT_TYPE.RANDOM
                    tmp2 = New RandomEffect(CType(programTimeLine.colorObjectList(i), RandomEffect))
            End Select
            If Not tmp2 Is Nothing Then
                programTimeLineColorObjectBackUp.Add(tmp2)
            End If
        Next

        userEffectList.Clear()
        ' Each of the main form's user effects for this group type is wrapped in a new
        ' UserSimpleColorEffectBase, so the main form's list is not changed by edits made here.
        For i As Integer = 0 To main.userEffectList(programTimeLine.groupType).Count - 1
            Dim userEffect As Object = Nothing
            userEffect = New UserSimpleColorEffectBase(main.userEffectList(programTimeLine.groupType)(i))
            userEffectList.Add(userEffect)
        Next

        userEffectCommands.Clear()
        userEffectParameters.Clear()
        userEffectAddObjectList.Clear()


        colorLoopListBackup.Clear()

        ' Each inner loop list is copied element by element. Empty loop lists are skipped, so
        ' backup index i need not match colorLoopList index i.
        Dim tmp_coloLoopList As New List(Of Integer)
        For i As Integer = 0 To programTimeLine.colorLoopList.Count - 1
            tmp_coloLoopList = New List(Of Integer)
            For k As Integer = 0 To programTimeLine.colorLoopList(i).Count - 1
                tmp_coloLoopList.Add(programTimeLine.colorLoopList(i)(k))
            Next
            If tmp_coloLoopList.Count > 0 Then
                colorLoopListBackup.Add(tmp_coloLoopList)
            End If
        Next

        ' This runs only after userEffectList has been filled, since the panel size and parameters
        ' are built from it.
        updateUserEffectPanelSize()
        updateUserEffectParameter(False)

        ''チェイスエフェクトの数
        chaseEffectNum = 0

        simulationControlPanel.setLoopEnabled(True)

        programTimeLine.updatePanelSize()


        ' Tabs are removed from the highest index down; if RemoveAt(1) ran first, the old tab 2
        ' would shift to index 1, and RemoveAt(2) would remove another tab or fail.
        If Common.getPaletteType(programTimeLine.groupType) = PALETTE_TYPE.SW Then
            'パレットが一色しか登録できないグループ
            PatternSubTabCtrl.TabPages.RemoveAt(2)
            PatternSubTabCtrl.TabPages.RemoveAt(1)

        ElseIf Common.getPaletteType(programTimeLine.groupType) = PALETTE_TYPE.ONE Then
            'パレットが複数登録できないエフェクト
            RandomFlashSelectPanel.Visible = False
            RainbowSelectPanel.Visible = False
            ColorFlashSelectPanel.Location = New Point(10, 7)
            ChaseSelectPanel.Location = New Point(87, 7)

        End If

        ' Applies the black color and zero value set at the top, so the simulation starts from
        ' that reset state.
        setSimulateColor(simulateCurrentColor, simulateCurrentAnother)

        updateProjectEffectNumLabel()
        updateLoopSettingLabel()


    End Sub

End Class
