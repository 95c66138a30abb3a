Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports PowerRulesManager
Imports Xunit

''' <summary>The module in the host, and its button opening the rules grid.</summary>
Public Class ModuleTests

    <Fact> Public Sub StartsInTheHostAndShutsDown()
        Fresh()
        Dim explorer As Host.ExplorerWindow = Nothing
        Dim addIn As IModuleAPI = StartModule(explorer)
        ' Starting the module writes the AddInId setting under the same title and Section that the
        ' tests read.
        Assert.Equal("48", GetSetting(CYSUtil.YSUtil_GetAppTitle(), Section, "AddInId", ""))
        Assert.Equal("PowerRulesManager", addIn.RegistryName)
        ' YSSendMessage answers hello with noerror.
        Assert.Equal("noerror", addIn.YSSendMessage("hello"))
        Assert.Equal("Power Rules Manager", explorer.Toolbar.Items(0).Text)
        addIn.YSShutdown()
        ' Shutdown is recorded in the log.
        Assert.Contains("Shutdown", LogText())
    End Sub

    <Fact> Public Sub ButtonOpensOneGridAndANewOneAfterClose()
        Fresh()
        Dim explorer As Host.ExplorerWindow = Nothing
        StartModule(explorer)
        Dim grid As frmGridRules = PressButton(explorer)
        Assert.True(grid.Visible)
        ' A second press while the grid is open returns the same form; only after Close does a
        ' press create a new one.
        Assert.Same(grid, PressButton(explorer))
        grid.Close()
        Dim second As frmGridRules = PressButton(explorer)
        Assert.NotSame(grid, second)
        Assert.True(second.Visible)
        second.Close()
    End Sub

End Class
