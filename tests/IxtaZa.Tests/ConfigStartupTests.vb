Imports IxtaZa

''' <summary>The configuration loads once, opens the log and writes its first line.</summary>
<TestFixture>
Public Class ConfigStartupTests
    <Test>
    Public Sub CommandsLoadTheConfigurationOnceAndLogTheStart()
        ' Both commands run before any assert, so the flags below describe the configuration state
        ' the commands share, whichever of them loaded it.
        Session.Command(Of ApNExportToExcel)()
        Session.Command(Of ApNResetTargets)()
        Assert.IsTrue(ApConfig.xmlFileRead)
        Assert.AreEqual("HydroConfig", ApConfig.configNodeName)
        ' The log sits in Session.BinFolder under the fixed name ApN.log and is read whole, so a
        ' start line written by an earlier test in the same folder also satisfies Contains.
        Dim sLog As String = File.ReadAllText(Path.Combine(Session.BinFolder, "ApN.log"))
        StringAssert.Contains("started with xml node=HydroConfig", sLog)
    End Sub

    <Test>
    Public Sub ASecondCommandDoesNotReloadTheConfiguration()
        ' Running a command first ensures apProgMgr is set before it is captured.
        Session.Command(Of ApNExportToExcel)()
        Dim pMgr As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr
        ' The sentinel 999 goes into the in-memory configuration; a reload would either replace
        ' the manager or bring back the file's value, and the two asserts below catch each case.
        Assert.IsTrue(pMgr.SetFunctionParam("HydroConfig", "DrainageLines", "MINLENGTH", "999", ""))
        Try
            Session.Command(Of ApNFunctionConfig)()
            ' AreSame compares references, so a newly built manager fails here even if its values
            ' match.
            Assert.AreSame(pMgr, ApConfig.apProgMgr)
            Assert.AreEqual("999", pMgr.GetFunctionParam("HydroConfig", "DrainageLines", "MINLENGTH", ""))
        Finally
            ' Puts back 100 even when an assert fails, because the manager outlives this test and
            ' other tests read MINLENGTH at the application level as 100.
            pMgr.SetFunctionParam("HydroConfig", "DrainageLines", "MINLENGTH", "100", "")
        End Try
    End Sub

    ''' <summary>Reaches ApConfig's Protected Shared flags; New runs initConfig when the XML counts as not loaded.</summary>
    Private Class ConfigAccess
        Inherits ApConfig
        ''' <summary>
        ''' Takes the bare file name that WriteConfig returns (the file is written in
        ''' Session.BinFolder) and passes False and "Hd" through unchanged.
        ''' </summary>
        Public Sub New(ByVal sFile As String)
            MyBase.New(Session.App, sFile, False, "Hd")
        End Sub
        ''' <summary>
        ''' The order of the five fields is fixed, because Restore reads them back by index; a new
        ''' field must be added to both.
        ''' </summary>
        Public Shared Function Save() As Object()
            Return New Object() {m_xmlLoaded, m_logFileOpened, m_logFileName, m_ConfigNodeName, m_HelpFileName}
        End Function
        Public Shared Sub Restore(ByVal st() As Object)
            m_xmlLoaded = st(0) : m_logFileOpened = st(1) : m_logFileName = st(2)
            m_ConfigNodeName = st(3) : m_HelpFileName = st(4)
        End Sub
        ''' <summary>
        ''' Clears only the load flag, the log flag and the log name; the node and help names stay
        ''' until the next load overwrites them.
        ''' </summary>
        Public Shared Sub Unload()
            m_xmlLoaded = False : m_logFileOpened = False : m_logFileName = ""
        End Sub
        Public Shared ReadOnly Property LogOpen() As Boolean
            Get
                Return m_logFileOpened
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Writes a minimal configuration whose ConfigNodeName points at node T, which has LogFile as
    ''' its only parameter; sLogFile is pasted in unescaped, so it must be plain text that is valid
    ''' inside XML.
    ''' </summary>
    Private Shared Function WriteConfig(ByVal sName As String, ByVal sLogFile As String) As String
        File.WriteAllText(Path.Combine(Session.BinFolder, sName & ".xml"),
            "<ApApplications ConfigNodeName=""T""><T><ProgParams><LogFile>" & sLogFile & "</LogFile></ProgParams></T></ApApplications>")
        Return sName & ".xml"
    End Function

    <Test>
    Public Sub LogFileHeaderNoLogAndLogLines()
        ' Loads the shipped configuration so that apProgMgr and its XML document exist to be
        ' saved.
        Session.Command(Of ApNExportToExcel)()
        Dim st() As Object = ConfigAccess.Save()
        Dim pMgr As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr
        ' Takes the whole shipped document through its root so it can be written to sKeep and
        ' reloaded in Finally once the test's own files have replaced it.
        Dim xDoc As Xml.XmlNode = MSXML2.DomNode.Unwrap(pMgr.pXMLMgr.GetNodeByName("ApApplications", Nothing)).OwnerDocument
        Dim sKeep As String = Path.Combine(Session.BinFolder, "IxtaZaKeep.xml")
        Dim sLog As String = Path.Combine(Session.BinFolder, "IxtaZaLog.log")
        File.WriteAllText(sKeep, xDoc.OuterXml)
        Try
            ' the XML's LogFile names the log, although the caller asked for none
            ConfigAccess.Unload()
            ' The log becomes the LogFile value plus .log in BinFolder, which is the path sLog
            ' reads.
            Dim cfg As New ConfigAccess(WriteConfig("IxtaZaLog", "IxtaZaLog"))
            Assert.IsTrue(ApConfig.xmlFileRead)
            Assert.AreEqual("T", ApConfig.configNodeName)
            ApConfig.write2Log("plain line")
            ' The third argument is a start tick count two seconds back, so the elapsed suffix
            ' must read 2.xxx s.
            ApConfig.write2Log("timed line", True, Now.Ticks - 2 * TimeSpan.TicksPerSecond)
            Dim lines() As String = File.ReadAllLines(sLog)
            ' Four lines: the header and the start line written by the load, then the two lines
            ' written here.
            Assert.AreEqual(4, lines.Length)
            StringAssert.StartsWith("---- IxtaZaLog log opened ", lines(0))
            StringAssert.IsMatch("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d .*started with xml node=T \[\d+\.\d{3} s\]$", lines(1))
            Assert.AreEqual("plain line", lines(2))
            StringAssert.IsMatch("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d timed line \[2\.\d{3} s\]$", lines(3))
            ' NOLOG, in any case and with spaces: no log, and write2Log writes nowhere
            ConfigAccess.Unload()
            ' cfg is reassigned only to run the constructor again after Unload.
            cfg = New ConfigAccess(WriteConfig("IxtaZaNoLog", " NoLog "))
            Assert.AreEqual("T", ApConfig.configNodeName)
            Assert.IsFalse(ConfigAccess.LogOpen)
            ApConfig.write2Log("lost line")
            ' The first log still has four lines, so the lost line was written nowhere.
            Assert.AreEqual(4, File.ReadAllLines(sLog).Length)
            Assert.IsFalse(File.Exists(Path.Combine(Session.BinFolder, " NoLog .log")))
        Finally
            ' The shipped XML is reloaded before the saved flags are put back, and the files are
            ' deleted last, once no loaded configuration refers to them.
            pMgr.LoadXml(sKeep)
            ConfigAccess.Restore(st)
            For Each f In New String() {sKeep, sLog, "IxtaZaLog.xml", "IxtaZaNoLog.xml"}
                File.Delete(Path.Combine(Session.BinFolder, f))
            Next
        End Try
    End Sub
End Class
