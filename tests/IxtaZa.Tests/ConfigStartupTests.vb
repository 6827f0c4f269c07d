Imports IxtaZa

''' <summary>Job 5: the configuration loads once, opens the log and writes its first line.</summary>
<TestFixture>
Public Class ConfigStartupTests
    <Test>
    Public Sub CommandsLoadTheConfigurationOnceAndLogTheStart()
        Session.Command(Of ApNExportToExcel)()
        Session.Command(Of ApNResetTargets)()
        Assert.IsTrue(ApConfig.xmlFileRead)
        Assert.AreEqual("HydroConfig", ApConfig.configNodeName)
        Dim sLog As String = File.ReadAllText(Path.Combine(Session.BinFolder, "ApN.log"))
        StringAssert.Contains("started with xml node=HydroConfig", sLog)
    End Sub
End Class
