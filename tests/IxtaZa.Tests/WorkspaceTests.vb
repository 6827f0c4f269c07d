Imports IxtaZa
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

' Jobs 8 and 9: coverages, and the editor on workspaces that are not file-system ones.
<TestFixture>
Public Class WorkspaceTests
    ' A database workspace, which the stand-ins do not have.
    Private Class DbWorkspace
        Implements IWorkspace
        Public ReadOnly Property PathName As String = "db" Implements IWorkspace.PathName
        ''' <summary>
        ''' Its type is a local database workspace rather than a file-system one, so startEditor
        ''' opens an edit session for it below.
        ''' </summary>
        Public ReadOnly Property Type As esriWorkspaceType = esriWorkspaceType.esriLocalDatabaseWorkspace Implements IWorkspace.Type
    End Class

    <Test>
    Public Sub OpensCoverageClassesByAliasThenByTypeName()
        Dim cfg = DataConfig.Make()
        Dim sFolder As String = Session.NewFolder("covers")
        ' Both shapefiles go into the same roads subfolder, which forms the coverage roads; the
        ' aliases arc and label are read back below.
        CopyShapefile("Streams", Path.Combine(sFolder, "roads"), "arc")
        CopyShapefile("Basins", Path.Combine(sFolder, "roads"), "label")
        Dim ws = cfg.openAIWorkspace(sFolder)
        Assert.IsNotNull(ws)
        ' A folder that does not exist gives Nothing rather than an exception.
        Assert.IsNull(cfg.openAIWorkspace(Path.Combine(sFolder, "missing")))
        ' by Desc, ignoring case, before the type name
        Dim fc = cfg.openAICoverage("roads", sFolder, cfg.getTypeName(esriGeometryType.esriGeometryPolyline), "LABEL")
        ' Desc "LABEL" matches the alias label despite the case difference, and it wins over the
        ' polyline type name.
        Assert.AreEqual("label", fc.AliasName)
        ' no class by Desc: the type name, from the given workspace
        fc = cfg.openAICoverage("roads", "", cfg.getTypeName(esriGeometryType.esriGeometryLine), "nomatch", ws)
        ' With an empty folder the class comes from ws; Desc matches nothing, so the line type
        ' name selects arc.
        Assert.AreEqual("arc", fc.AliasName)
        ' Nothing is returned in each case here: no polygon class in roads with an empty Desc, an
        ' unknown coverage, and a geometry type without a type name.
        Assert.IsNull(cfg.openAICoverage("roads", sFolder, cfg.getTypeName(esriGeometryType.esriGeometryPolygon), ""))
        Assert.IsNull(cfg.openAICoverage("nocover", sFolder, "arc", ""))
        Assert.IsNull(cfg.getTypeName(esriGeometryType.esriGeometryMultiPatch))
    End Sub

    <Test>
    Public Sub EditsOnlyWorkspacesThatAreNotFileSystemOnes()
        DataConfig.Make()
        Dim pUID As New UID With {.Value = "esriCore.editor"}
        Dim editor As IEditor = Session.App.FindExtensionByCLSID(pUID)
        ' The shapefile workspace over the document folder is file-system based, so startEditor
        ' must not open a session on it.
        Dim shpWs As IWorkspace = ApConfig.apProgMgr.pUtils.OpenVectorWorkSpace(Session.DocFolder, 0)
        Dim streams As IFeatureClass = CType(shpWs, IFeatureWorkspace).OpenFeatureClass("Streams")
        Dim dbWs As IWorkspace = New DbWorkspace
        Try
            Assert.IsTrue(ApConfig.startEditor(shpWs, streams))
            Assert.AreEqual(esriEditState.esriStateNotEditing, editor.EditState, "file-system workspace")
            ' The database workspace does start editing, and the edit state is read from the
            ' application's editor extension.
            Assert.IsTrue(ApConfig.startEditor(dbWs, streams))
            Assert.AreEqual(esriEditState.esriStateEditing, editor.EditState)
            ' Starting again while a session is open still reports True.
            Assert.IsTrue(ApConfig.startEditor(dbWs), "already editing: nothing started")
            ' Stopping on the file-system workspace reports True but leaves the database session
            ' running.
            Assert.IsTrue(ApConfig.stopEditor(shpWs, True, "edit"))
            Assert.AreEqual(esriEditState.esriStateEditing, editor.EditState, "file-system workspace")
            Assert.IsTrue(ApConfig.stopEditor(dbWs, True, "edit"))
            Assert.AreEqual(esriEditState.esriStateNotEditing, editor.EditState)
            ' Stopping when nothing is being edited still reports True, while a Nothing workspace
            ' makes startEditor return False.
            Assert.IsTrue(ApConfig.stopEditor(dbWs, False, "edit"), "nothing to stop")
            Assert.IsFalse(ApConfig.startEditor(Nothing))
        Finally
            ' Ends any session left open after a failed assertion, discarding its edits; errors
            ' from StopOperation are ignored because no operation may be open.
            If editor.EditState = esriEditState.esriStateEditing Then
                Try : editor.StopOperation("") : Catch : End Try
                editor.StopEditing(False)
            End If
        End Try
    End Sub
End Class
