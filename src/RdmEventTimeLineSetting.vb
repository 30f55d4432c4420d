' Edits one RdmEventTimeLine in its own window. On opening, the window swaps its own graph control
' into the timeline and keeps the old one in graphObjectBuffer. It also copies the event objects
' and loop lists so that Cancel can put them back. On closing, it returns the graph control, the
' active zoom button and the scroll position to the owning RdmControl. Users drag one of three
' command rows onto the graph area to create 10-unit event objects, change zoom with the
' TimePatternButton radio buttons, and scroll in quarter-circle steps. Edits are kept as
' UnRedoObject entries, and seven run...UnRedoCommand functions each apply one entry and return
' its inverse, so undo and redo share them.
Imports System
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Timers
Imports System.Collections.Generic
Imports System.Linq


Public Class RdmEventTimeLineSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row height of the command list before scaling; the constructor multiplies it by the window
    ''' height magnification into LIST_HEIGHT, which both painting and hit-testing of the list use.
    ''' </summary>
    Const DEF_LIST_HEIGHT As Integer = 12
    Private LIST_HEIGHT As Integer
    ''' <summary>
    ''' main supplies the window scaling factors, eventCtrl is the owning control whose settings are
    ''' read on open and written back on close, and eventTimeline is the timeline being edited in
    ''' place.
    ''' </summary>
    Private main As MainForm
    Private eventCtrl As RdmControl
    Private eventTimeline As RdmEventTimeLine
    Public ft As Font
    ''' <summary>
    ''' Row of the command list drawn highlighted; -1 would suppress the highlight in
    ''' EventProgramListPanel_Paint.
    ''' </summary>
    Private listSelectedIndex As Integer
    Private palette_icon As Image
    Private palette_bmp As Bitmap
    Private grabColor As Color
    Private isGrabEffect As Boolean
    Private setupLibraryItemSelectIndex As Integer
    Private setupLibraryItemGrabIndex As Integer
    Private setupCanvasItemGrabIndex As Integer
    ''' <summary>
    ''' Copied from eventCtrl in the constructor; timeline_end bounds the scroll range computed when
    ''' the zoom changes.
    ''' </summary>
    Public timeline_start As Integer
    Public timeline_end As Integer
    Public timeline_len As Integer
    Public time_punc As Integer
    ''' <summary>
    ''' Length of one visible "circle" for the current zoom; scroll bar values count quarters of it,
    ''' so view start = value * circleTime / 4.
    ''' </summary>
    Public circleTime As Integer
    ''' <summary>
    ''' Derived from circleTime on each zoom change: one 24th and one 360th of a circle
    ''' respectively; ms_width is passed to the graph control as its scale.
    ''' </summary>
    Private newObjectLength As Integer
    Private ms_width As Double
    Public simulationTimer As Threading.Timer
    Public simulateMagnification As Double
    Public isSimulate As Boolean
    Public simulate_A_point As Integer
    Public simulate_B_point As Integer
    Public readData() As Byte
    Public simulateTotalCounter As Integer
    Public simulateDrawAdjust As Integer
    Public firstFadeColor As Color
    Public simulateCurrentColor As Color
    ''' <summary>
    ''' Simulation flags; fSimulateStartNoError decides in closeCommunicationWindow whether
    ''' simulation proceeds or the timer is stopped.
    ''' </summary>
    Public fSimulateRestart As Boolean
    Public fSimulateCommunication As Boolean
    Private fSimulateStartNoError As Boolean
    Public simulateCurrentColorIndex As Integer
    Public simulateCurrentColorBitmap As Bitmap
    Private userEffectSelectIndex As Integer
    Public simulateEndTime As Integer
    ''' <summary>
    ''' Name of the checked zoom button, such as "TimePatternButton_6"; its numeric suffix is the
    ''' magnification index used for undo entries and for syncing eventCtrl on close.
    ''' </summary>
    Public activeTimePatternButtonName As String
    Private isFormClosing As Boolean
    ''' <summary>
    ''' While true, key shortcuts are ignored so typing into the property editor is not taken as
    ''' copy, paste, delete or undo commands.
    ''' </summary>
    Public fInputpropertyCtrl As Boolean
    ''' <summary>
    ''' Drag state for the command list: isGrabProgram is set on mouse down and cleared when the
    ''' drop is handled, and grabProgramId is the dragged row.
    ''' </summary>
    Private isGrabProgram As Boolean
    Private grabProgramId As Integer
    Private indexOfEventTimeLineList As Integer
    ''' <summary>
    ''' Small floating panel that follows the cursor during a drag and shows the dragged command's
    ''' name.
    ''' </summary>
    Private grabProgramPanel As Panel
    ''' <summary>
    ''' Snapshots taken in the constructor and written back by editCancelButton_Click; loops with no
    ''' members are not kept.
    ''' </summary>
    Dim eventTimeLineEventObjectBackUp As New List(Of RdmEventObject)
    Public eventLoopListBackup As New List(Of List(Of Integer))
    ''' <summary>
    ''' Raised while an undo or redo entry is applied so handlers triggered by that work, such as
    ''' the zoom change handler, do not add entries of their own.
    ''' </summary>
    Public fRunUnRedo As Boolean
    ''' <summary>
    ''' Stacks of pending entries; the last element is the next one to apply. addUndoObject caps
    ''' undoList at 30 entries.
    ''' </summary>
    Public undoList As New List(Of UnRedoObject)
    Public redoList As New List(Of UnRedoObject)
    Public listScrollPosition As Integer
    ''' <summary>
    ''' Graph control the timeline had before this window replaced it; restored when the form
    ''' closes.
    ''' </summary>
    Public graphObjectBuffer As RdmEventTimeLineGraphObject
    Public Delegate Sub simulateTickDelegate()

    Public Sub New(ByVal _main As MainForm, _
                    ByVal _evtCtrl As RdmControl, _
                    ByVal evTl As RdmEventTimeLine)
        InitializeComponent()
        main = _main
        ' Example: with a magnification of 1.5, rows are 12 * 1.5 = 18 pixels high, and an Integer
        ' assignment rounds any fraction.
        LIST_HEIGHT = DEF_LIST_HEIGHT * main.windowHeightMag
        eventCtrl = _evtCtrl
        eventTimeline = evTl
        timeline_start = eventCtrl.timeline_start
        timeline_end = eventCtrl.timeline_end
        timeline_len = timeline_end - timeline_start
        time_punc = eventCtrl.time_punc
        simulateCurrentColor = Color.Black
        firstFadeColor = Color.Black
        isSimulate = False
        setSimulateColor(simulateCurrentColor)
        setupLibraryItemSelectIndex = -1
        setupLibraryItemGrabIndex = -1
        setupCanvasItemGrabIndex = -1
        ' The graph control gets references to the controller, this window and the timeline before
        ' it is installed, so its drawing and commands act on the same data as this form.
        EventTimeLineGraphObject.eventCtrl = eventCtrl
        EventTimeLineGraphObject.eventSetting = Me
        EventTimeLineGraphObject.eventTimeLine = evTl
        ' The timeline's current graph control is kept so FormClosing can put it back; until then
        ' the timeline draws through this window's control.
        graphObjectBuffer = eventTimeline.eventTimeLineGraphObject
        eventTimeline.eventTimeLineGraphObject = EventTimeLineGraphObject
        updateEventProgramListBox()
        EventObjectPropertyControl.setParam(eventCtrl.main, Me)
        activeTimelineLabel.Text = "00:00:00.00"
        EventTimeLineGraphObject.setDrawGraphShape(eventCtrl.drawGraphShape)
        EventTimeLineGraphObject.setMs_width(2400)
        EventTimeLineGraphObject.setNum_punc(10)
        ' Sizes and positions are given at magnification 1 and scaled by the main window's
        ' factors, like the other layout values in this class.
        EventTimeLineGraphObject.Size = New Size(710 * main.windowWidthMag, 530 * main.windowHeightMag)
        EventTimeLineGraphObject.MinimumSize = EventTimeLineGraphObject.Size
        EventTimeLineGraphObject.Location = New Point(268 * main.windowWidthMag, 72 * main.windowHeightMag)
        EventTimeLineGraphObject.setCtrlMode(2)
        EventTimeLineGraphObject.setMain(main)
        groupNameLabel.Text = evTl.myTitle
        rightTimeMoveButton.Location = New Point(565 * main.windowWidthMag, 175 * main.windowHeightMag)
        leftTimeMoveButton.Location = New Point(532 * main.windowWidthMag, 175 * main.windowHeightMag)
        ' The floating drag panel is created in code and painted by grabProgramPanel_paint rather
        ' than by the designer.
        grabProgramPanel = New customPanel
        grabProgramPanel.Size = New Size(20 * main.windowWidthMag, 20 * main.windowHeightMag)
        AddHandler grabProgramPanel.Paint, AddressOf grabProgramPanel_paint
        grabProgramPanel.Visible = False
        Me.SuspendLayout()
        Me.Controls.Add(Me.EventTimeLineGraphObject)
        Me.Controls.Add(grabProgramPanel)
        Me.ResumeLayout()
        ft = New Font("MS UI Gothic", 8)
        ' Checking this button runs TimePatternButton_CheckedChanged, which sets circleTime, the
        ' scroll range and activeTimePatternButtonName; no undo entry is made because no previous
        ' button name exists yet.
        Me.TimePatternButton_6.Checked = True
        Me.EventTimeLineGraphObject.updatePanelSize()
        ' Builds a separate RdmEventObject from each current object so that later edits to the
        ' live list leave this snapshot as it was on opening.
        eventTimeLineEventObjectBackUp.Clear()
        For t As Integer = 0 To eventTimeline.eventObjectList.Count - 1
            Dim obj As New RdmEventObject(eventTimeline.eventObjectList(t))
            If obj IsNot Nothing Then
                eventTimeLineEventObjectBackUp.Add(obj)
            End If
        Next
        ' Loop lists are copied member by member into new lists for the same reason.
        eventLoopListBackup.Clear()
        For lp1 As Integer = 0 To eventTimeline.eventLoopList.Count - 1
            Dim objectList As New List(Of Integer)
            For lp2 As Integer = 0 To eventTimeline.eventLoopList(lp1).Count - 1
                objectList.Add(eventTimeline.eventLoopList(lp1)(lp2))
            Next
            If objectList.Count > 0 Then
                eventLoopListBackup.Add(objectList)
            End If
        Next
        updateEventObjectName()
        updatePatternObjectNumLabel()
    End Sub

    Private Sub EventTimeLineSetting_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Syncs the owning control's zoom by checking its button of the same name, so a button
        ' named activeTimePatternButtonName must exist within eventCtrl.
        Dim radioButtons() As Control = eventCtrl.Controls.Find(activeTimePatternButtonName, True)
        CType(radioButtons(0), RadioButton).Checked = True
        ' The scroll position carries over unchanged, which matches because both controls now use
        ' the same zoom.
        eventCtrl.graphScrollBar.Value = Me.graphScrollBar.Value
        eventCtrl.refreshView()
        ' Handing the original graph control back must happen here; otherwise the timeline keeps
        ' drawing through this window's disposed control.
        eventTimeline.eventTimeLineGraphObject = graphObjectBuffer
        isFormClosing = True
    End Sub

    Private Sub EventTimeLineSetting_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If Not fInputpropertyCtrl Then
            With Me.EventTimeLineGraphObject

                ' Ctrl+C and Ctrl+V go to the graph control, while Ctrl+Z and Ctrl+Y only run when
                ' the matching stack is non-empty, since runUndo and runRedo read the last element
                ' without checking.
                If e.Control Then
                    If e.KeyCode = Keys.C Then
                        .runCopyCommand()
                    ElseIf e.KeyCode = Keys.V Then
                        .runPasteCommand()
                    ElseIf e.KeyCode = Keys.Z Then
                        If canUndo() Then
                            runUndo()
                        End If
                    ElseIf e.KeyCode = Keys.Y Then
                        If canRedo() Then
                            runRedo()
                        End If
                    End If
                ElseIf e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
                    .runDeleteCommand(Nothing, True)
                ElseIf e.KeyCode = Keys.Escape Then
                    ' Escape drops both the single selection (-1 means none) and any range
                    ' selection, and empties the property panel.
                    .selectObjectId = -1
                    .clearRangeSelectInfo()
                    Me.EventObjectPropertyControl.clearObjectProperty()
                End If
            End With
        End If

        ' Redraws after every key, which also makes an undo visible, since runUndo does not
        ' refresh on its own.
        Me.refreshView()
    End Sub

    Private Sub EventTimeLineSetting_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        EventTimeLineGraphObject.Refresh()
        ' Keeps the time-move buttons aligned to the graph area after the graph control resizes.
        updateContaintsLocation()
    End Sub

    Private Sub setSimulateColor(col As Color)
        simulateCurrentColor = col
    End Sub

    Private Sub grabProgramPanel_paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' Draws a black box with the dragged command's name; nothing is painted while the panel is
        ' hidden.
        If Me.grabProgramPanel.Visible Then
            g.FillRectangle(Brushes.Black, g.VisibleClipBounds)
            g.DrawString(Def.RdmCommandName(grabProgramId), ft, Brushes.White, 50 * main.windowWidthMag, 10 * main.windowHeightMag)
        Else
            Return
        End If
    End Sub

    Public Sub refreshView()
        ' Raising the contents flag first makes the graph control redraw its contents and not just
        ' its frame.
        Me.EventTimeLineGraphObject.setContentsDrawFlag(True)
        Me.EventTimeLineGraphObject.refreshView()
    End Sub

    Private Sub editEndButton_Click(sender As System.Object, e As System.EventArgs) Handles editEndButton.Click
        Me.Close()
    End Sub

    Private Sub graphScrollBar_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs) Handles graphScrollBar.Scroll
        ' Both the timeline and this window's graph control get the new position so they stay in
        ' step; NewValue is used because Value may not be updated yet during Scroll.
        eventTimeline.setGraphScrollBarValue(e.NewValue, graphScrollBar.Maximum)
        EventTimeLineGraphObject.setGraphScrollBarValue(e.NewValue, graphScrollBar.Maximum)
        refreshView()
    End Sub

    Private Sub TimePatternButton_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles TimePatternButton_0.CheckedChanged, _
                                                                                        TimePatternButton_1.CheckedChanged, _
                                                                                        TimePatternButton_2.CheckedChanged, _
                                                                                        TimePatternButton_3.CheckedChanged, _
                                                                                        TimePatternButton_4.CheckedChanged, _
                                                                                        TimePatternButton_5.CheckedChanged, _
                                                                                        TimePatternButton_6.CheckedChanged, _
                                                                                        TimePatternButton_7.CheckedChanged, _
                                                                                        TimePatternButton_8.CheckedChanged, _
                                                                                        TimePatternButton_9.CheckedChanged, _
                                                                                        TimePatternButton_10.CheckedChanged, _
                                                                                        TimePatternButton_11.CheckedChanged

        Dim name As String = CType(sender, RadioButton).Name

        Dim newStartTime As Integer
        Dim newIndex As Integer
        Dim currentCircleStartTime As Integer
        Dim backUpIndex As Integer = -1
        Dim newCircleTime As Integer
        Dim newMaginification As Integer
        Dim magParam As Double
        ' The magnification index is the number after the underscore in the button name, for
        ' example 6 from "TimePatternButton_6".
        newMaginification = CInt(name.Split("_"c)(1))
        backUpIndex = -1
        ' Read before circleTime changes so it is the view start under the old zoom; option 0
        ' below keeps the view anchored at this time.
        currentCircleStartTime = getCircleStartTime()
        newCircleTime = Common.getCircleTime(newMaginification, time_punc)
        Dim optionMode As Integer = 0
        Dim selectObjectIndex As Integer = 0
        Dim unredoParam As UnRedoObject = New UnRedoObject
        Dim tmpSelectObjIndex As Integer = 0
        Dim selectObjectStartTime As Integer = 0
        Dim selectObjectEndTime As Integer = 0
        ' backUpIndex stays -1 on the first pattern selection, which later prevents an undo entry
        ' for the initial zoom.
        If activeTimePatternButtonName IsNot Nothing Then
            backUpIndex = CInt(activeTimePatternButtonName.Split("_"c)(1))
        End If

        ' Choosing the pattern that is already active yields the same circle time and does
        ' nothing.
        If circleTime <> newCircleTime Then
            ' With a selection, the user picks an anchor: option 1 scrolls to the selection's
            ' start, option 2 to its end, and 0 keeps the current view start. For a range, the
            ' first and last entries of rangeObjectList give the start and end.
            If (Me.EventTimeLineGraphObject.selectObjectId > -1) Or (Me.EventTimeLineGraphObject.rangeObjectList.Count > 0) Then
                Using optionWindow As New TimePatternOptionWindow
                    optionWindow.StartPosition = FormStartPosition.CenterParent
                    optionWindow.ShowDialog()
                    optionMode = optionWindow.getOptionMode()
                    With eventTimeline
                        If Me.EventTimeLineGraphObject.selectObjectId > -1 Then
                            selectObjectStartTime = .eventObjectList(Me.EventTimeLineGraphObject.selectObjectId).StartTime
                            selectObjectEndTime = .eventObjectList(Me.EventTimeLineGraphObject.selectObjectId).EndTime
                        Else
                            selectObjectStartTime = .eventObjectList(Me.EventTimeLineGraphObject.rangeObjectList(0)).StartTime
                            selectObjectEndTime = .eventObjectList(Me.EventTimeLineGraphObject.rangeObjectList(Me.EventTimeLineGraphObject.rangeObjectList.Count - 1)).EndTime
                        End If
                    End With
                End Using
            End If
            activeTimePatternButtonName = CType(sender, RadioButton).Name
            circleTime = Common.getCircleTime(newMaginification, time_punc)
            newObjectLength = circleTime / 24
            ms_width = circleTime / 360
            ' Scroll units are quarter circles. Example: timeline_end 40000 and circleTime 4000
            ' give (40000 - 4000) / 1000 = 36 positions.
            graphScrollBar.Maximum = (timeline_end - circleTime) / (circleTime / 4)
            Select Case optionMode
                Case 1
                    ' Assigning the Double quotient to an Integer rounds, and the check below
                    ' turns that into a floor. Example with quarter 1000: a start of 2700 gives
                    ' 2.7, rounded to 3, and 3000 > 2700 so it becomes 2; a start of 2500 rounds
                    ' to 2 and stays.
                    tmpSelectObjIndex = selectObjectStartTime / (circleTime / 4)
                    If tmpSelectObjIndex * (circleTime / 4) > selectObjectStartTime Then
                        tmpSelectObjIndex = tmpSelectObjIndex - 1
                    End If
                    If tmpSelectObjIndex < 0 Then
                        tmpSelectObjIndex = 0
                    End If
                    ' Clamped so the view never starts beyond the last full circle of the
                    ' timeline.
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, tmpSelectObjIndex)
                Case 2
                    tmpSelectObjIndex = selectObjectEndTime / (circleTime / 4)
                    If tmpSelectObjIndex * (circleTime / 4) > selectObjectEndTime Then
                        tmpSelectObjIndex = tmpSelectObjIndex - 1
                    End If
                    If tmpSelectObjIndex < 0 Then
                        tmpSelectObjIndex = 0
                    End If
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, tmpSelectObjIndex)
                Case 0
                    ' Example: an old view start of 8000 under a new quarter of 500 gives scroll
                    ' value 16, capped at Maximum.
                    tmpSelectObjIndex = currentCircleStartTime / (circleTime / 4)
                    graphScrollBar.Value = Math.Min(graphScrollBar.Maximum, tmpSelectObjIndex)
            End Select

            ' Scroll arrows and page clicks both move one quarter circle.
            graphScrollBar.SmallChange = 1
            graphScrollBar.LargeChange = 1
            graphScrollBar.Refresh()
            EventTimeLineGraphObject.setMs_width(ms_width)
            EventTimeLineGraphObject.setCircleTime(circleTime)
            EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
            Me.refreshView()
            ' Entries store the old and new magnification indexes so
            ' runChangeCircleTimeUnRedoCommand can check either button again; none are added while
            ' an undo or redo is being applied.
            If (backUpIndex <> -1) And fRunUnRedo = False Then
                unredoParam.controlType = 0
                unredoParam.parameterBuffer.Add(backUpIndex)
                unredoParam.parameterBuffer.Add(newMaginification)
                addUndoObject(unredoParam)
            End If
        End If
    End Sub

    Private Function getCircleStartTime() As Integer
        ' Example: scroll value 3 with circleTime 4000 starts the view at 3 * 1000 = 3000.
        Return Me.graphScrollBar.Value * (circleTime / 4)
    End Function

    Public Sub clearObjectProperty()
        EventObjectPropertyControl.clearObjectProperty()
    End Sub

    Private Sub updateEventProgramListBox()
        ' Shows the first command highlighted and sizes the panel for exactly three rows, which
        ' limits the rows that mouse down can hit.
        listSelectedIndex = 0
        EventProgramListPanel.Height = 3 * LIST_HEIGHT
    End Sub

    Private Sub EventProgramListPanel_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles EventProgramListPanel.Paint
        Dim g As Graphics = e.Graphics
        Using ft As New Font("MS UI Gothic", 9)
        ' Background first, then the selection bar, then the text, so the selected row's white
        ' text sits on the blue bar.
        g.FillRectangle(Brushes.LightGray, 0, 0, g.ClipBounds.Width, g.ClipBounds.Height)
        If (listSelectedIndex <> -1) Then
            Using selBrush As New SolidBrush(Color.FromArgb(51, 153, 255))
                g.FillRectangle(selBrush, 0, listSelectedIndex * LIST_HEIGHT, g.ClipBounds.Width, LIST_HEIGHT)
            End Using
        End If

        For i As Integer = 0 To 2
            If i = listSelectedIndex Then
                g.DrawString(Def.RdmCommandName(i), ft, Brushes.White, 3, 1 + i * LIST_HEIGHT)
            Else
                g.DrawString(Def.RdmCommandName(i), ft, Brushes.Black, 3, 1 + i * LIST_HEIGHT)
            End If
        Next
        End Using
    End Sub

    Private Sub EventProgramListPanel_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseDown
        ' Integer division maps the click to a row. Example: with 12-pixel rows, Y = 30 gives row
        ' 2.
        grabProgramId = e.Y \ LIST_HEIGHT
        If grabProgramId = -1 Then
            Return
        End If
        listSelectedIndex = grabProgramId
        ' Starts a drag: the row becomes selected, and the property panel shows the command
        ' read-only with a 10-unit length, matching the length used when the object is placed.
        Cursor.Current = Cursors.Hand
        isGrabProgram = True
        Dim index As Integer = 10
        If (index < 0) Then
            index = 0
        End If
        index = index \ 10

        EventObjectPropertyControl.setReadOnlyObjectProperty("-", "-", Common.timeCodeIntegerToString(10, time_punc, "H:m:s", False), Def.RdmCommandName(grabProgramId))
        EventProgramListPanel.Refresh()
    End Sub

    Private Sub EventProgramListPanel_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseMove
        ' Mouse moves are handled here, on the list panel, during a drag, because the control that
        ' got the button press keeps the mouse capture; the cursor is converted into graph-area
        ' coordinates.
        If Not isGrabProgram Then
            Return
        End If
        Dim pt As New Point
        pt = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        Dim rect As New Rectangle

        rect = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)
        If isGrabProgram Then
            If rect.Contains(pt) Then
                Dim magParam As Double = ms_width
                Dim magParam2 As Double = magParam / 2
                ' Inside the graph area the graph control turns the cursor point into an offset
                ' from the view start, stored in indexOfTimeLine.
                EventTimeLineGraphObject.updateIndexOfTimeLine(pt)
                Me.refreshView()
            Else
                ' Outside the graph area the offset resets to 0; a drop there is not placed.
                EventTimeLineGraphObject.indexOfTimeLine = 0
            End If
        End If
        ' Shows the absolute drop time, which is the view start plus the offset.
        activeTimelineLabel.Text = Common.timeCodeIntegerToString(EventTimeLineGraphObject.getCircleStartTime + EventTimeLineGraphObject.indexOfTimeLine, time_punc, "H:m:s:f", False)

        If isGrabProgram Then
            grabProgramPanel.Visible = True
            ' The floating panel follows the cursor in this form's coordinates and is brought to
            ' the front so the graph control does not cover it.
            grabProgramPanel.Location = Me.PointToClient(Cursor.Position)
            grabProgramPanel.BringToFront()
        End If
    End Sub

    Private Sub EventProgramListPanel_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles EventProgramListPanel.MouseUp
        ' Ends the drag visuals before placing, so a drop outside the graph area also clears them.
        grabProgramPanel.Visible = False
        Cursor.Current = Cursors.Default
        Dim pt As New Point
        pt = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        Dim rect As New Rectangle

        rect = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)
        ' The drop test in addEventTimeLineObject uses the same graphAreaPanel bounds.
        addEventTimeLineObject()
    End Sub

    Public Sub addEventTimeLineObject()
        If Not isGrabProgram Then
            isGrabProgram = False
            Return
        End If
        Dim ptr As New Point
        ' The cursor is tested against the graph area's own client rectangle, so only drops over
        ' the visible graph create an object.
        ptr = EventTimeLineGraphObject.graphAreaPanel.PointToClient(Cursor.Position)
        Dim rect As New Rectangle
        rect = New Rectangle(0, 0, EventTimeLineGraphObject.graphAreaPanel.Width, EventTimeLineGraphObject.graphAreaPanel.Height)
        Dim addResult As Integer
        ' The start time uses the last indexOfTimeLine from mouse move, so a drop point equals the
        ' time last shown in activeTimelineLabel.
        Dim startTime As Integer = EventTimeLineGraphObject.getCircleStartTime + EventTimeLineGraphObject.indexOfTimeLine
        If rect.Contains(ptr) Then
            Dim length As Integer = 10
            Dim name As String = Def.RdmCommandName(grabProgramId)
            If length <= 0 Then
                Common.showOkDialog("エラー", "配置しようとしたパターンにはパターンデータが存在しません。")
            Else
                ' The new object spans 10 time units from the drop time and takes the command name
                ' and row id as its type.
                Dim obj As Object = New RdmEventObject(startTime, startTime + length, name, grabProgramId)
                ' A result of 1 means the slot is already taken and 2 means the object limit is
                ' reached; the message for 2 quotes 512, the same limit shown by
                ' updatePatternObjectNumLabel.
                addResult = eventTimeline.addEventObject(obj, True)
                If addResult = 1 Then
                    Common.showOkDialog("エラー", "すでにオブジェクトが存在するため配置出来ませんでした。")
                ElseIf addResult = 2 Then
                    Common.showOkDialog("エラー", "設定可能な最大数[" & 512 & "]を超えています。")
                End If
            End If
        End If
        ' Cleared on every path so a later mouse up without a new press places nothing.
        isGrabProgram = False
    End Sub

    Public Sub setObjectProperty(obj As RdmEventObject, index As Integer)
        ' The display name comes from the type of the object stored at index in the timeline list,
        ' not from obj.
        EventObjectPropertyControl.setObjectProperty(obj, eventTimeline, index, Def.RdmCommandName(CInt(eventTimeline.eventObjectList(index).Type)))
    End Sub

    Public Sub updateContaintsLocation()
        If main Is Nothing Then Return
        Dim oldPos As Point
        Dim newPos As Point
        oldPos = EventTimeLineGraphObject.Location
        newPos = New Point(oldPos.X, oldPos.Y)
        ' The graph area's offset inside the graph control is added so the buttons line up with
        ' the drawable area. Example: control top 72, area top 20, button height 23 and
        ' magnification 1 put both buttons at Y = 92 - 25 = 67.
        newPos.X += EventTimeLineGraphObject.graphAreaPanel.Location.X
        newPos.Y += EventTimeLineGraphObject.graphAreaPanel.Location.Y
        rightTimeMoveButton.Location = New Point(rightTimeMoveButton.Location.X, newPos.Y - (rightTimeMoveButton.Height + 2 * main.windowHeightMag))
        leftTimeMoveButton.Location = New Point(leftTimeMoveButton.Location.X, newPos.Y - (rightTimeMoveButton.Height + 2 * main.windowHeightMag))

    End Sub

    Private Sub rightTimeMoveButton_Click(sender As System.Object, e As System.EventArgs) Handles rightTimeMoveButton.Click
        ' One click moves four quarter circles, which is one full circle, and is clamped at
        ' Maximum. Example: value 34 with Maximum 36 goes to 36, not 38.
        If graphScrollBar.Value < graphScrollBar.Maximum - 4 Then
            graphScrollBar.Value += 4
        Else
            graphScrollBar.Value = graphScrollBar.Maximum
        End If
        EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        refreshView()
    End Sub

    Private Sub leftTimeMoveButton_Click(sender As System.Object, e As System.EventArgs) Handles leftTimeMoveButton.Click
        ' The same full-circle step toward the start, clamped at 0.
        If graphScrollBar.Value > 4 Then
            graphScrollBar.Value -= 4
        Else
            graphScrollBar.Value = 0
        End If
        EventTimeLineGraphObject.setGraphScrollBarValue(graphScrollBar.Value, graphScrollBar.Maximum)
        refreshView()
    End Sub

    Private Sub SimulationControlPanel_bButtonClick(sender As System.Object, e As System.EventArgs)
        refreshView()
    End Sub

    Private Sub stopSimulateTimer(Optional ByVal flag As Boolean = False)
        ' Disposing the timer first ends the ticks before the flags and colours are reset.
        If simulationTimer IsNot Nothing Then
            simulationTimer.Dispose()
            simulationTimer = Nothing
        End If
        switchSimulateControl(True)
        isSimulate = False
        ' Each group program timeline in main gets its fade state turned off and its first fade
        ' colour reset.
        For i As Integer = 0 To eventCtrl.main.groupProgramTimeLineList.Count - 1
            eventCtrl.main.groupProgramTimeLineList(i).updateColorObjectFadeParameter(False)
            eventCtrl.main.groupProgramTimeLineList(i).resetFirstFadeColor()
        Next
        refreshView()
    End Sub

    Private Sub switchSimulateControl(ByVal flag As Boolean)
        ' Disabling these controls during simulation keeps zoom, scrolling and closing fixed while
        ' it runs; passing True turns them back on.
        TimePatternButton_0.Enabled = flag
        TimePatternButton_1.Enabled = flag
        TimePatternButton_2.Enabled = flag
        TimePatternButton_3.Enabled = flag
        TimePatternButton_4.Enabled = flag
        TimePatternButton_5.Enabled = flag
        TimePatternButton_6.Enabled = flag
        TimePatternButton_7.Enabled = flag
        TimePatternButton_8.Enabled = flag
        TimePatternButton_9.Enabled = flag
        graphScrollBar.Enabled = flag
        editEndButton.Enabled = flag
    End Sub

    Private Sub setSimulateStartStatus(Optional ByVal fStart As Boolean = True)
    End Sub

    Private Sub SimulationControlPanel_toStartButtonClick(sender As System.Object, e As System.EventArgs)
    End Sub

    Private Sub backgroundWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorker.DoWork
    End Sub

    Private Sub backgroundWorker_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted
        ' Runs on the UI thread once the worker ends, closing the progress window opened by
        ' openCommunicationWindow.
        closeCommunicationWindow()
    End Sub

    Private Sub openCommunicationWindow()
        My.Forms.CommunicationWindow = New CommunicationWindow()
        My.Forms.CommunicationWindow.StartPosition = FormStartPosition.CenterParent
        ' ShowDialog blocks until closeCommunicationWindow closes the window when the worker
        ' completes.
        My.Forms.CommunicationWindow.ShowDialog(Me)
    End Sub

    Private Sub closeCommunicationWindow()
        My.Forms.CommunicationWindow.Dispose()
        My.Forms.CommunicationWindow.Close()
        My.Forms.CommunicationWindow = Nothing
        ' If the start went through without error, the simulation start status is applied;
        ' otherwise the timer is stopped and the controls are re-enabled.
        If fSimulateStartNoError Then
            setSimulateStartStatus(True)
        Else
            stopSimulateTimer()
        End If
    End Sub

    Private Sub simulateResetButton_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub editCancelButton_Click(sender As System.Object, e As System.EventArgs) Handles editCancelButton.Click

        ' Only OK restores the data; any other answer leaves the edits in place and keeps the
        ' window open.
        Dim result As DialogResult = Common.showOkCancelDialog("", "編集した内容をキャンセルします。宜しいですか？")

        If result = Windows.Forms.DialogResult.OK Then
            ' Selection is cleared before the list is replaced so no selection index points into
            ' the discarded objects.
            eventTimeline.clearSelectInfo()
            eventTimeline.eventObjectList.Clear()
            ' New objects are built from the snapshot rather than inserting the snapshot objects,
            ' so the snapshot is unchanged by any further use of the live list.
            For t As Integer = 0 To eventTimeLineEventObjectBackUp.Count - 1
                Dim obj As Object = Nothing
                obj = New RdmEventObject(eventTimeLineEventObjectBackUp(t))
                If obj IsNot Nothing Then
                    eventTimeline.eventObjectList.Add(obj)
                End If
            Next
            eventTimeline.eventLoopList.Clear()
            For lp1 As Integer = 0 To eventLoopListBackup.Count - 1
                Dim objectList As New List(Of Integer)
                For lp2 As Integer = 0 To eventLoopListBackup(lp1).Count - 1
                    objectList.Add(eventLoopListBackup(lp1)(lp2))
                Next
                If objectList.Count > 0 Then
                    eventTimeline.eventLoopList.Add(objectList)
                End If
            Next
            ' Closing then runs FormClosing, which hands the original graph control back to the
            ' timeline.
            Me.Close()
        Else
            Return
        End If
    End Sub

    '*******************************************UndoRedo処理***************************************'
    Public Sub runUndo(Optional ByVal fAddRedo As Boolean = True)

        ' Takes the newest entry and applies it through the handler for its controlType; the
        ' handler returns the inverse, which goes onto redoList unless fAddRedo is False. The
        ' caller must make sure undoList is not empty.
        Dim tmpUndoObj As UnRedoObject = undoList(undoList.Count - 1)
        Dim redoObj As UnRedoObject = Nothing
        ' Set before applying so that handlers re-entered by the command, such as the zoom change
        ' handler, add no undo entry.
        fRunUnRedo = True
        ' Selection and the property panel are cleared first because applying an entry can remove
        ' or reorder objects that selection indices point to.
        eventTimeline.clearSelectInfo()
        clearObjectProperty()
        Select Case tmpUndoObj.controlType
            Case 0
                redoObj = runChangeCircleTimeUnRedoCommand(tmpUndoObj)

            Case 1
                redoObj = runEventSetObjectUnRedoCommand(tmpUndoObj)

            Case 2
                redoObj = runEventRemoveObjectUnRedoCommand(tmpUndoObj)

            Case 3
                redoObj = runEventChangePropertyUnRedoCommand(tmpUndoObj)

            Case 4
                redoObj = runEventMouseCtrlUnRedoCommand(tmpUndoObj)

            Case 5
                redoObj = runAddLoopUnRedoCommand(tmpUndoObj)

            Case 6
                redoObj = runRemoveLoopUnRedoCommand(tmpUndoObj)
        End Select
        ' Remove by reference takes out the applied entry, which is the last one.
        undoList.Remove(tmpUndoObj)
        If fAddRedo AndAlso redoObj IsNot Nothing Then
            redoList.Add(redoObj)
        End If
        fRunUnRedo = False
    End Sub

    Public Sub runRedo()
        ' Mirrors runUndo: the newest redo entry is applied, its inverse always goes back onto
        ' undoList, and the view is redrawn here. The caller must make sure redoList is not empty.
        Dim tmpRedoObj As UnRedoObject = redoList(redoList.Count - 1)
        Dim undoObj As New UnRedoObject
        fRunUnRedo = True
        eventTimeline.clearSelectInfo()
        clearObjectProperty()
        Select Case tmpRedoObj.controlType
            Case 0
                undoObj = runChangeCircleTimeUnRedoCommand(tmpRedoObj)

            Case 1
                undoObj = runEventSetObjectUnRedoCommand(tmpRedoObj)

            Case 2
                undoObj = runEventRemoveObjectUnRedoCommand(tmpRedoObj)

            Case 3
                undoObj = runEventChangePropertyUnRedoCommand(tmpRedoObj)

            Case 4
                undoObj = runEventMouseCtrlUnRedoCommand(tmpRedoObj)

            Case 5
                undoObj = runAddLoopUnRedoCommand(tmpRedoObj)

            Case 6
                undoObj = runRemoveLoopUnRedoCommand(tmpRedoObj)
        End Select
        redoList.Remove(tmpRedoObj)
        If undoObj IsNot Nothing Then
            undoList.Add(undoObj)
        End If
        fRunUnRedo = False
        refreshView()
    End Sub

    Public Sub addUndoObject(ByVal obj As UnRedoObject)
        ' Keeps at most 30 entries by dropping the oldest; any new user action empties the redo
        ' stack, since redo entries only fit the state before it.
        undoList.Add(obj)
        If undoList.Count > 30 Then
            undoList.RemoveAt(0)
        End If
        redoList.Clear()
    End Sub

    Public Function canUndo() As Boolean
        Return undoList.Count > 0
    End Function

    Public Function canRedo() As Boolean
        Return redoList.Count > 0
    End Function

    Public Function runChangeCircleTimeUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        'タイムラインの表示倍率を変更
        Dim result As New UnRedoObject
        ' The buffer holds the previous and the new magnification index. Example: [6, 3] checks
        ' TimePatternButton_6 and returns [3, 6], so redo checks button 3 again.
        Dim currentIndex As Integer = unredoObj.parameterBuffer(0)
        Dim newIndex As Integer = unredoObj.parameterBuffer(1)
        result.controlType = 0
        result.parameterBuffer.Add(newIndex)
        result.parameterBuffer.Add(currentIndex)

        ' Checking the button runs TimePatternButton_CheckedChanged, which does the actual zoom
        ' change; fRunUnRedo keeps that handler from adding an entry.
        Dim radioButtons() As Control = Me.Controls.Find("TimePatternButton_" & currentIndex, True)
        CType(radioButtons(0), RadioButton).Checked = True
        refreshView()
        Return result
    End Function

    Public Function runEventSetObjectUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        'カウンタ初期化
        Dim counter As Integer = 0
        ' Entries of type 1 are undone by removing their objects. The buffer holds one object
        ' index per buffered object, then the loop count, then for each loop its member count
        ' followed by the members.
        Dim numOfLoop As Integer
        Dim numOfObject As Integer
        Dim loopId As Integer
        Dim objectIndex As Integer
        Dim result As New UnRedoObject
        Dim tmpIndex As Integer
        'リドゥー情報を作成する。
        result.controlType = 2
        ' The inverse, type 2, keeps the same objects and indexes plus a snapshot of the current
        ' loops, so redo can add the objects back and restore those loops.
        result.objectBuffer.AddRange(unredoObj.objectBuffer)
        With eventTimeline
            For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
                result.parameterBuffer.Add(unredoObj.parameterBuffer(lp1))
            Next
            result.parameterBuffer.Add(.eventLoopList.Count)
            For lp1 As Integer = 0 To .eventLoopList.Count - 1
                result.parameterBuffer.Add(.eventLoopList(lp1).Count)
                For lp2 As Integer = 0 To .eventLoopList(lp1).Count - 1
                    result.parameterBuffer.Add(.eventLoopList(lp1)(lp2))
                Next
            Next
        End With
        ' Removal walks from the last stored index to the first, so if the indexes are in
        ' ascending order, removing one does not shift those still to be removed. counter ends
        ' equal to the object count, pointing at the loop data.
        For lp1 As Integer = unredoObj.objectBuffer.Count - 1 To 0 Step -1
            eventTimeline.removeEventObject(unredoObj.parameterBuffer(lp1), False, True)
            counter += 1
        Next
        '再構成したオブジェクト情報からループ情報を書き戻し
        eventTimeline.eventLoopList.Clear()
        ' The value read into loopId is the member count of that loop. Example: after two indexes
        ' [4, 7], the tail [1, 2, 4, 7] rebuilds one loop with members 4 and 7.
        numOfLoop = unredoObj.parameterBuffer(counter)
        counter += 1
        For loopCnt As Integer = 0 To numOfLoop - 1
            loopId = unredoObj.parameterBuffer(counter)
            counter += 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))
            For objCnt As Integer = 0 To loopId - 1
                eventTimeline.eventLoopList(loopCnt).Add(unredoObj.parameterBuffer(counter))
                counter += 1
            Next
        Next
        ' The list is re-sorted after the changes so later index-based lookups match the order the
        ' timeline expects.
        eventTimeline.fSort = True
        eventTimeline.sortEventObjectList()
        Return result
    End Function

    Public Function runEventRemoveObjectUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        ' Entries of type 2 are undone by adding their objects back. The layout matches type 1:
        ' object indexes, then loop count, then each loop's member count and members; the inverse
        ' is type 1.
        Dim counter As Integer
        Dim numOfLoop As Integer
        Dim numOfObject As Integer
        Dim loopId As Integer
        Dim objectIndex As Integer
        Dim result As New UnRedoObject
        Dim loopList As New List(Of List(Of Integer))
        Dim selectNameList As New List(Of Integer)
        'カウンタ初期化
        counter = 0
        'リドゥー情報を作成する。
        result.controlType = 1
        result.objectBuffer.AddRange(unredoObj.objectBuffer)
        objectIndex = 0

        With eventTimeline
            For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
                result.parameterBuffer.Add(unredoObj.parameterBuffer(lp1))
            Next
            result.parameterBuffer.Add(.eventLoopList.Count)
            For lp1 As Integer = 0 To .eventLoopList.Count - 1
                result.parameterBuffer.Add(.eventLoopList(lp1).Count)
                For lp2 As Integer = 0 To .eventLoopList(lp1).Count - 1
                    result.parameterBuffer.Add(.eventLoopList(lp1)(lp2))
                Next
            Next
        End With

        'オブジェクトを追加する。
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            ' Objects are added through addEventObject rather than inserted at their old indexes;
            ' the sort below puts them in order.
            eventTimeline.addEventObject(unredoObj.objectBuffer(lp1), True)
            counter += 1
        Next

        'Uno情報からループ構造を再現する。
        eventTimeline.eventLoopList.Clear()
        ' counter now equals the object count, so it points at the loop count that follows the
        ' index block.
        numOfLoop = unredoObj.parameterBuffer(counter)
        counter += 1
        For loopCnt As Integer = 0 To numOfLoop - 1
            loopId = unredoObj.parameterBuffer(counter)
            counter += 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))
            For objCnt As Integer = 0 To loopId - 1
                eventTimeline.eventLoopList(loopCnt).Add(unredoObj.parameterBuffer(counter))
                counter += 1
            Next
        Next
        eventTimeline.fSort = True
        eventTimeline.sortEventObjectList()
        Return result
    End Function



    ''' <summary>
    ''' Entries of type 3 move objects while keeping their duration. Each object uses six slots:
    ''' index, change target, the value to apply, a companion value, then the start and end times to
    ''' keep for the inverse.
    ''' </summary>
    Public Function runEventChangePropertyUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim tmp_start_time As Integer = 0
        Dim tmp_end_time As Integer = 0
        Dim temp_counter As Integer = 0
        Dim temp_index As Integer
        Dim numOfLoop As Integer
        Dim numOfObject As Integer
        Dim loopId As Integer
        Dim objectIndex As Integer
        Dim changeTarget As Integer
        Dim result As New UnRedoObject
        Dim loopList As New List(Of List(Of Integer))
        Dim obj As Object = Nothing
        Dim counter As Integer
        Dim objectTarget As Integer
        Dim changeParameter1 As Integer
        Dim changeParameter2 As Integer
        'Eventのリドゥー情報を作成する。
        result.controlType = 3
        result.objectBuffer.AddRange(unredoObj.objectBuffer)

        objectIndex = 0
        counter = 0
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            objectTarget = unredoObj.parameterBuffer(counter + 0)
            changeTarget = unredoObj.parameterBuffer(counter + 1)
            changeParameter2 = unredoObj.parameterBuffer(counter + 2)
            changeParameter1 = unredoObj.parameterBuffer(counter + 3)
            tmp_start_time = unredoObj.parameterBuffer(counter + 4)
            tmp_end_time = unredoObj.parameterBuffer(counter + 5)
            counter += 6

            ' The inverse swaps the last two pairs, so the kept times become the values applied
            ' next time. Example: [5, 1, 100, 0, 300, 400] sets start 100, and the inverse [5, 1,
            ' 300, 400, 100, 0] sets start 300 again.
            result.parameterBuffer.Add(objectTarget)
            result.parameterBuffer.Add(changeTarget)
            result.parameterBuffer.Add(tmp_start_time)
            result.parameterBuffer.Add(tmp_end_time)
            result.parameterBuffer.Add(changeParameter2)
            result.parameterBuffer.Add(changeParameter1)

            obj = unredoObj.objectBuffer(lp1)
            'リドゥー情報作成完了
            'ChangeObjectPropertyを実行
            With obj
                ' Target 1 moves the start and shifts the end by the same amount; target 3 moves
                ' the end and shifts the start. Any other target changes nothing.
                Select Case changeTarget
                    Case 1
                        .StartTime = changeParameter2
                        .EndTime = .StartTime + .Duration

                    Case 3
                        .EndTime = changeParameter2
                        .StartTime = .EndTime - .Duration

                End Select

            End With
            obj = Nothing
        Next
        '現在のEventLoopList情報をquiqSaveする。
        result.parameterBuffer.Add(eventTimeline.eventLoopList.Count)
        For lp1 As Integer = 0 To eventTimeline.eventLoopList.Count - 1
            result.parameterBuffer.Add(eventTimeline.eventLoopList(lp1).Count)
            For lp2 As Integer = 0 To eventTimeline.eventLoopList(lp1).Count - 1
                result.parameterBuffer.Add(eventTimeline.eventLoopList(lp1)(lp2))
            Next
        Next

        'Unoデータよりループデータを再構成
        numOfLoop = unredoObj.parameterBuffer(counter)
        counter += 1
        For lp1 As Integer = 0 To numOfLoop - 1
            loopList.Add(New List(Of Integer))
            numOfObject = unredoObj.parameterBuffer(counter)
            counter += 1
            For lp2 As Integer = 0 To numOfObject - 1
                loopList(lp1).Add(unredoObj.parameterBuffer(counter))
                counter += 1
            Next
        Next

        If eventTimeline IsNot Nothing Then
            ' Moving start times can change the order, so the list is re-sorted before the new
            ' positions are looked up.
            eventTimeline.fSort = True
            eventTimeline.sortEventObjectList()
        End If


        'Undo情報のループ格納用の配列を再構成する。
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            'Undo情報のオブジェクト番号を最新のindexに更新
            result.parameterBuffer(6 * lp1 + 0) = eventTimeline.eventObjectList.IndexOf(unredoObj.objectBuffer(lp1))
        Next

        '再構成したオブジェクト情報からループ情報を書き戻し
        eventTimeline.eventLoopList.Clear()
        For lp1 As Integer = 0 To loopList.Count - 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))
            For lp2 As Integer = 0 To loopList(lp1).Count - 1
                eventTimeline.eventLoopList(lp1).Add(loopList(lp1)(lp2))
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Entries of type 4 set explicit start and end times on objects found by index. Each object
    ''' uses seven slots: index, start, other start, end, other end, then two more values.
    ''' </summary>
    Public Function runEventMouseCtrlUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim loopCount As Integer
        'カウンタ初期化
        Dim counter As Integer
        Dim tmp_start_time As Integer
        Dim numOfObject As Integer
        Dim temp_index As Integer
        Dim objectIndex As Integer
        Dim numOfLoop As Integer
        Dim loopId As Integer
        Dim duration As Integer
        Dim result As New UnRedoObject
        Dim oldObjectList As New List(Of Object)
        Dim loopList As New List(Of List(Of Integer))
        Dim fixObjectIndex As New List(Of Integer)
        Dim tmp_end_time As Integer
        Dim objectTarget As Integer
        Dim changeParameter1 As Integer
        Dim changeParameter2 As Integer
        result.controlType = 4
        result.objectBuffer.AddRange(unredoObj.objectBuffer)
        counter = 0
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            objectTarget = unredoObj.parameterBuffer(counter + 0)
            changeParameter2 = unredoObj.parameterBuffer(counter + 2)
            tmp_start_time = unredoObj.parameterBuffer(counter + 1)
            changeParameter1 = unredoObj.parameterBuffer(counter + 4)
            tmp_end_time = unredoObj.parameterBuffer(counter + 3)
            temp_index = unredoObj.parameterBuffer(counter + 5)
            duration = unredoObj.parameterBuffer(counter + 6)
            counter += 7
            'Undo情報にさらに情報を追加していく。
            result.parameterBuffer.Add(objectTarget)
            result.parameterBuffer.Add(changeParameter2)
            result.parameterBuffer.Add(tmp_start_time)
            result.parameterBuffer.Add(changeParameter1)
            result.parameterBuffer.Add(tmp_end_time)
            result.parameterBuffer.Add(duration)
            result.parameterBuffer.Add(temp_index)
            ' Duration is recomputed from the new span so later duration-keeping moves of type 3
            ' use it.
            With eventTimeline.eventObjectList(objectTarget)
                .StartTime = tmp_start_time
                .EndTime = tmp_end_time
                .Duration = .EndTime - .StartTime
            End With
        Next

        result.parameterBuffer.Add(eventTimeline.eventLoopList.Count)
        For lp1 As Integer = 0 To eventTimeline.eventLoopList.Count - 1
            result.parameterBuffer.Add(eventTimeline.eventLoopList(lp1).Count)
            For lp2 As Integer = 0 To eventTimeline.eventLoopList(lp1).Count - 1
                result.parameterBuffer.Add(eventTimeline.eventLoopList(lp1)(lp2))
            Next
        Next

        ' The loop layout stored after the 7-slot blocks is read before sorting and written back
        ' at the end, just as in the type 3 handler.
        numOfLoop = unredoObj.parameterBuffer(counter)
        counter += 1

        For lp1 As Integer = 0 To numOfLoop - 1
            loopList.Add(New List(Of Integer))
            loopCount = unredoObj.parameterBuffer(counter)
            counter += 1
            For lp2 As Integer = 0 To loopCount - 1
                loopList(lp1).Add(unredoObj.parameterBuffer(counter))
                counter += 1
            Next
        Next
        With eventTimeline
            .fSort = True
            .sortEventObjectList()
        End With

        ' After sorting, each buffered object is looked up again so that the first slot of every
        ' 7-slot block in the inverse holds that object's current position.
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            fixObjectIndex.Add(eventTimeline.eventObjectList.IndexOf(unredoObj.objectBuffer(lp1)))
        Next
        For lp1 As Integer = 0 To unredoObj.objectBuffer.Count - 1
            'Undo情報のオブジェクト番号を最新のindexに更新
            result.parameterBuffer((7 * lp1) + 0) = fixObjectIndex(lp1)
        Next
        eventTimeline.eventLoopList.Clear()
        For lp1 As Integer = 0 To loopList.Count - 1
            eventTimeline.eventLoopList.Add(New List(Of Integer))
            For lp2 As Integer = 0 To loopList(lp1).Count - 1
                eventTimeline.eventLoopList(lp1).Add(loopList(lp1)(lp2))
            Next
        Next
        Return result
    End Function

    Public Function runAddLoopUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        ' Entries of type 5 are undone by deleting the loop at the index in the first slot; the
        ' same buffer becomes a type 6 entry that can put the loop back.
        Dim deleteLoopIndex As Integer
        Dim result As New UnRedoObject
        result.controlType = 6
        result.parameterBuffer.AddRange(unredoObj.parameterBuffer)
        deleteLoopIndex = result.parameterBuffer(0)
        eventTimeline.eventLoopList.RemoveAt(deleteLoopIndex)
        Return result
    End Function

    Public Function runRemoveLoopUnRedoCommand(unredoObj As UnRedoObject) As UnRedoObject
        Dim addLoopIndex As Integer
        Dim numOfAddLoop As Integer
        Dim result As New UnRedoObject
        result.controlType = 5
        result.parameterBuffer.AddRange(unredoObj.parameterBuffer)
        ' The buffer holds the loop index, its member count, then the members. Example: [1, 2, 4,
        ' 7] inserts a loop at position 1 holding 4 and 7; the type 5 inverse deletes it again.
        addLoopIndex = unredoObj.parameterBuffer(0)
        eventTimeline.eventLoopList.Insert(addLoopIndex, New List(Of Integer))
        numOfAddLoop = result.parameterBuffer(1)
        For i As Integer = 0 To numOfAddLoop - 1
            eventTimeline.eventLoopList(addLoopIndex).Add(unredoObj.parameterBuffer(2 + i))
        Next
        Return result
    End Function
    '*******************************************UndoRedo処理***************************************'

    Public Sub updateEventObjectName()
        ' Names every MESSAGE, VALUE or BOTH object after its type; objects of any other type keep
        ' their current names.
        For lp As Integer = 0 To eventTimeline.eventObjectList.Count - 1
            With eventTimeline.eventObjectList(lp)
                Select Case .Type
                    Case RdmEvent.MESSAGE
                        .Name = "StatusMessage"

                    Case RdmEvent.VALUE
                        .Name = "Value"

                    Case RdmEvent.BOTH
                        .Name = "Both"

                End Select
            End With
        Next
    End Sub

    Public Sub updatePatternObjectNumLabel()
        If eventTimeline IsNot Nothing Then
            ' Shows the timeline's object total out of 512; the label is left empty when no
            ' timeline is set.
            PatternObjectNumLabel.Text = "スケジュール内オブジェクト情報 " & eventTimeline.objectTotalNum & "/" & 512
        Else
            PatternObjectNumLabel.Text = ""
        End If
    End Sub

End Class
