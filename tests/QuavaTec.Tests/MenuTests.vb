Imports App
Imports QuavaTec

Public Class MenuTests
    <Fact>
    Public Sub MenuHoldsItsItemsInOrderAndDropsOneInAdminState()
        Dim menu As New ETGWMenu
        ' The expected order here is the construction order of the normal (non-admin) menu.
        Assert.Equal({"776", "819", "870", "919", "964", "1013", "1064", "1115"}, menu.Items.ToArray())
        ' GroupStarts runs parallel to Items, one flag per item, with True at the fourth, fifth
        ' and eighth positions.
        Assert.Equal({False, False, False, True, True, False, False, True}, menu.GroupStarts.ToArray())
        Assert.Equal("750", menu.Caption)
        ' The flag is read when a menu is constructed, so a fresh ETGWMenu is built after setting
        ' it; the Finally restores False so later tests see the default state.
        AppGlobals.ApplicationAdm = True
        Try
            Assert.DoesNotContain("1064", New ETGWMenu().Items)
        Finally
            AppGlobals.ApplicationAdm = False
        End Try
    End Sub

    <Fact>
    Public Sub ToolbarHoldsTwoGroupedItems()
        Dim bar As New ETGWToolbar
        Assert.Equal({"1806", "1855"}, bar.Items.ToArray())
        Assert.Equal({False, True}, bar.GroupStarts.ToArray())
        Assert.Equal("1783", bar.Name)
    End Sub
End Class
