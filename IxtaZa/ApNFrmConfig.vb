' Lets the user pick an application, one of its functions that has alternative configurations, a
' configuration and a level, then copies that configuration with ApNFunctions.CopyConfigNodes.
' init fills the application and level lists. Choosing an application reads its function-config
' nodes from the XML held by ApConfig.apProgMgr into cboFunctions, and choosing a function reads
' the dataset nodes under it into cboConfigs, so each list depends on the one above it. The
' bLoading flag keeps the application handler quiet while init refills that list. OK copies only
' when both dependent lists are enabled.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Imports ApFramework9

Public Class ApNFrmConfig

    ''' <summary>
    ''' Shared tooltip; each list handler sets it on its combo to the XML path that list was read
    ''' from, so the source node can be seen by hovering.
    ''' </summary>
    Dim pToolTip As New ToolTip
    Dim s As String
    ''' <summary>
    ''' True while init refills cboApplications, so cboApplications_SelectedIndexChanged returns at
    ''' once instead of querying the XML mid-fill; init and the application handler both reset it in
    ''' Finally.
    ''' </summary>
    Dim bLoading As Boolean = False
    ''' <summary>
    ''' Function name given to init; preselected in cboFunctions only when the application's configs
    ''' node has no active-node attribute.
    ''' </summary>
    Dim sFunctionName As String

    ''' <summary>
    ''' Shows a fixed explanation of the level, application, function and configuration choices.
    ''' </summary>
    Private Sub cmdHelp_Click _
      (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles cmdHelp.Click
        Dim s As String
        s = "Configuration will be applied to: " & vbCrLf & _
            "     (1) Application level = Update the application level configuration " & vbCrLf & _
            "     (2) Map [current MapFrame] level = Update the application level configuration " & vbCrLf & _
            "     (3) Application and Map = update both map and application's configurations." & vbCrLf & _
            "Applications - Name of the application node." & vbCrLf & _
            "Functions    - Name of the function that the configurations will be applied.  " & vbCrLf & _
            "  Only the functions with the alternative configurations available will appear." & vbCrLf & _
            "Configurations - list of the alternative configurations."
        ApConfigG.ShowMsg(s, MsgBoxStyle.OkOnly, "Set configuration to a function.")

    End Sub

    Private Sub Cancel_Click _
      (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub
    Private Sub cmdOK_Click _
      (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim iRet As Integer
        Dim pProgMgr As ApProgWorkMgr
        Dim iLevel As Integer
        Dim sErrMsg As String
        Try
            ' Both combos are disabled when the chosen application or function has no
            ' configurations, so nothing is copied and the form just closes.
            If Not (cboFunctions.Enabled = False Or cboConfigs.Enabled = False) Then
                pProgMgr = ApConfig.apProgMgr

                ' Maps the level index to the level number passed on, in the order init adds them:
                ' Application 0 → 1, Map 1 → 2, Both 2 → 3; with no selection iLevel stays 0.
                Select Case cboLevels.SelectedIndex
                    Case 0
                        iLevel = 1
                    Case 1
                        iLevel = 2
                    Case 2
                        iLevel = 3
                End Select
                ' The application name is passed as both source and target node, so the copy stays
                ' within one application; the function and configuration are identified by the
                ' combo texts.
                iRet = ApNFunctions.CopyConfigNodes( _
                                pProgMgr, cboApplications.Text, cboFunctions.Text, _
                                cboConfigs.Text, cboApplications.Text, iLevel, sErrMsg)
                If sErrMsg <> "" Then
                    pProgMgr.SetMsg("Configuration update is completed.")
                End If
            End If
        Catch ex As Exception
            ApConfigG.ShowMsg(Me.GetType().ToString() & ", " & ex.ToString, MsgBoxStyle.OkOnly, "")
        End Try

        ' Runs after the Try block whether the copy succeeded, returned a message or threw.
        Me.Close()

    End Sub

    Private Sub ApNFrmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Must be called before the form is shown to fill the lists. ConfigLevel 3, for example,
    ''' selects index 2, "Both Application and Map", which OK turns back into level 3; any value
    ''' outside 1–3 falls back to Application.
    ''' </summary>
    Public Sub init(Optional ByVal NodeName As String = "", Optional ByVal FunctionName As String = "", _
                    Optional ByVal Title As String = "Function Configurations", _
                    Optional ByVal ConfigLevel As Integer = 1)
        Dim i As Integer
        Dim nodeNames As ArrayList
        Try
            bLoading = True
            sFunctionName = FunctionName
            If Title = "" Then Title = "Function Configurations."

            Me.Text = Title
            nodeNames = ApConfig.GetApplicationNames
            cboApplications.Items.Clear()
            For i = 0 To nodeNames.Count - 1
                cboApplications.Items.Add(nodeNames(i))
            Next

            ' Cleared before the application is selected, so that selection runs
            ' cboApplications_SelectedIndexChanged and fills the function and configuration lists.
            bLoading = False
            'set application
            If NodeName <> "" Then
                ApFunctions.cboSetText(cboApplications, NodeName, False, False, False)
            Else
                ' With no application names, setting index 0 on the empty list throws and the
                ' Catch below reports it.
                cboApplications.SelectedIndex = 0
            End If

            cboLevels.Items.Clear()
            cboLevels.Items.Add("Application")
            cboLevels.Items.Add("Map")
            cboLevels.Items.Add("Both Application and Map")

            If ConfigLevel >= 1 And _
                ConfigLevel <= 3 Then
                cboLevels.SelectedIndex = ConfigLevel - 1
            Else
                cboLevels.SelectedIndex = 0
            End If
        Catch ex As Exception
            ApConfigG.ShowMsg(Me.GetType().ToString() & ", " & ex.ToString(), MsgBoxStyle.OkOnly, "")
            bLoading = False
        Finally
            bLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the path &lt;appnames
    ''' resource&gt;/&lt;application&gt;/&lt;ProgramNode&gt;/&lt;ApplicationFunctionConfigs&gt;,
    ''' lists the function-name attribute of each child node and preselects one.
    ''' </summary>
    Private Sub cboApplications_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboApplications.SelectedIndexChanged
        Dim i As Integer
        Dim pProgMgr As ApProgWorkMgr
        Dim pFunctionConfigsNode As MSXML2.IXMLDOMNode
        Dim pFunctionConfigNode As MSXML2.IXMLDOMNode
        Dim pFunctionConfigNodes As MSXML2.IXMLDOMNodeList
        Dim sActiveNode As String
        Dim sNodePath As String
        Dim sAttrValue As String
        If bLoading = True Then Exit Sub
        Try
            pProgMgr = ApConfig.apProgMgr
            sNodePath = pProgMgr.GetResString(ApKeyConstants.K_APUTILS_PF_CONFIGS_APPNAMES)
            sNodePath = ApNFunctions.AddSlash(sNodePath, "/")
            'The previous statement added slash to the end
            sNodePath = sNodePath & cboApplications.Text
            sNodePath = ApNFunctions.AddSlash(sNodePath, "/")
            sNodePath = sNodePath & pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_ProgramNode) & "/" & pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_ApplicationFunctionConfigs)
            ' If no node matches, reading childNodes on Nothing throws and the Catch disables both
            ' lists with their "No ... exist" texts, which also makes OK skip the copy.
            pFunctionConfigsNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName(sNodePath, Nothing)

            pFunctionConfigNodes = pFunctionConfigsNode.childNodes
            cboFunctions.Items.Clear()
            sActiveNode = pProgMgr.pXMLMgr.GetAttributeValue _
                (pFunctionConfigsNode, pProgMgr.GetResString(ApKeyConstants.K_XMLATTR_ActiveNode), Nothing)
            ' The configs node's active-node attribute wins; the function passed to init is only
            ' the fallback.
            If sActiveNode = "" Then sActiveNode = sFunctionName
            If Not pFunctionConfigNodes Is Nothing Then
                ' With no child nodes, cboFunctions stays empty and cboConfigs keeps what it
                ' showed before.
                If pFunctionConfigNodes.length > 0 Then
                    For i = 0 To pFunctionConfigNodes.length - 1
                        pFunctionConfigNode = pFunctionConfigNodes.Item(i)
                        sAttrValue = pProgMgr.pXMLMgr.GetAttributeValue(pFunctionConfigNode, pProgMgr.GetResString(ApKeyConstants.K_XMLATTR_FunctionName), Nothing)
                        cboFunctions.Items.Add(sAttrValue)
                    Next i
                    If cboFunctions.Items.Count > 0 Then
                        bLoading = False
                        ' The active function, or else the one init received, is preselected;
                        ' with neither the first function is taken.
                        If sActiveNode <> "" Then
                            ApFunctions.cboSetText(cboFunctions, sActiveNode, False, False, False)
                        Else
                            cboFunctions.SelectedIndex = 0
                        End If
                    End If
                    ' The tooltip shows the configs path, not the path of the selected function.
                    pToolTip.SetToolTip(cboFunctions, sNodePath)
                    cboFunctions.Enabled = True
                End If
                'only enable the combo with list of function
            Else
                'ok to clear it
                Me.cboFunctions.Items.Clear()
                Me.cboFunctions.Text = "No function configurations exist."
                Me.cboFunctions.Enabled = False
                Me.cboConfigs.Items.Clear()
                Me.cboConfigs.Text = "No dataset configurations exist."
                Me.cboConfigs.Enabled = False

            End If

        Catch

            Me.cboFunctions.Items.Clear()
            Me.cboFunctions.Text = "No function configurations exist."
            Me.cboFunctions.Enabled = False
            Me.cboConfigs.Items.Clear()
            Me.cboConfigs.Text = "No dataset configurations exist."
            Me.cboConfigs.Enabled = False
        Finally
            bLoading = False
        End Try
    End Sub

    Private Sub cboApplications_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboApplications.Click

    End Sub

    ''' <summary>
    ''' Has no bLoading check, so a selection change made by the application handler also refreshes
    ''' the configuration list.
    ''' </summary>
    Private Sub cboFunctions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFunctions.SelectedIndexChanged
        Dim i As Integer
        Dim pProgMgr As ApProgWorkMgr
        Dim pFunctionConfigNode As MSXML2.IXMLDOMNode
        Dim pFunctionConfigNodes As MSXML2.IXMLDOMNodeList
        Dim sActiveNode As String
        Dim sNodePath As String
        Dim sAttrValue As String
        Try
            pProgMgr = ApConfig.apProgMgr
            sNodePath = pProgMgr.GetResString(ApKeyConstants.K_APUTILS_PF_CONFIGS_APPNAMES)
            sNodePath = ApNFunctions.AddSlash(sNodePath, "/")
            'The previous statement added slash to the end
            sNodePath = sNodePath & cboApplications.Text
            sNodePath = ApNFunctions.AddSlash(sNodePath, "/")
            ' Extends the path to the ApplicationFunctionConfig node whose function-name attribute
            ' equals the chosen function, with the predicate wrapped by ApNConfig.K_AttrStart and
            ' K_AttrEnd, and then to that node's Datasets child.
            sNodePath = sNodePath & pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_ProgramNode) & "/" & _
                pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_ApplicationFunctionConfigs) & "/" & _
                pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_ApplicationFunctionConfig) & _
                ApNConfig.K_AttrStart & pProgMgr.GetResString(ApKeyConstants.K_XMLATTR_FunctionName) & "='" & Me.cboFunctions.Text & ApNConfig.K_AttrEnd & "/" & _
                pProgMgr.GetResString(ApKeyConstants.K_XMLNODE_Datasets)
            pFunctionConfigNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName(sNodePath, Nothing)
            ' The active-node attribute is read from the Datasets node itself and picks the
            ' preselected configuration; without it the first entry is chosen.
            sActiveNode = ApConfig.apProgMgr.pXMLMgr.GetAttributeValue _
                (pFunctionConfigNode, pProgMgr.GetResString(ApKeyConstants.K_XMLATTR_ActiveNode), Nothing)
            pFunctionConfigNodes = pFunctionConfigNode.childNodes
            cboConfigs.Items.Clear()
            If Not pFunctionConfigNodes Is Nothing Then
                If pFunctionConfigNodes.length > 0 Then
                    For i = 0 To pFunctionConfigNodes.length - 1
                        pFunctionConfigNode = pFunctionConfigNodes.Item(i)
                        ' Each dataset child is labelled by the same function-name attribute key
                        ' that names the functions.
                        sAttrValue = ApConfig.apProgMgr.pXMLMgr.GetAttributeValue(pFunctionConfigNode, ApConfig.apProgMgr.GetResString(ApKeyConstants.K_XMLATTR_FunctionName), Nothing)
                        cboConfigs.Items.Add(sAttrValue)
                    Next i
                    If Not Me.cboConfigs.Items.Count > 0 Then
                        'skip
                    Else
                        If sActiveNode <> "" Then
                            ApFunctions.cboSetText(Me.cboConfigs, sActiveNode, False, False, False)
                        Else
                            cboConfigs.SelectedIndex = 0
                        End If
                    End If

                    pToolTip.SetToolTip(cboConfigs, sNodePath)
                    cboConfigs.Enabled = True
                End If
                'only enable the conbo with list of function configs node
            Else
                'ok to clear it
                cboConfigs.Items.Clear()
                cboConfigs.Text = "No dataset configurations exist."
                cboConfigs.Enabled = False

            End If

        Catch
            ' Reached when the XML lookup fails, for example when the path matches no node and
            ' childNodes is read on Nothing; OK then skips the copy.
            cboConfigs.Items.Clear()
            cboConfigs.Text = "No dataset configurations exist."
            cboConfigs.Enabled = False
        End Try
    End Sub

End Class
