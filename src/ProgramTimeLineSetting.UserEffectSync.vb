' Pushes user-effect colours into the stored timeline effects, and runs the simulation reset and
' the enabling of editing controls. updateUserEffectParameter visits every colour object in
' main.programTimeLineListBase, timeline by timeline and group by group. It draws colours either
' from this form's userEffectList or from main.userEffectList indexed by the group's type. It then
' redraws all timelines. switchSimulateControl sets the pattern, scroll, tab and edit controls as
' one block.
Partial Public Class ProgramTimeLineSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pass useBaseList True to read from main.userEffectList for every group, including the one
    ''' this form is editing.
    ''' </summary>
    Public Sub updateUserEffectParameter(Optional ByVal useBaseList As Boolean = False)
        Dim theId As Integer
        For t = 0 To main.programTimeLineListBase.Count - 1
            For j = 0 To main.programTimeLineListBase(t).Count - 1
                For i = 0 To main.programTimeLineListBase(t)(j).colorObjectList.Count - 1
                    Dim theEffect = main.programTimeLineListBase(t)(j).colorObjectList(i)
                    ' The inner index j is used as a group index into main.groupList, so that list
                    ' must be at least as long as each timeline's group list.
                    theId = main.groupList(j).groupType
                    ' Only the group this form edits uses the form's own userEffectList. For
                    ' example, with myId 2, group 2 reads the local list while groups 0, 1 and 3
                    ' read main's per-type lists.
                    If useBaseList = False And programTimeLine.myId = j Then
                        ' Type 3 copies BaseColor and Another from the entry at UserEffectIndex.
                        ' Types 2, 5, 6, 7 and 8 update themselves from the whole list. Any other
                        ' type is left unchanged.
                        If Common.getEffectType(theEffect) = 3 Then
                            theEffect.BaseColor = userEffectList(CInt(theEffect.UserEffectIndex)).BaseColor
                            theEffect.Another = userEffectList(CInt(theEffect.UserEffectIndex)).Another
                        ElseIf Common.getEffectType(theEffect) = 5 Then
                            theEffect.updateUserColor(userEffectList)
                        ElseIf Common.getEffectType(theEffect) = 6 Then
                            theEffect.updateUserColor(userEffectList)
                        ElseIf Common.getEffectType(theEffect) = 2 Then
                            theEffect.updateUserColor(userEffectList)
                        ElseIf Common.getEffectType(theEffect) = 7 Then
                            theEffect.updateUserColor(userEffectList)
                        ElseIf Common.getEffectType(theEffect) = 8 Then
                            theEffect.updateUserColor(userEffectList)
                        End If
                    Else
                        If Common.getEffectType(theEffect) = 3 Then
                            Dim theuserEffectList = main.userEffectList
                            ' The outer index picks the list for this group type, and the inner
                            ' index picks the entry.
                            theEffect.BaseColor = theuserEffectList(theId)(CInt(theEffect.UserEffectIndex)).BaseColor
                            theEffect.Another = theuserEffectList(theId)(CInt(theEffect.UserEffectIndex)).Another
                        ElseIf Common.getEffectType(theEffect) = 5 Then
                            Dim theuserEffectList = main.userEffectList
                            theEffect.updateUserColor(theuserEffectList(theId))
                        ElseIf Common.getEffectType(theEffect) = 6 Then
                            Dim theuserEffectList = main.userEffectList
                            theEffect.updateUserColor(theuserEffectList(theId))
                        ElseIf Common.getEffectType(theEffect) = 2 Then
                            Dim theuserEffectList = main.userEffectList
                            theEffect.updateUserColor(theuserEffectList(theId))
                        ElseIf Common.getEffectType(theEffect) = 7 Then
                            Dim theuserEffectList = main.userEffectList
                            theEffect.updateUserColor(theuserEffectList(theId))
                        ElseIf Common.getEffectType(theEffect) = 8 Then
                            Dim theuserEffectList = main.userEffectList
                            theEffect.updateUserColor(theuserEffectList(theId))
                        End If
                    End If
                Next
            Next
        Next
        'refresh
        main.refreshAllTimeline()
    End Sub

    Private Sub simulateResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles simulateResetButton.Click
        ' Black with 0 clears the preview. Refresh repaints the box before main is told to clear
        ' the fixture simulation.
        setSimulateColor(Color.Black, 0)
        simulateColorBox.Refresh()
        main.sendClearFixtureSimulate()
    End Sub

    ''' <summary>
    ''' False disables all of these controls together. True enables every one of them, with no
    ''' per-control state kept, so a control disabled elsewhere also becomes enabled.
    ''' </summary>
    Private Sub switchSimulateControl(ByVal flag As Boolean)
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
        TimePatternButton_10.Enabled = flag
        TimePatternButton_11.Enabled = flag

        graphScrollBar.Enabled = flag
        PatternSubTabCtrl.Enabled = flag

        simulationControlPanel.aButton.Enabled = flag
        simulationControlPanel.bButton.Enabled = flag
        editEndButton.Enabled = flag
        editCancelButton.Enabled = flag
    End Sub
End Class
