' groupObject, as the group tab makes it: a new group made the active one, its fixtures in address
' order, as sent to the controller.
Public Class GroupObjectTests

    <Fact>
    Public Sub GroupFixturesGoToTheControllerInAddressOrder()
        Using main = LoadedMain()
            Dim g = AddGroupOfFixtures(main, 20, -1, 5)
            Dim group = main.groupList(g)
            Assert.Equal({5, 20, -1}, group.items.Select(Function(o) o.addrIndex).ToArray())

            ' Re-patching the fixture on 20 to 1 moves it first when the group is sent.
            main.setupCanvasObjects(0).addrIndex = 1
            Dim sent = main.createGroupBinary(g)
            ' Fixture numbers are canvas positions + 1, big-endian: addr 1 is #1, addr 5 #3, none #2.
            Assert.Equal(New Byte() {0, 1, 0, 3, 0, 2}, sent)
            Assert.Equal(3, group.enableFixtureNum)
        End Using
    End Sub

    <Fact>
    Public Sub NewGroupFromTheGroupTabLeavesItsRowTheActiveGroup()
        Using main = LoadedMain()
            DirectCast(Member(main, "MainCtrlTab"), TabControl).SelectedIndex = 2
            DirectCast(Member(main, "AddGroupButton"), Button).PerformClick()

            ' The canvas paints the active group's fixtures: it must be the current row's group.
            Assert.Equal(2, main.groupList.Count)
            Assert.Equal(DirectCast(Member(main, "GroupDataGridView"), DataGridView).CurrentCell.RowIndex, main.activeGroup)
        End Using
    End Sub

End Class
