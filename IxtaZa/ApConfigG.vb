Imports System.IO

''' <summary>
''' Base of ApConfig: messages to the user, the log file, and file and folder helpers. All members
''' are Shared, so one log file serves every command of the process.
''' </summary>
Public Class ApConfigG
    Protected Shared m_logFileName As String = ""

    Public Sub New()
    End Sub

    Public Shared Function ShowMsg(ByVal sMsg As String, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                                   Optional ByVal sTitle As String = "") As MsgBoxResult
        Return MsgBox(sMsg, style, sTitle)
    End Function

    ''' <summary>
    ''' Appends one line to the log file that openLogFile opened, and does nothing when none is
    ''' open. bDateTime puts the date and time in front; lStart (ticks, -1 for none) adds the
    ''' seconds taken since then.
    ''' </summary>
    Public Shared Sub write2Log(ByVal sMsg As String, Optional ByVal bDateTime As Boolean = False, _
                                Optional ByVal lStart As Long = -1)
        If m_logFileName = "" Then Exit Sub
        Try
            Dim sLine As String = sMsg
            If bDateTime Then sLine = Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & sLine
            If lStart > 0 Then sLine = sLine & " [" & Format((Now.Ticks - lStart) / TimeSpan.TicksPerSecond, "0.000") & " s]"
            File.AppendAllText(m_logFileName, sLine & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens (creates or appends to) the log file sHeader.log in the application folder.
    ''' </summary>
    Public Shared Function openLogFile(ByVal sHeader As String) As Boolean
        Try
            Dim sFile As String = getAppPath() & sHeader & ".log"
            File.AppendAllText(sFile, "---- " & sHeader & " log opened " & Format(Now, "yyyy-MM-dd HH:mm:ss") & vbCrLf)
            m_logFileName = sFile
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The folder of this assembly, ending in a backslash.
    ''' </summary>
    Public Shared Function getAppPath() As String
        Return Path.GetDirectoryName(GetType(ApConfigG).Assembly.Location) & "\"
    End Function

    Public Shared Function fileExist(ByVal sPath As String) As Boolean
        Return File.Exists(sPath)
    End Function

    Public Shared Function dirExist(ByVal sPath As String) As Boolean
        Return Directory.Exists(sPath)
    End Function

    ''' <summary>
    ''' Creates the folder when it is missing; bCreated tells whether it was created here.
    ''' Returns whether the folder exists afterwards.
    ''' </summary>
    Public Shared Function makeSureDirExist(ByVal sPath As String, ByRef bCreated As Boolean) As Boolean
        bCreated = False
        Try
            If Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
                bCreated = True
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the file name of sFullName, e.g. "C:\data\book.xls" gives "book.xls", and fills
    ''' sPath with "C:\data\", sBaseName with "book" and sExt with "xls".
    ''' </summary>
    Public Shared Function getFileName(ByVal sFullName As String, Optional ByRef sPath As String = "", _
                                       Optional ByRef sBaseName As String = "", Optional ByRef sExt As String = "") As String
        Dim iSep As Integer = Math.Max(InStrRev(sFullName, "\"), InStrRev(sFullName, "/"))
        sPath = Left(sFullName, iSep)
        getFileName = Mid(sFullName, iSep + 1)
        Dim iDot As Integer = InStrRev(getFileName, ".")
        If iDot > 0 Then
            sBaseName = Left(getFileName, iDot - 1)
            sExt = Mid(getFileName, iDot + 1)
        Else
            sBaseName = getFileName
            sExt = ""
        End If
    End Function

    ''' <summary>
    ''' The date, and with bWithTime the time, as text that can stand in a file name, e.g.
    ''' "20261215_230405". The numeric arguments receive year, month, day, hour, minute, second
    ''' and millisecond.
    ''' </summary>
    Public Shared Function getDateTimeAsString(ByVal d As Date, ByVal bWithTime As Boolean, _
            Optional ByRef nYear As Integer = 0, Optional ByRef nMonth As Integer = 0, Optional ByRef nDay As Integer = 0, _
            Optional ByRef nHour As Integer = 0, Optional ByRef nMinute As Integer = 0, Optional ByRef nSecond As Integer = 0, _
            Optional ByRef nMillisecond As Integer = 0) As String
        nYear = d.Year : nMonth = d.Month : nDay = d.Day
        nHour = d.Hour : nMinute = d.Minute : nSecond = d.Second : nMillisecond = d.Millisecond
        Return IIf(bWithTime, Format(d, "yyyyMMdd_HHmmss"), Format(d, "yyyyMMdd"))
    End Function
End Class
