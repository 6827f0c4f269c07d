Imports ESRI.ArcGIS.Framework

''' <summary>
''' One document for the whole run, opened as the ArcMap stand-in opens it (the extensions
''' loaded), on a copy of the sample document, since ApConfig keeps the application and the
''' manager in Shared fields.
''' </summary>
<SetUpFixture>
Public Class Session
    Public Shared App As AppRef
    Public Shared DocFolder As String
    Public Shared BinFolder As String = Path.GetDirectoryName(GetType(Session).Assembly.Location)

    <OneTimeSetUp>
    Public Sub OpenDocument()
        DocFolder = NewFolder("doc")
        For Each f In Directory.GetFiles(Path.Combine(BinFolder, "..", "stubs", "ArcMap", "sample"))
            File.Copy(f, Path.Combine(DocFolder, Path.GetFileName(f)))
        Next
        App = ArcMap.Host.OpenDocument(DocFolder)
    End Sub

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Shared Function NewFolder(ByVal sName As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "IxtaZaTests", Guid.NewGuid().ToString("N"), sName)
        Directory.CreateDirectory(sPath)
        Return sPath
    End Function

    ''' <summary>A command created and handed the application, as the host does.</summary>
    Public Shared Function Command(Of T As {ESRI.ArcGIS.Utility.BaseClasses.BaseCommand, New})() As T
        Dim cmd As New T
        cmd.OnCreate(App)
        Return cmd
    End Function
End Class

''' <summary>
''' Answers the modal dialogs that the code under test opens, in order, as a user would: each
''' answer gets the next modal form shown; a form with no answer left is closed. Seen keeps the
''' title and the texts of every answered form.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Private ReadOnly m_answers As New Queue(Of Action(Of Form))
    Private ReadOnly m_done As New List(Of Form)
    Private WithEvents m_timer As New Timer With {.Interval = 50}
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ByVal ParamArray answers() As Action(Of Form))
        For Each a In answers
            m_answers.Enqueue(a)
        Next
        m_timer.Start()
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
        For Each f As Form In Application.OpenForms
            If f.Modal AndAlso f.Visible AndAlso Not m_done.Contains(f) Then
                m_done.Add(f)
                Seen.Add(f.Text & ": " & TextOf(f))
                ' Answered after this tick returns, so that a dialog the answer opens is seen too.
                Dim answer As Action(Of Form) = If(m_answers.Count > 0, m_answers.Dequeue(), Sub(x) x.Close())
                f.BeginInvoke(answer, f)
                Exit For
            End If
        Next
    End Sub

    Private Shared Function TextOf(ByVal c As Control) As String
        Dim s As String = ""
        For Each child As Control In c.Controls
            s &= child.Text & " " & TextOf(child)
        Next
        Return s
    End Function

    ''' <summary>Clicks the form's button with this text (Yes, No, OK, Cancel, ...).</summary>
    Public Shared Function Click(ByVal sText As String) As Action(Of Form)
        Return Sub(f) FindControl(Of Button)(f, Function(b) b.Text.Replace("&", "") = sText).PerformClick()
    End Function

    ''' <summary>Picks an entry of the list dialog and confirms it.</summary>
    Public Shared Function Choose(ByVal sItem As String) As Action(Of Form)
        Return Sub(f)
                   Dim lst = FindControl(Of ListBox)(f, Function(l) True)
                   lst.SelectedIndex = lst.Items.IndexOf(sItem)
                   Click("OK")(f)
               End Sub
    End Function

    Public Shared Function FindControl(Of T As Control)(ByVal parent As Control, ByVal test As Func(Of T, Boolean)) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso test(CType(c, T)) Then Return CType(c, T)
            Dim inner As T = FindControl(Of T)(c, test)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Stop()
    End Sub
End Class
