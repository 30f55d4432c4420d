''' <summary>
''' Holds the per-port input and output assignments, time sync, SMPTE failsafe and frame rate
''' settings, and four DMX area ranges, and turns them into byte packets and back. The input combos
''' are created in the constructor and the output controls in SetupWindow_Load; both are laid out
''' using MainForm's scale factors, and change handlers enable each port's dependent controls. Scene
''' and pattern name lists fill the input name combos, and the add, insert and remove calls together
''' with resetInputInfo, replaceInputInfo, adjustInputInfo and insertInputInfo keep each port's
''' selection on the same entry. toByteProject writes the layout that readByte loads and
''' readByteTrush skips, while toByteConvert and toByteConvertArea produce separate fixed layouts.
''' setMain must be called before the form loads.
''' </summary>
Public Class SetupWindow
#Region "定数とプライベートフィールド"
    ''' <summary>
    ''' Number of input ports and of output ports. Every per-port loop runs 0 to PORT_MAX - 1, and
    ''' the packet layouts give 4 bytes per input and 2 per output, so changing this value changes
    ''' the packet sizes.
    ''' </summary>
    Private Const PORT_MAX As Integer = 8
    ''' <summary>
    ''' Values follow the item order of each input mode combo built in SetupWindow_Load: OFF, run,
    ''' run with top priority, time sync, then the three RDM choices. The code compares
    ''' SelectedIndex against these values, so inserting an item there shifts every later value.
    ''' </summary>
    Private Enum INPUT_MODE As Integer
        OFF = 0
        SEL
        INTERRUPT
        TIME_SERVER
        RDM_MESSAGE
        RDM_SENSOR
        RDM_BOTH
    End Enum
    ''' <summary>
    ''' Matches the type combo order, 0 for scenes and 1 for patterns. It is also the type argument
    ''' of resetInputInfo, replaceInputInfo, adjustInputInfo and insertInputInfo.
    ''' </summary>
    Public Enum INPUT_SUB_MODE As Integer
        SCENE = 0
        PATTERN
    End Enum
    ''' <summary>
    ''' Follows the output mode combo item order. toByteProject, toByteConvert and readByte map
    ''' these indices to packet tags with literal numbers rather than with these names.
    ''' </summary>
    Private Enum OUTPUT_MODE As Integer
        OFF = 0
        DMX_SW
        SEL
        ERR
        PLAY
        POWER_MON
        RDM_ERROR
    End Enum
    ''' <summary>
    ''' Index of the universe combo. Universe TWO adds 512 to the channel when it is packed.
    ''' </summary>
    Private Enum OUTPUT_UNIVERSE As Integer
        ONE = 0
        TWO
    End Enum
    ''' <summary>
    ''' Compared with SmpteFailSafeModeComboBox.SelectedIndex to decide what the parameter combo
    ''' means: a frame count, a number of seconds, or no parameter.
    ''' </summary>
    Private Enum SMPTE_FAILSAFE_MODE As Integer
        FRAME_CORRECT = 0
        TIMER_OFF
        OFF
    End Enum
    ''' <summary>
    ''' Byte written for each frame rate combo index: index 0 sends 30 and index 1 sends 29.
    ''' readByte maps a byte back with Array.IndexOf, so a byte that is not in the table leaves the
    ''' combo with no selection (-1).
    ''' </summary>
    Private SmpteFrameRateTable() As Integer = {30, 29}

    ''' <summary>
    ''' Set through setMain. It supplies the width and height scale factors for every dynamic
    ''' control and the dayAcrossMode byte in toByteConvert. While it is Nothing, SetupWindow_Load
    ''' builds nothing.
    ''' </summary>
    Private main As MainForm

    ''' <summary>
    ''' An upper bound of PORT_MAX gives PORT_MAX + 1 slots, and the loops fill and read slots 0 to
    ''' PORT_MAX - 1. The input arrays are filled in the constructor but the output arrays only in
    ''' SetupWindow_Load, so any code that touches output_* arrays needs Load to have run first.
    ''' </summary>
    Private input_ModeComboBoxs(PORT_MAX) As ComboBox
    Private input_TypeComboBoxs(PORT_MAX) As ComboBox
    Private input_SelectNameComboBoxs(PORT_MAX) As ComboBox
    Private input_PlayOption(PORT_MAX) As ComboBox
    Private output_ModeComboBoxs(PORT_MAX) As ComboBox
    Private output_SelectComboBoxs(PORT_MAX) As ComboBox
    Private output_DmxUnivComboBoxs(PORT_MAX) As ComboBox
    Private output_DmxChannelNumericUpDowns(PORT_MAX) As NumericUpDown
    Private dmx_PlayModeComboBox As ComboBox
    Private dmx_ThroughModeComboBox As ComboBox
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' Names shown in the input name combos. A port's selection index i is sent as i + 1 for a
    ''' scene and as 1000 + i + 1 for a pattern, so the order of these lists is what the packets
    ''' refer to.
    ''' </summary>
    Public patternNameList As New List(Of String)
    Public sceneNameList As New List(Of String)
#End Region
    ''' <summary>
    ''' Only creates the input combo objects; their size, items and handlers are applied in
    ''' SetupWindow_Load once main is known.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        For i As Integer = 0 To PORT_MAX - 1
            input_ModeComboBoxs(i) = New ComboBox
            input_TypeComboBoxs(i) = New ComboBox
            input_SelectNameComboBoxs(i) = New ComboBox
            input_PlayOption(i) = New ComboBox()
        Next i
    End Sub
    ''' <summary>
    ''' Builds, places and wires every per-port control. It exits at once if setMain has not been
    ''' called, which leaves the output arrays empty.
    ''' </summary>
    Private Sub SetupWindow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If main Is Nothing Then
            Exit Sub
        End If

        setupTabInputCanvas.SuspendLayout()

        For i As Integer = 0 To PORT_MAX - 1
            With input_ModeComboBoxs(i)
                ' Columns are 200 units apart starting at x=105 and are scaled by main's
                ' magnification; for example, port 3 sits at (105 + 600) * windowWidthMag.
                .Size = New Size(200 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 200) * main.windowWidthMag, 80 * main.windowHeightMag)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Name = "input_ModeComboBox" & i
                .Items.Clear()
                .Items.Add("OFF")
                .Items.Add("実行")
                .Items.Add("実行(最優先)")
                .Items.Add("時刻合わせ")
                .Items.Add("RDM Message")
                .Items.Add("RDM SensorValue")
                .Items.Add("RDM Both")
                ' The selection is set before AddHandler, so this initial value does not run the
                ' mode handler.
                .SelectedIndex = 0
                AddHandler .SelectedIndexChanged, AddressOf inputCtrl_ModeSelectedIndexChanged
            End With
            With input_TypeComboBoxs(i)
                .Name = "input_TypeComboBoxs_" & i
                .Size = New Size(200 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 200) * main.windowWidthMag, 153 * main.windowHeightMag)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                .Items.Add("シーン")
                .Items.Add("パターン")
                .SelectedIndex = 0
                AddHandler .SelectedIndexChanged, AddressOf input_typeComboBox_SelectedIndexChanged
            End With
            With input_SelectNameComboBoxs(i)
                .Size = New Size(200 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 200) * main.windowWidthMag, 180 * main.windowHeightMag)
                .Enabled = False
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                ' Filled with scenes because the type combo starts on scene.
                .Items.AddRange(sceneNameList.ToArray)
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
            With input_PlayOption(i)
                .Size = New Size(200 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 200) * main.windowWidthMag, 207 * main.windowHeightMag)
                .Enabled = False
                ' Stays hidden until input_updateControlState_one finds a usable scene type for
                ' the port.
                .Visible = False
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                .Items.Add("現在時刻から再生")
                .Items.Add("最初から再生")
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
        Next i

        For i As Integer = 0 To PORT_MAX - 1
            ' Applies the enable and visibility rules once for every port, so the screen matches
            ' the default OFF mode before the controls are shown.
            input_updateControlState_one(i)
        Next

        setupTabInputCanvas.Controls.AddRange(input_ModeComboBoxs)
        setupTabInputCanvas.Controls.AddRange(input_TypeComboBoxs)
        setupTabInputCanvas.Controls.AddRange(input_SelectNameComboBoxs)
        setupTabInputCanvas.Controls.AddRange(input_PlayOption)
        setupTabInputCanvas.ResumeLayout()

        For i As Integer = 0 To PORT_MAX - 1
            output_ModeComboBoxs(i) = New ComboBox
            With output_ModeComboBoxs(i)
                .Size = New Size(98 * main.windowWidthMag, 20 * main.windowHeightMag)
                ' Output columns are narrower than the input ones: 105 units apart, with controls
                ' 98 units wide.
                .Location = New Point((105 + i * 105) * main.windowWidthMag, 80 * main.windowHeightMag)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                .Items.Add("OFF")
                .Items.Add("DMXスイッチ")
                .Items.Add("入力")
                .Items.Add("エラー")
                .Items.Add("自動運転")
                .Items.Add("本体")
                .Items.Add("警報出力")
                .SelectedIndex = 0
                AddHandler .SelectedIndexChanged, AddressOf outputCtrl_SelectedIndexChanged

            End With
            output_SelectComboBoxs(i) = New ComboBox
            With output_SelectComboBoxs(i)
                .Size = New Size(98 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 105) * main.windowWidthMag, 153 * main.windowHeightMag)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                ' Eight choices numbered 1 to 8; index + 1 is the number packed after tag &H10.
                For j As Integer = 0 To 7
                    .Items.Add((j + 1).ToString)
                Next
                .SelectedIndex = 0
                AddHandler .SelectedIndexChanged, AddressOf outputCtrl_SelectedIndexChanged
            End With
            output_DmxUnivComboBoxs(i) = New ComboBox
            With output_DmxUnivComboBoxs(i)
                .Size = New Size(98 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 105) * main.windowWidthMag, 220 * main.windowHeightMag)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Items.Clear()
                .Items.Add("ユニバース#1")
                .Items.Add("ユニバース#2")
                .SelectedIndex = 0
                ' The name ends in "_" followed by the port number; output_updateControlState
                ' splits on "_" to find which port's universe changed.
                .Name = "DmxUnivComboBox_" & i
                AddHandler .SelectedIndexChanged, AddressOf outputCtrl_SelectedIndexChanged
            End With
            output_DmxChannelNumericUpDowns(i) = New NumericUpDown
            With output_DmxChannelNumericUpDowns(i)
                .Size = New Size(98 * main.windowWidthMag, 20 * main.windowHeightMag)
                .Location = New Point((105 + i * 105) * main.windowWidthMag, 250 * main.windowHeightMag)
                ' The channel range is 1 to 512 per universe. readByte assigns into this control,
                ' so an unpacked channel outside this range makes NumericUpDown throw
                ' ArgumentOutOfRangeException.
                .Minimum = 1
                .Maximum = 512
                .Increment = 1
                .Value = 1
                .Name = "NumericUpDown_" & i
            End With
        Next
        ' Selecting index 0 runs SmpteFailSafeModeComboBox_SelectedIndexChanged, which fills the
        ' parameter combo with frame counts and picks 3 frames.
        SmpteFailSafeModeComboBox.SelectedIndex = 0
        SmpteFrameRateComboBox.SelectedIndex = 0
        ControllerTimeSyncHourComboBox.SelectedIndex = 0
        ControllerTimeSyncMinComboBox.SelectedIndex = 0

        ' Setting Checked to False when it is already False raises no CheckedChanged, so the next
        ' line disables the area controls explicitly.
        UseAreaSettingCheckBox.Checked = False
        switchAreaSettingControlEnabled(False)

        ' sender is the form here, not a ComboBox, so only the enable pass runs and no channel box
        ' takes focus.
        output_updateControlState(sender)

        setupTabOutput.SuspendLayout()
        setupTabOutput.Controls.AddRange(output_ModeComboBoxs)
        setupTabOutput.Controls.AddRange(output_SelectComboBoxs)
        setupTabOutput.Controls.AddRange(output_DmxUnivComboBoxs)
        setupTabOutput.Controls.AddRange(output_DmxChannelNumericUpDowns)
        setupTabOutput.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Must be called before the form loads; otherwise SetupWindow_Load does nothing.
    ''' </summary>
    Public Sub setMain(ByVal _main As MainForm)
        main = _main
    End Sub

    ''' <summary>
    ''' Returns every setting to its default and empties both name lists, so the name combos stay
    ''' empty until names are added again. It needs SetupWindow_Load to have run because it writes
    ''' to the output controls.
    ''' </summary>
    Public Sub initSetupParameter()
        For i As Integer = 0 To PORT_MAX - 1
            input_ModeComboBoxs(i).SelectedIndex = 0
            input_TypeComboBoxs(i).SelectedIndex = 0
            input_SelectNameComboBoxs(i).Items.Clear()
            output_ModeComboBoxs(i).SelectedIndex = 0
            output_SelectComboBoxs(i).SelectedIndex = 0
            output_DmxUnivComboBoxs(i).SelectedIndex = 0
            output_DmxChannelNumericUpDowns(i).Minimum = 1
            output_DmxChannelNumericUpDowns(i).Maximum = 512
            output_DmxChannelNumericUpDowns(i).Value = 1
        Next
        If dmx_PlayModeComboBox IsNot Nothing Then
            dmx_PlayModeComboBox.SelectedIndex = 0
        End If
        If dmx_ThroughModeComboBox IsNot Nothing Then
            dmx_ThroughModeComboBox.SelectedIndex = 0
        End If

        patternNameList.Clear()
        sceneNameList.Clear()
        SmpteFailSafeModeComboBox.SelectedIndex = 0
        ' With failsafe mode 0 the parameter combo lists frame counts starting at 1, so index 2
        ' means 3 frames.
        SmpteFailSafeParamComboBox.SelectedIndex = 2
        SmpteFrameRateComboBox.SelectedIndex = 0
        ControllerTimeSyncHourComboBox.SelectedIndex = 0
        ControllerTimeSyncMinComboBox.SelectedIndex = 0

        ' The area controls are enabled while initParam runs, then disabled again by clearing the
        ' checkbox.
        UseAreaSettingCheckBox.Checked = True
        AreaSettingControl_1.initParam()
        AreaSettingControl_2.initParam()
        AreaSettingControl_3.initParam()
        AreaSettingControl_4.initParam()
        UseAreaSettingCheckBox.Checked = False
        SmpteAreaCheckBox_1.Checked = False
        SmpteAreaCheckBox_2.Checked = False
        SmpteAreaCheckBox_3.Checked = False
        SmpteAreaCheckBox_4.Checked = False
    End Sub

    ''' <summary>
    ''' The port number is the last character of the sender's name ("input_ModeComboBox3" gives 3),
    ''' converted implicitly to Integer, which works only for single-digit ports.
    ''' </summary>
    Private Sub inputCtrl_ModeSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim ctrl As ComboBox
        ctrl = CType(sender, ComboBox)
        index = ctrl.Name.Substring(ctrl.Name.Length - 1, 1)
        input_updateControlState_one(index)
    End Sub

    Private Sub inputCtrl_EnableSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim ctrl As ComboBox
        ctrl = CType(sender, ComboBox)
        index = ctrl.Name.Substring(ctrl.Name.Length - 1, 1)

    End Sub

    ''' <summary>
    ''' Any change re-evaluates every output port, not only the sender's.
    ''' </summary>
    Private Sub outputCtrl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        output_updateControlState(sender)
    End Sub

    ''' <summary>
    ''' Type and name are usable only in run (SEL) or priority run (INTERRUPT) mode, and the play
    ''' option combo appears only when the type is usable and set to scene. Each time the play
    ''' option appears its selection is reset to the first choice, so callers that restore a play
    ''' option must set it afterwards.
    ''' </summary>
    Private Sub input_updateControlState_one(ByVal index As Integer)

        input_TypeComboBoxs(index).Enabled = False
        input_SelectNameComboBoxs(index).Enabled = False
        input_PlayOption(index).Enabled = False
        input_PlayOption(index).Visible = False

        If (input_ModeComboBoxs(index).SelectedIndex = INPUT_MODE.INTERRUPT) Or (input_ModeComboBoxs(index).SelectedIndex = INPUT_MODE.SEL) Then
            input_TypeComboBoxs(index).Enabled = True
            input_SelectNameComboBoxs(index).Enabled = True
        End If
        ' The type combo was just disabled for every other mode, so this test also hides the play
        ' option for OFF, time sync and the RDM modes.
        If (input_TypeComboBoxs(index).Enabled = True) And (input_TypeComboBoxs(index).SelectedIndex = 0) Then
            input_PlayOption(index).Enabled = True
            input_PlayOption(index).Visible = True
            input_PlayOption(index).SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Reads the port number from the last character of "input_TypeComboBoxs_N", then swaps the
    ''' name list between scenes and patterns; the play option is offered only for scenes.
    ''' </summary>
    Private Sub input_typeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim ctrl As ComboBox
        ctrl = CType(sender, ComboBox)
        index = ctrl.Name.Substring(ctrl.Name.Length - 1, 1)

        input_PlayOption(index).Enabled = False
        input_PlayOption(index).Visible = False
        If input_TypeComboBoxs(index).SelectedIndex = 0 Then
            ' Items.Clear drops the selection to -1, so the check below normally selects the first
            ' entry of the new list, or leaves none when the list is empty.
            input_SelectNameComboBoxs(index).Items.Clear()
            input_SelectNameComboBoxs(index).Items.AddRange(sceneNameList.ToArray)
            input_PlayOption(index).Enabled = True
            input_PlayOption(index).Visible = True
            input_PlayOption(index).SelectedIndex = 0
        Else
            input_SelectNameComboBoxs(index).Items.Clear()
            input_SelectNameComboBoxs(index).Items.AddRange(patternNameList.ToArray)
        End If

        If (input_SelectNameComboBoxs(index).SelectedIndex = -1) Or (input_SelectNameComboBoxs(index).SelectedIndex > input_SelectNameComboBoxs(index).Items.Count) Then
            If input_SelectNameComboBoxs(index).Items.Count > 0 Then
                input_SelectNameComboBoxs(index).SelectedIndex = 0
            Else
                input_SelectNameComboBoxs(index).SelectedIndex = -1
            End If

        End If

    End Sub
    ''' <summary>
    ''' Recomputes the enabled state of every output port. Mode 2 enables the 1 to 8 select combo,
    ''' mode 1 (DMX switch) enables the universe and channel controls, and any other mode leaves all
    ''' three disabled.
    ''' </summary>
    Private Sub output_updateControlState(ByVal sender As Object)
        Dim work As Integer
        Dim ctrl As ComboBox = Nothing
        Dim univComboIndex As Integer = 0
        Dim containDmxChannel As Boolean = False

        If TypeOf sender Is ComboBox Then
            ctrl = CType(sender, ComboBox)
            ' Only a universe combo's name contains this text; for "DmxUnivComboBox_5" the part
            ' after "_" gives port 5.
            If ctrl.Name.IndexOf("DmxUnivComboBox_") > -1 Then
                work = ctrl.Name.Split("_"c)(1)
                univComboIndex = work
                containDmxChannel = True
            End If
        End If

        For i As Integer = 0 To PORT_MAX - 1
            output_SelectComboBoxs(i).Enabled = False
            output_DmxUnivComboBoxs(i).Enabled = False
            output_DmxChannelNumericUpDowns(i).Enabled = False
            If output_ModeComboBoxs(i).SelectedIndex = 2 Then
                output_SelectComboBoxs(i).Enabled = True
            ElseIf output_ModeComboBoxs(i).SelectedIndex = 1 Then
                output_DmxUnivComboBoxs(i).Enabled = True
                output_DmxChannelNumericUpDowns(i).Enabled = True
            End If
        Next

        If containDmxChannel = True Then
            '変更内容を確実に入力させるため、選択肢を現在のUniv次に入れている数値に設定
            output_DmxChannelNumericUpDowns(univComboIndex).Select()
        End If
    End Sub

#Region "パケット送受信"
    ''' <summary>
    ''' Serialises the settings in the layout that readByte parses. The order is: 4 bytes per input
    ''' port, 2 per output port, time sync hour and minute, failsafe mode and parameter, frame rate,
    ''' and the area-use byte. Then, for areas 1 to 4, an enabled flag with start and end for each
    ''' universe. It ends with the SMPTE area bit mask.
    ''' </summary>
    Public Function toByteProject() As Byte()
        Dim buffer As New List(Of Byte)
        Dim univEnabled As Boolean
        Dim work, data As Integer

        For i As Integer = 0 To PORT_MAX - 1
            ' There is no Case Else, so a combo with no selection (-1) writes nothing for that
            ' port and shifts every later byte.
            Select Case (input_ModeComboBoxs(i).SelectedIndex)
                Case 0
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 1
                    ' Run mode tags carry the port number: port 0 is &H11 and port 7 is &H18. For
                    ' example, port 2 choosing pattern index 4 writes tag &H13, then the number
                    ' 1000 + 4 + 1 = 1005 as &H03 &HED, then the play option index.
                    buffer.Add(&H11 + i)
                    work = If(input_TypeComboBoxs(i).SelectedIndex = 0, 0, 1000) + input_SelectNameComboBoxs(i).SelectedIndex + 1
                    buffer.Add(work >> 8)
                    buffer.Add(work And &HFF)
                    buffer.Add(input_PlayOption(i).SelectedIndex)
                Case 2
                    ' Priority run uses one tag, &H20, for all ports; readByte tells it apart from
                    ' the run tags by this value.
                    buffer.Add(&H20)
                    work = If(input_TypeComboBoxs(i).SelectedIndex = 0, 0, 1000) + input_SelectNameComboBoxs(i).SelectedIndex + 1
                    buffer.Add(work >> 8)
                    buffer.Add(work And &HFF)
                    buffer.Add(input_PlayOption(i).SelectedIndex)
                Case 3
                    buffer.Add(&H30)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 4
                    buffer.Add(&H50)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 5
                    buffer.Add(&H60)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 6
                    buffer.Add(&H70)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
            End Select
        Next

        For i As Integer = 0 To PORT_MAX - 1
            Select Case (output_ModeComboBoxs(i).SelectedIndex)
                Case 0
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 1
                    '↓TYPE 1:DMXスイッチの場合、ユニバース情報も追加し、0～1023の範囲にする
                    data = output_DmxChannelNumericUpDowns(i).Value + If(output_DmxUnivComboBoxs(i).SelectedIndex = OUTPUT_UNIVERSE.ONE, 0, 512)
                    ' Example: channel 300 on universe 2 gives 812, written as &H03 &H2C. Because
                    ' the value lies between 1 and 1024, the high byte is 0 to 4 and never equals
                    ' the &H10, &H20 or &H40 tags. The minimum of 1 also keeps it from matching
                    ' OFF's &H00 &H00.
                    buffer.Add(data >> 8)
                    buffer.Add(data And &HFF)
                Case 2
                    buffer.Add(&H10)
                    ' The select choice index 0 to 7 is sent as 1 to 8.
                    buffer.Add(output_SelectComboBoxs(i).SelectedIndex + 1)
                Case 3
                    ' Error, auto-run and main unit share tag &H20 and differ only in the second
                    ' byte: 0, 1 or 2.
                    buffer.Add(&H20)
                    buffer.Add(&H0)
                Case 4
                    buffer.Add(&H20)
                    buffer.Add(&H1)
                Case 5
                    buffer.Add(&H20)
                    buffer.Add(&H2)
                Case 6
                    buffer.Add(&H40)
                    buffer.Add(&H0)
            End Select
        Next
        ' Hour and minute are sent as combo indices, so the order of the combos' items defines the
        ' values.
        buffer.Add(ControllerTimeSyncHourComboBox.SelectedIndex)
        buffer.Add(ControllerTimeSyncMinComboBox.SelectedIndex)
        buffer.Add(SmpteFailSafeModeComboBox.SelectedIndex)
        ' FRAME_CORRECT sends index + 1 because its list starts at 1 frame; TIMER_OFF starts at 0
        ' seconds, so its index is the value; OFF sends 0. Example: the default "3 frames" is
        ' index 2 and is sent as 3.
        Select Case SmpteFailSafeModeComboBox.SelectedIndex
            Case SMPTE_FAILSAFE_MODE.FRAME_CORRECT
                buffer.Add(SmpteFailSafeParamComboBox.SelectedIndex + 1)
            Case SMPTE_FAILSAFE_MODE.TIMER_OFF
                buffer.Add(SmpteFailSafeParamComboBox.SelectedIndex)
            Case SMPTE_FAILSAFE_MODE.OFF
                buffer.Add(0)
        End Select
        ' The frame rate is sent as the number taken from SmpteFrameRateTable, not as the combo
        ' index.
        buffer.Add(SmpteFrameRateTable(SmpteFrameRateComboBox.SelectedIndex))

        buffer.Add(If(UseAreaSettingCheckBox.Checked, 1, 0))
        univEnabled = AreaSettingControl_1.getUniv1Enabled
        ' BitConverter.GetBytes of a Boolean gives a single byte, 1 or 0. The address getters'
        ' bytes follow in the machine's byte order, with as many bytes as their return type holds.
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_1.getUniv1StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_1.getUniv1EndAddress))
        univEnabled = AreaSettingControl_1.getUniv2Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_1.getUniv2StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_1.getUniv2EndAddress))
        univEnabled = AreaSettingControl_2.getUniv1Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_2.getUniv1StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_2.getUniv1EndAddress))
        univEnabled = AreaSettingControl_2.getUniv2Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_2.getUniv2StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_2.getUniv2EndAddress))
        univEnabled = AreaSettingControl_3.getUniv1Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_3.getUniv1StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_3.getUniv1EndAddress))
        univEnabled = AreaSettingControl_3.getUniv2Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_3.getUniv2StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_3.getUniv2EndAddress))
        univEnabled = AreaSettingControl_4.getUniv1Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_4.getUniv1StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_4.getUniv1EndAddress))
        univEnabled = AreaSettingControl_4.getUniv2Enabled
        buffer.AddRange(BitConverter.GetBytes(univEnabled))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_4.getUniv2StartAddress))
        buffer.AddRange(BitConverter.GetBytes(AreaSettingControl_4.getUniv2EndAddress))

        ' Bits 0 to 3 stand for SMPTE areas 1 to 4; for example, areas 2 and 4 checked give 2 Or 8
        ' = &H0A, which readByte splits back with the same masks.
        Dim settingFlag As Integer
        settingFlag = 0
        If SmpteAreaCheckBox_1.Checked Then
            settingFlag = settingFlag Or 1
        End If
        If SmpteAreaCheckBox_2.Checked Then
            settingFlag = settingFlag Or 2
        End If
        If SmpteAreaCheckBox_3.Checked Then
            settingFlag = settingFlag Or 4
        End If
        If SmpteAreaCheckBox_4.Checked Then
            settingFlag = settingFlag Or 8
        End If
        buffer.Add(settingFlag)

        Return buffer.ToArray
    End Function

    ''' <summary>
    ''' Builds a fixed-length layout. It starts with the same input, output, time sync, failsafe and
    ''' frame rate bytes as toByteProject, then adds the area-use byte, one "E" or "D" byte per
    ''' SMPTE area, a day-across byte and five zero bytes. With every combo on a listed choice this
    ''' totals 32 + 16 + 5 + 1 + 4 + 1 + 5 = 64 bytes. Area ranges are not included;
    ''' toByteConvertArea supplies them.
    ''' </summary>
    Public Function toByteConvert(ByVal targetVerison As Integer) As Byte()
        Dim buffer As New List(Of Byte)
        Dim data As Integer

        For i As Integer = 0 To PORT_MAX - 1
            Select Case (input_ModeComboBoxs(i).SelectedIndex)
                Case 0
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 1
                    buffer.Add(&H11 + i)
                    data = If(input_TypeComboBoxs(i).SelectedIndex = 0, 0, 1000) + input_SelectNameComboBoxs(i).SelectedIndex + 1
                    buffer.Add(data >> 8)
                    buffer.Add(data And &HFF)
                    buffer.Add(input_PlayOption(i).SelectedIndex)
                Case 2
                    buffer.Add(&H20)
                    data = If(input_TypeComboBoxs(i).SelectedIndex = 0, 0, 1000) + input_SelectNameComboBoxs(i).SelectedIndex + 1
                    buffer.Add(data >> 8)
                    buffer.Add(data And &HFF)
                    buffer.Add(input_PlayOption(i).SelectedIndex)
                Case 3
                    buffer.Add(&H30)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 4
                    buffer.Add(&H50)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 5
                    buffer.Add(&H60)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 6
                    buffer.Add(&H70)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                    buffer.Add(&H0)
            End Select
        Next

        For i As Integer = 0 To PORT_MAX - 1
            Select Case (output_ModeComboBoxs(i).SelectedIndex)
                Case 0
                    buffer.Add(&H0)
                    buffer.Add(&H0)
                Case 1
                    '↓TYPE 1:DMXスイッチの場合、ユニバース情報も追加し、0～1023の範囲にする
                    data = output_DmxChannelNumericUpDowns(i).Value + If(output_DmxUnivComboBoxs(i).SelectedIndex = OUTPUT_UNIVERSE.ONE, 0, 512)
                    buffer.Add(data >> 8)
                    buffer.Add(data And &HFF)
                Case 2
                    buffer.Add(&H10)
                    buffer.Add(output_SelectComboBoxs(i).SelectedIndex + 1)
                Case 3
                    buffer.Add(&H20)
                    buffer.Add(&H0)
                Case 4
                    buffer.Add(&H20)
                    buffer.Add(&H1)
                Case 5
                    buffer.Add(&H20)
                    buffer.Add(&H2)
                Case 6
                    buffer.Add(&H40)
                    buffer.Add(&H0)
            End Select
        Next
        buffer.Add(ControllerTimeSyncHourComboBox.SelectedIndex)
        buffer.Add(ControllerTimeSyncMinComboBox.SelectedIndex)
        buffer.Add(SmpteFailSafeModeComboBox.SelectedIndex)
        Select Case SmpteFailSafeModeComboBox.SelectedIndex
            Case SMPTE_FAILSAFE_MODE.FRAME_CORRECT
                buffer.Add(SmpteFailSafeParamComboBox.SelectedIndex + 1)
            Case SMPTE_FAILSAFE_MODE.TIMER_OFF
                buffer.Add(SmpteFailSafeParamComboBox.SelectedIndex)
            Case SMPTE_FAILSAFE_MODE.OFF
                buffer.Add(0)
        End Select
        buffer.Add(SmpteFrameRateTable(SmpteFrameRateComboBox.SelectedIndex))

        buffer.Add(If(UseAreaSettingCheckBox.Checked, 1, 0))
        ' Asc gives &H45 for "E" when the area is checked and &H44 for "D" when it is not.
        buffer.Add(Asc(If(SmpteAreaCheckBox_1.Checked, "E"c, "D"c)))
        buffer.Add(Asc(If(SmpteAreaCheckBox_2.Checked, "E"c, "D"c)))
        buffer.Add(Asc(If(SmpteAreaCheckBox_3.Checked, "E"c, "D"c)))
        buffer.Add(Asc(If(SmpteAreaCheckBox_4.Checked, "E"c, "D"c)))

        ' Targets below version 4 get 0 here instead of main.EventControl.dayAcrossMode, so main
        ' must be set for version 4 and above.
        If targetVerison >= 4 Then
            buffer.Add(main.EventControl.dayAcrossMode)
        Else
            buffer.Add(0)
        End If
        ' Five zero bytes pad the block to its fixed length.
        buffer.Add(0)
        buffer.Add(0)
        buffer.Add(0)
        buffer.Add(0)
        buffer.Add(0)
        Return buffer.ToArray
    End Function

    ''' <summary>
    ''' Writes 16 bytes per area for areas 1 to 4: the start and end of universe 1, then of universe
    ''' 2, each as a 16-bit value with the high byte first. Addresses are shifted from 0-based to
    ''' 1-based, and 0 means unused; 0 is written when the area checkbox is off or that universe is
    ''' disabled. Example: a universe 1 start of 0 and end of 99 give &amp;H00 &amp;H01 &amp;H00
    ''' &amp;H64.
    ''' </summary>
    Public Function toByteConvertArea() As Byte()
        Dim buffer As New List(Of Byte)
        Dim univEnabled As Boolean = UseAreaSettingCheckBox.Checked
        For areaId As Integer = 0 To 3
            ' In VB, & binds more loosely than +, so areaId + 1 is computed first and areaId 0
            ' looks up "AreaSettingControl_1". Find with True also searches nested controls.
            Dim ctrl As Control() = Me.Controls.Find("AreaSettingControl_" & areaId + 1, True)
            If ctrl IsNot Nothing Then
                Dim areaCtrl As AreaSettingControl = CType(ctrl(0), AreaSettingControl)
                Dim address As Integer
                If univEnabled And areaCtrl.UnivSettingCtrl_0.fEnabled Then
                    address = areaCtrl.UnivSettingCtrl_0.getStartAddress + 1
                Else
                    address = 0
                End If
                ' BitConverter returns bytes in the machine's order, low byte first on
                ' little-endian platforms such as x86 Windows, so Reverse puts the high byte
                ' first.
                buffer.AddRange(BitConverter.GetBytes(CType(address, Int16)).Reverse.ToArray)
                If univEnabled And areaCtrl.UnivSettingCtrl_0.fEnabled Then
                    address = areaCtrl.UnivSettingCtrl_0.getEndAddress + 1
                Else
                    address = 0
                End If
                buffer.AddRange(BitConverter.GetBytes(CType(address, Int16)).Reverse.ToArray)
                If univEnabled And areaCtrl.UnivSettingCtrl_1.fEnabled Then
                    address = areaCtrl.UnivSettingCtrl_1.getStartAddress + 1
                Else
                    address = 0
                End If
                buffer.AddRange(BitConverter.GetBytes(CType(address, Int16)).Reverse.ToArray)
                If univEnabled And areaCtrl.UnivSettingCtrl_1.fEnabled Then
                    address = areaCtrl.UnivSettingCtrl_1.getEndAddress + 1
                Else
                    address = 0
                End If
                buffer.AddRange(BitConverter.GetBytes(CType(address, Int16)).Reverse.ToArray)
            End If
        Next

        Return buffer.ToArray
    End Function

    ''' <summary>
    ''' Advances past the same block readByte parses without loading any values into the controls,
    ''' and returns the position just after it. The version decides which parts exist: version 15
    ''' and up adds the 5 time sync, failsafe and frame rate bytes, 19 and up adds the area block,
    ''' and 20 and up starts that block with the area-use byte.
    ''' </summary>
    Public Function readByteTrush(ByVal buffer() As Byte, ByVal startCnt As Integer, ByVal version As Integer) As Integer
        Dim p As Integer = startCnt
        ' Eight inputs of 4 bytes plus eight outputs of 2 bytes make 48 bytes in all.
        For i As Integer = 0 To PORT_MAX - 1
            p += 4
        Next
        For i As Integer = 0 To PORT_MAX - 1
            p += 2
        Next
        If version >= 15 Then
            'avr 受信パケット仕様にあわせて追加
            p += 2
            p += 2
            p += 1
        End If

        Dim useAreaSettingQ As Boolean = False
        If version >= 19 Then
            If version >= 20 Then
                useAreaSettingQ = (buffer(p) = 1)
                p += 1
            End If
            ' Only re-applies the checkbox's current state to the area controls; nothing read here
            ' changes that state.
            switchAreaSettingControlEnabled(UseAreaSettingCheckBox.Checked)
            If version <= 20 Then
                ' Versions 19 and 20 hold eight address values with no enabled bytes, while 21 and
                ' up put one enabled byte before each start and end pair. These read lines do not
                ' advance p themselves; only the explicit += lines do.
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
            Else
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                p += 1
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
            End If
            ' Skips the SMPTE area bit mask byte.
            p += 1
        End If

        Return p
    End Function
    ''' <summary>
    ''' Loads settings from a buffer laid out the way toByteProject writes it, starting at startCnt,
    ''' and returns the position after the block. Versions below 15 have no time sync and SMPTE
    ''' part, and versions below 19 have no area part. A buffer shorter than the block raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function readByte(ByVal buffer() As Byte, ByVal startCnt As Integer, ByVal version As Integer) As Integer
        Dim p As Integer = startCnt
        Dim work As Integer
        Dim useAreaSettingQ As Boolean = False


        For i As Integer = 0 To PORT_MAX - 1
            ' Each port is reset to OFF with a scene type before its tag is decoded, so a tag that
            ' sets only the mode still leaves a known type and selection.
            input_ModeComboBoxs(i).SelectedIndex = 0
            input_TypeComboBoxs(i).SelectedIndex = 0
            input_SelectNameComboBoxs(i).SelectedIndex = If(input_SelectNameComboBoxs(i).Items.Count > 0, 0, -1)
            ' Each port's tag byte means: &H00 OFF, &H20 priority run, &H30 time sync, &H50, &H60
            ' and &H70 RDM. Any other value is taken as a run tag (&H11 + port).
            Select Case buffer(p)
                Case &H0
                    input_ModeComboBoxs(i).SelectedIndex = 0
                Case &H20
                    input_ModeComboBoxs(i).SelectedIndex = 2
                    ' The number is big-endian in the next two bytes. Above 1000 it names a
                    ' pattern (1005 gives pattern index 4); otherwise it names a scene (3 gives
                    ' scene index 2). A number past the list falls back to the first entry, or to
                    ' none when the list is empty.
                    work = (CInt(buffer(p + 1)) << 8) + buffer(p + 2)
                    If work > 1000 Then
                        input_TypeComboBoxs(i).SelectedIndex = 1
                        input_SelectNameComboBoxs(i).Items.Clear()
                        input_SelectNameComboBoxs(i).Items.AddRange(patternNameList.ToArray)
                        If (work - 1000 - 1) < patternNameList.Count Then
                            input_SelectNameComboBoxs(i).SelectedIndex = (work - 1000 - 1)
                        Else
                            input_SelectNameComboBoxs(i).SelectedIndex = If(input_SelectNameComboBoxs(i).Items.Count > 0, 0, -1)
                        End If
                    Else
                        input_TypeComboBoxs(i).SelectedIndex = 0
                        input_SelectNameComboBoxs(i).Items.Clear()
                        input_SelectNameComboBoxs(i).Items.AddRange(sceneNameList.ToArray)
                        If (work - 1) < sceneNameList.Count Then
                            input_SelectNameComboBoxs(i).SelectedIndex = (work - 1)
                        Else
                            input_SelectNameComboBoxs(i).SelectedIndex = If(input_SelectNameComboBoxs(i).Items.Count > 0, 0, -1)
                        End If
                        ' Set last because setting the mode or type re-shows the play option and
                        ' resets it to the first choice.
                        input_PlayOption(i).SelectedIndex = buffer(p + 3)
                    End If
                Case &H30
                    input_ModeComboBoxs(i).SelectedIndex = 3
                Case &H50
                    input_ModeComboBoxs(i).SelectedIndex = 4
                Case &H60
                    input_ModeComboBoxs(i).SelectedIndex = 5
                Case &H70
                    input_ModeComboBoxs(i).SelectedIndex = 6
                ' Catches run tags &H11 to &H18 and any other unlisted tag; the port number
                ' carried in the tag is not checked.
                Case Else
                    input_ModeComboBoxs(i).SelectedIndex = 1
                    work = (CInt(buffer(p + 1)) << 8) + buffer(p + 2)
                    If work > 1000 Then
                        input_TypeComboBoxs(i).SelectedIndex = 1
                        input_SelectNameComboBoxs(i).Items.Clear()
                        input_SelectNameComboBoxs(i).Items.AddRange(patternNameList.ToArray)
                        If (work - 1000 - 1) < patternNameList.Count Then
                            input_SelectNameComboBoxs(i).SelectedIndex = (work - 1000 - 1)
                        Else
                            input_SelectNameComboBoxs(i).SelectedIndex = If(input_SelectNameComboBoxs(i).Items.Count > 0, 0, -1)
                        End If
                    Else
                        input_TypeComboBoxs(i).SelectedIndex = 0
                        input_SelectNameComboBoxs(i).Items.Clear()
                        input_SelectNameComboBoxs(i).Items.AddRange(sceneNameList.ToArray)
                        If (work - 1) < sceneNameList.Count Then
                            input_SelectNameComboBoxs(i).SelectedIndex = (work - 1)
                        Else
                            input_SelectNameComboBoxs(i).SelectedIndex = If(input_SelectNameComboBoxs(i).Items.Count > 0, 0, -1)
                        End If
                        input_PlayOption(i).SelectedIndex = buffer(p + 3)
                    End If
            End Select
            p += 4
        Next

        For i As Integer = 0 To PORT_MAX - 1
            ' Defaults reset the universe to 1 and the channel to 1 before decoding.
            output_ModeComboBoxs(i).SelectedIndex = 0
            output_DmxUnivComboBoxs(i).SelectedIndex = 0
            output_DmxChannelNumericUpDowns(i).Minimum = 1
            output_DmxChannelNumericUpDowns(i).Maximum = 512
            output_DmxChannelNumericUpDowns(i).Value = 1
            Select Case buffer(p)
                Case &H0
                    ' &H00 &H00 means OFF. &H00 followed by a nonzero byte is a DMX channel from 1
                    ' to 255 on universe 1; for example, &H00 &H0A gives channel 10.
                    If buffer(p + 1) = &H0 Then
                        output_ModeComboBoxs(i).SelectedIndex = 0
                    Else
                        '↓TYPE 1:DMXスイッチの場合で1023の範囲に対して0～が帰ってきている問題の対応
                        output_ModeComboBoxs(i).SelectedIndex = 1
                        work = (CInt(buffer(p + 0)) << 8) + buffer(p + 1)
                        If work > 512 Then
                            output_DmxUnivComboBoxs(i).SelectedIndex = 1
                            output_DmxChannelNumericUpDowns(i).Value = work - 512
                        Else
                            output_DmxUnivComboBoxs(i).SelectedIndex = 0
                            output_DmxChannelNumericUpDowns(i).Value = work
                        End If
                        '↑TYPE 1 END
                    End If
                Case &H10
                    output_ModeComboBoxs(i).SelectedIndex = 2
                    ' Turns the stored number 1 to 8 back into index 0 to 7.
                    output_SelectComboBoxs(i).SelectedIndex = buffer(p + 1) - 1
                Case &H20
                    ' A second byte of 0, 1 or 2 selects error, auto-run or main unit; any other
                    ' value leaves the port OFF.
                    Select Case buffer(p + 1)
                        Case 0
                            output_ModeComboBoxs(i).SelectedIndex = 3
                        Case 1
                            output_ModeComboBoxs(i).SelectedIndex = 4
                        Case 2
                            output_ModeComboBoxs(i).SelectedIndex = 5
                    End Select
                Case &H40
                    output_ModeComboBoxs(i).SelectedIndex = 6
                Case Else
                    '↓TYPE 1:DMXスイッチの場合で1023の範囲に対して0～が帰ってきている問題の対応
                    output_ModeComboBoxs(i).SelectedIndex = 1
                    ' High bytes 1 to 4 land here. &H03 &H2C gives 812, which is above 512, so it
                    ' becomes universe 2 channel 300; &H01 &H00 gives 256 on universe 1.
                    work = (CInt(buffer(p)) << 8) + buffer(p + 1)
                    If work > 512 Then
                        output_DmxUnivComboBoxs(i).SelectedIndex = 1
                        output_DmxChannelNumericUpDowns(i).Value = work - 512
                    Else
                        output_DmxUnivComboBoxs(i).SelectedIndex = 0
                        output_DmxChannelNumericUpDowns(i).Value = work
                    End If
                    '↑TYPE 1 END
            End Select
            p += 2
        Next
        If version >= 15 Then
            'avr 受信パケット仕様にあわせて追加
            ControllerTimeSyncHourComboBox.SelectedIndex = buffer(p)
            ControllerTimeSyncMinComboBox.SelectedIndex = buffer(p + 1)
            p += 2
            ' The mode is set before the parameter because its change handler refills the
            ' parameter list and resets the selection; setting them in the other order would lose
            ' the stored value.
            SmpteFailSafeModeComboBox.SelectedIndex = buffer(p)
            ' Frame counts are stored as 1 to 255 but listed from index 0, so one is subtracted;
            ' seconds and OFF are stored as the index itself. Example: a stored 3 becomes index 2.
            If SmpteFailSafeModeComboBox.SelectedIndex = SMPTE_FAILSAFE_MODE.FRAME_CORRECT Then
                SmpteFailSafeParamComboBox.SelectedIndex = buffer(p + 1) - 1
            Else
                SmpteFailSafeParamComboBox.SelectedIndex = buffer(p + 1)
            End If
            p += 2
            ' A byte that is not in SmpteFrameRateTable gives -1 and clears the selection.
            SmpteFrameRateComboBox.SelectedIndex = Array.IndexOf(Of Integer)(SmpteFrameRateTable, buffer(p))
            p += 1
        End If
        Dim startAddress, endAddress As Integer
        ' Version 19 has no area-use byte, so useAreaSettingQ stays False for it.
        If version >= 19 Then
            If version >= 20 Then
                useAreaSettingQ = (buffer(p) = 1)
                p += 1
            End If
            ' The area controls are enabled while their values are written, then set to the stored
            ' area-use state further down.
            switchAreaSettingControlEnabled(True)
            If version <= 20 Then
                ' Versions 19 and 20 carry eight address values that are read past but not
                ' applied.
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
                Common.byteToInt32(buffer, p, False)
            Else
                ' Each universe has one enabled byte (nonzero means enabled) followed by its start
                ' and end. Values are applied for areas 1 to 4, universe 1 before universe 2, the
                ' same order toByteProject writes.
                AreaSettingControl_1.setUniv1Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_1.setUniv1Address(startAddress, endAddress)
                AreaSettingControl_1.setUniv2Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_1.setUniv2Address(startAddress, endAddress)

                AreaSettingControl_2.setUniv1Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_2.setUniv1Address(startAddress, endAddress)
                AreaSettingControl_2.setUniv2Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_2.setUniv2Address(startAddress, endAddress)

                AreaSettingControl_3.setUniv1Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_3.setUniv1Address(startAddress, endAddress)
                AreaSettingControl_3.setUniv2Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_3.setUniv2Address(startAddress, endAddress)

                AreaSettingControl_4.setUniv1Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_4.setUniv1Address(startAddress, endAddress)
                AreaSettingControl_4.setUniv2Enabled(buffer(p) <> 0)
                p += 1
                startAddress = Common.byteToInt32(buffer, p, False)
                endAddress = Common.byteToInt32(buffer, p, False)
                AreaSettingControl_4.setUniv2Address(startAddress, endAddress)
            End If
            UseAreaSettingCheckBox.Checked = useAreaSettingQ
            switchAreaSettingControlEnabled(UseAreaSettingCheckBox.Checked)

            ' SMPTE area bit mask; for example, &H0A checks areas 2 and 4.
            work = buffer(p)
            SmpteAreaCheckBox_1.Checked = (work And &H1) <> 0
            SmpteAreaCheckBox_2.Checked = (work And &H2) <> 0
            SmpteAreaCheckBox_3.Checked = (work And &H4) <> 0
            SmpteAreaCheckBox_4.Checked = (work And &H8) <> 0
            p += 1
            UseAreaSettingCheckBox.Checked = useAreaSettingQ
            switchAreaSettingControlEnabled(UseAreaSettingCheckBox.Checked)
        End If
        Return p
    End Function
#End Region

    ''' <summary>
    ''' Rebuilds every port's name combo from the list for its current type, keeping the selected
    ''' index while it is still in range. The index is saved first because Items.Clear resets the
    ''' selection to -1. It keeps the index, not the name. Example: index 5 falls back to 0 when the
    ''' list has shrunk to 3 entries, and an empty list leaves -1.
    ''' </summary>
    Public Sub updateInputNameList()
        Dim index As Integer
        For i As Integer = 0 To PORT_MAX - 1
            If input_TypeComboBoxs(i).SelectedIndex = 0 Then
                index = input_SelectNameComboBoxs(i).SelectedIndex
                input_SelectNameComboBoxs(i).Items.Clear()
                input_SelectNameComboBoxs(i).Items.AddRange(sceneNameList.ToArray)
            Else
                index = input_SelectNameComboBoxs(i).SelectedIndex
                input_SelectNameComboBoxs(i).Items.Clear()
                input_SelectNameComboBoxs(i).Items.AddRange(patternNameList.ToArray)
            End If

            If index < input_SelectNameComboBoxs(i).Items.Count Then
                If index = -1 Then
                    If input_SelectNameComboBoxs(i).Items.Count > 0 Then
                        input_SelectNameComboBoxs(i).SelectedIndex = 0
                    Else
                        input_SelectNameComboBoxs(i).SelectedIndex = -1
                    End If
                Else
                    input_SelectNameComboBoxs(i).SelectedIndex = index
                End If

            Else
                If input_SelectNameComboBoxs(i).Items.Count > 0 Then
                    input_SelectNameComboBoxs(i).SelectedIndex = 0
                Else
                    input_SelectNameComboBoxs(i).SelectedIndex = -1
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Adjusts ports after entry index of list type (0 scene, 1 pattern) is deleted. Run and
    ''' priority run ports that selected it are set to OFF, and later selections move down one.
    ''' Returns a mask with bit i set for each port switched off; for example, ports 0 and 3 give 9.
    ''' Ports in other modes are not checked.
    ''' </summary>
    Public Function resetInputInfo(ByVal type As Integer, ByVal index As Integer) As Integer
        Dim retCode As Integer
        retCode = 0
        For i As Integer = 0 To PORT_MAX - 1
            If ((input_ModeComboBoxs(i).SelectedIndex = 1) Or (input_ModeComboBoxs(i).SelectedIndex = 2)) And (input_TypeComboBoxs(i).SelectedIndex = type) Then
                If input_SelectNameComboBoxs(i).SelectedIndex = index Then
                    input_ModeComboBoxs(i).SelectedIndex = 0
                    ' Setting mode 0 disables the type and name combos through the mode handler,
                    ' and the name selection moves to the first entry.
                    input_SelectNameComboBoxs(i).SelectedIndex = 0
                    retCode = retCode Or (1 << i)
                ElseIf input_SelectNameComboBoxs(i).SelectedIndex > index Then
                    input_SelectNameComboBoxs(i).SelectedIndex -= 1
                End If
            End If
        Next
        Return retCode
    End Function
    ''' <summary>
    ''' Swaps the selections for two entries of one list, so ports keep pointing at the same names
    ''' after those entries change places. Only run and priority run ports are changed.
    ''' </summary>
    Public Sub replaceInputInfo(ByVal type As Integer, ByVal indexA As Integer, ByVal indexB As Integer)
        For i As Integer = 0 To PORT_MAX - 1
            If ((input_ModeComboBoxs(i).SelectedIndex = 1) Or (input_ModeComboBoxs(i).SelectedIndex = 2)) And (input_TypeComboBoxs(i).SelectedIndex = type) Then
                If input_SelectNameComboBoxs(i).SelectedIndex = indexA Then
                    input_SelectNameComboBoxs(i).SelectedIndex = indexB
                ElseIf input_SelectNameComboBoxs(i).SelectedIndex = indexB Then
                    input_SelectNameComboBoxs(i).SelectedIndex = indexA
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Moves ports that select index befor to index after; unlike replaceInputInfo, ports already
    ''' on after are left unchanged.
    ''' </summary>
    Public Sub adjustInputInfo(ByVal type As Integer, ByVal befor As Integer, ByVal after As Integer)
        For i As Integer = 0 To PORT_MAX - 1
            If ((input_ModeComboBoxs(i).SelectedIndex = 1) Or (input_ModeComboBoxs(i).SelectedIndex = 2)) And (input_TypeComboBoxs(i).SelectedIndex = type) Then
                If input_SelectNameComboBoxs(i).SelectedIndex = befor Then
                    input_SelectNameComboBoxs(i).SelectedIndex = after
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' After an entry is inserted at insertIndex, selections at or past it move up one so they keep
    ''' the same names. Example: a port on index 2 moves to 3 after an insert at 1.
    ''' </summary>
    Public Sub insertInputInfo(ByVal type As Integer, ByVal insertIndex As Integer)
        For i As Integer = 0 To PORT_MAX - 1
            If ((input_ModeComboBoxs(i).SelectedIndex = 1) Or (input_ModeComboBoxs(i).SelectedIndex = 2)) And (input_TypeComboBoxs(i).SelectedIndex = type) Then
                If input_SelectNameComboBoxs(i).SelectedIndex >= insertIndex Then
                    input_SelectNameComboBoxs(i).SelectedIndex += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the parameter list on each mode change. FRAME_CORRECT lists 1 to 255 frames and
    ''' picks 3 frames (index 2). TIMER_OFF lists 0 to 255 seconds and picks 0. OFF disables the
    ''' combo, keeps whatever list it already had and selects its first item.
    ''' </summary>
    Private Sub SmpteFailSafeModeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SmpteFailSafeModeComboBox.SelectedIndexChanged
        Select Case SmpteFailSafeModeComboBox.SelectedIndex
            Case SMPTE_FAILSAFE_MODE.FRAME_CORRECT
                SmpteFailSafeParamComboBox.Enabled = True
                SmpteFailSafeParamComboBox.Items.Clear()
                For i As Integer = 1 To 255
                    SmpteFailSafeParamComboBox.Items.Add(i & "フレーム")
                Next
                SmpteFailSafeParamComboBox.SelectedIndex = 2
            Case SMPTE_FAILSAFE_MODE.TIMER_OFF
                SmpteFailSafeParamComboBox.Enabled = True
                SmpteFailSafeParamComboBox.Items.Clear()
                For i As Integer = 0 To 255
                    SmpteFailSafeParamComboBox.Items.Add(i & "秒")
                Next
                SmpteFailSafeParamComboBox.SelectedIndex = 0
            Case SMPTE_FAILSAFE_MODE.OFF
                SmpteFailSafeParamComboBox.Enabled = False
                SmpteFailSafeParamComboBox.SelectedIndex = 0
        End Select
    End Sub

    ''' <summary>
    ''' Appends at the end, so existing indices do not move and only the combos need refilling.
    ''' </summary>
    Public Sub addPatternName(ByVal str As String)
        patternNameList.Add(str)
        updateInputNameList()
        If main IsNot Nothing Then
            updateInputNameList()
        End If
    End Sub
    ''' <summary>
    ''' Order matters here. updateInputNameList keeps each port's old index, which after the insert
    ''' holds a different name for ports at or past index; insertInputInfo then shifts those ports
    ''' back onto their names. Example: after an insert at 1, a port showing index 2 ends on index
    ''' 3, which holds the same name as before.
    ''' </summary>
    Public Sub insertPatternName(ByVal index As Integer, ByVal str As String)
        patternNameList.Insert(index, str)
        updateInputNameList()
        insertInputInfo(INPUT_SUB_MODE.PATTERN, index)
        If main IsNot Nothing Then
            updateInputNameList()
        End If
    End Sub
    ''' <summary>
    ''' Refills the combos but does not adjust port selections; resetInputInfo handles the ports
    ''' that referred to a deleted entry.
    ''' </summary>
    Public Sub removePatternName(ByVal index As Integer)
        patternNameList.RemoveAt(index)
        updateInputNameList()
    End Sub

    Public Sub addSceneName(ByVal str As String)
        sceneNameList.Add(str)
        updateInputNameList()

        If main IsNot Nothing Then
            updateInputNameList()
        End If

    End Sub
    ''' <summary>
    ''' Same sequence as insertPatternName, applied to the scene list.
    ''' </summary>
    Public Sub insertSceneName(ByVal index As Integer, ByVal str As String)
        sceneNameList.Insert(index, str)
        updateInputNameList()
        insertInputInfo(INPUT_SUB_MODE.SCENE, index)
        If main IsNot Nothing Then
            updateInputNameList()
        End If

    End Sub
    ''' <summary>
    ''' Like removePatternName, this only refills the combos and leaves port references to
    ''' resetInputInfo.
    ''' </summary>
    Public Sub removeSceneName(ByVal index As Integer)
        sceneNameList.RemoveAt(index)
        updateInputNameList()
    End Sub
    ''' <summary>
    ''' Returns 0 regardless of the area settings.
    ''' </summary>
    Public Function getLastEnableAreaNo() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Builds a bit mask of enabled areas, bit 0 for area 1 up to bit 3 for area 4, as reported by
    ''' each control's isEnabled. It returns 0 whenever the area checkbox is off. Example: areas 1
    ''' and 3 enabled give 5.
    ''' </summary>
    Public Function getAreaSettingParameter() As Integer
        Dim fEnables As Integer = 0
        If UseAreaSettingCheckBox.Checked = False Then
            Return fEnables
        End If

        If AreaSettingControl_1.isEnabled = True Then
            fEnables = fEnables Or 1
        End If
        If AreaSettingControl_2.isEnabled = True Then
            fEnables = fEnables Or 2
        End If
        If AreaSettingControl_3.isEnabled = True Then
            fEnables = fEnables Or 4
        End If
        If AreaSettingControl_4.isEnabled = True Then
            fEnables = fEnables Or 8
        End If
        Return fEnables
    End Function
    ''' <summary>
    ''' Takes a combined address in the same form as the output DMX switch values: 1..512 for
    ''' universe 1 and 513..1024 for universe 2. Returns the 0-based area whose range holds it, or
    ''' -1. Areas are checked 1 to 4 in order, so the first match wins, and UseAreaSettingCheckBox
    ''' is not consulted. Example: 600 becomes universe 2, address 88, compared as 87 with the
    ''' areas' 0-based start and end (the area page shows them 1-based).
    ''' </summary>
    Public Function getAreaFromDmxAddr(ByVal addr As Integer) As Integer
        Dim univSel As Integer
        Dim startAddress, endAddress As Integer
        univSel = If(addr > 512, 1, 0)

        ' Further examples: 513 becomes universe 2 address 0, and 100 becomes universe 1 address
        ' 99.
        addr -= (512 * univSel) + 1

        If AreaSettingControl_1.isEnabled = True Then
            If univSel = 0 Then
                startAddress = AreaSettingControl_1.getUniv1StartAddress
                endAddress = AreaSettingControl_1.getUniv1EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 0
                End If
            Else
                startAddress = AreaSettingControl_1.getUniv2StartAddress
                endAddress = AreaSettingControl_1.getUniv2EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 0
                End If
            End If
        End If

        If AreaSettingControl_2.isEnabled = True Then
            If univSel = 0 Then
                startAddress = AreaSettingControl_2.getUniv1StartAddress
                endAddress = AreaSettingControl_2.getUniv1EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 1
                End If
            Else
                startAddress = AreaSettingControl_2.getUniv2StartAddress
                endAddress = AreaSettingControl_2.getUniv2EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 1
                End If
            End If
        End If


        If AreaSettingControl_3.isEnabled = True Then
            If univSel = 0 Then
                startAddress = AreaSettingControl_3.getUniv1StartAddress
                endAddress = AreaSettingControl_3.getUniv1EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 2
                End If
            Else
                startAddress = AreaSettingControl_3.getUniv2StartAddress
                endAddress = AreaSettingControl_3.getUniv2EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 2
                End If
            End If
        End If


        If AreaSettingControl_4.isEnabled = True Then
            If univSel = 0 Then
                startAddress = AreaSettingControl_4.getUniv1StartAddress
                endAddress = AreaSettingControl_4.getUniv1EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 3
                End If
            Else
                startAddress = AreaSettingControl_4.getUniv2StartAddress
                endAddress = AreaSettingControl_4.getUniv2EndAddress
                If (addr >= startAddress) And (addr <= endAddress) Then
                    Return 3
                End If
            End If
        End If

        Return -1
    End Function
    ''' <summary>
    ''' Returns the 0-based start stored in area control areaId (0 to 3): universe 1 when univId is
    ''' 0, universe 2 otherwise. Returns -1 when that universe is disabled or no control with that
    ''' name exists.
    ''' </summary>
    Public Function getAreaStartAddress(ByVal univId As Integer, ByVal areaId As Integer) As Integer
        Dim ret As Integer = -1
        Dim ctrls As Control() = Me.Controls.Find("AreaSettingControl_" & areaId + 1, True)
        If ctrls.Length > 0 Then
            Dim ctrl As AreaSettingControl = CType(ctrls(0), AreaSettingControl)
            If univId = 0 Then
                If ctrl.getUniv1Enabled Then
                    ret = ctrl.getUniv1StartAddress
                End If
            Else
                If ctrl.getUniv2Enabled Then
                    ret = ctrl.getUniv2StartAddress
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Same lookup as getAreaStartAddress, returning the end address instead.
    ''' </summary>
    Public Function getAreaEndAddress(ByVal univId As Integer, ByVal areaId As Integer) As Integer
        Dim ret As Integer = -1
        Dim ctrls As Control() = Me.Controls.Find("AreaSettingControl_" & areaId + 1, True)
        If ctrls.Length > 0 Then
            Dim ctrl As AreaSettingControl = CType(ctrls(0), AreaSettingControl)
            If univId = 0 Then
                If ctrl.getUniv1Enabled Then
                    ret = ctrl.getUniv1EndAddress
                End If
            Else
                If ctrl.getUniv2Enabled Then
                    ret = ctrl.getUniv2EndAddress
                End If
            End If
        End If

        Return ret
    End Function

    Public Function isUseAreaSetting() As Boolean
        Return UseAreaSettingCheckBox.Checked
    End Function

    ''' <summary>
    ''' Keeps the area controls' Enabled state tied to the checkbox.
    ''' </summary>
    Private Sub UseAreaSettingCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UseAreaSettingCheckBox.CheckedChanged
        switchAreaSettingControlEnabled(UseAreaSettingCheckBox.Checked)
    End Sub
    ''' <summary>
    ''' flag is converted from Object to Boolean when assigned; every caller shown passes a Boolean.
    ''' </summary>
    Private Sub switchAreaSettingControlEnabled(ByVal flag As Object)
        AreaSettingControl_1.Enabled = flag
        AreaSettingControl_2.Enabled = flag
        AreaSettingControl_3.Enabled = flag
        AreaSettingControl_4.Enabled = flag
    End Sub
End Class
