Imports IxtaZa
Imports System.Xml
Imports ESRI.ArcGIS.Carto

' ApConfig as the program has it (configuration loaded by a command); sets lastPath.
Friend Class DataConfig
    Inherits ApConfig
    ''' <summary>
    ''' The constructor is private, so instances come only from Make, after the configuration is
    ''' loaded.
    ''' </summary>
    Private Sub New()
        MyBase.New(Session.App, ApNConfig.XML_CONFIG)
    End Sub
    Public Shared Function Make(Optional sStartFolder As String = "") As DataConfig
        ' Running the command loads the configuration that the base constructor and loadLayers
        ' read.
        Session.Command(Of ApNResetTargets)()
        ' lastPath is shared and is read as the start folder of loadLayers' folder dialog; the HUC
        ' parameter comes from that folder's last name.
        lastPath = sStartFolder
        Return New DataConfig
    End Function
End Class

Friend Module DataFiles
    ' A sample shapefile copied as sNewName.
    Public Sub CopyShapefile(sName As String, sFolder As String, sNewName As String)
        Directory.CreateDirectory(sFolder)
        ' Every file whose base name is sName is copied under the new base name with its extension
        ' kept, so a shapefile's parts stay together; File.Copy does not overwrite, so each name
        ' can be used once per folder.
        For Each f In Directory.GetFiles(Path.Combine(Session.BinFolder, "..", "stubs", "ArcMap", "sample"), sName & ".*")
            File.Copy(f, Path.Combine(sFolder, sNewName & Path.GetExtension(f)))
        Next
    End Sub

    ' An ESRI ASCII grid at 0,0, values row by row from the top.
    Public Sub WriteGrid(sFile As String, nCols As Integer, nCell As Integer, values() As Integer)
        ' nrows is values.Length \ nCols; e.g. 4 values over 2 columns give 2 rows of 10-unit
        ' cells, with any remainder dropped.
        File.WriteAllText(sFile, String.Format("ncols {0} nrows {1} xllcorner 0 yllcorner 0 cellsize {2} NODATA_value -9999 ", _
            nCols, values.Length \ nCols, nCell) & String.Join(" ", values))
    End Sub

    Public Function ApLayersNode(sXml As String) As MSXML2.IXMLDOMNode
        Dim doc As New XmlDocument
        ' The wrapping root lets the fragment hold several ApLayer elements.
        doc.LoadXml("<ApLayers>" & sXml & "</ApLayers>")
        Return MSXML2.DomNode.Wrap(doc.DocumentElement)
    End Function

    ' Types into the InputBox and presses OK.
    Public Function Answer(sText As String) As Action(Of Form)
        Return Sub(f)
                   ' The first TextBox found on the form gets the text.
                   Dialogs.FindControl(Of TextBox)(f, Function(t) True).Text = sText
                   Dialogs.Click("OK")(f)
               End Sub
    End Function
End Module

' loadLayers from a data folder, layer files applied.
<TestFixture>
Public Class LoadLayersTests
    ''' <summary>
    ''' Dem is a grid, River has an empty Alias, Basin is a coverage, and Lake has no data in the
    ''' folder, so only three load.
    ''' </summary>
    Const Layers As String = _
        "<ApLayer TagName='Dem' Name='dem' Alias='DEM'/>" & _
        "<ApLayer TagName='River' Name='rivers' Alias='' ShapeType='esriGeometryPolyline'/>" & _
        "<ApLayer TagName='Basin' Name='basins' Alias='Basins' Desc='Basin polygons' ShapeType='esriGeometryPolygon'/>" & _
        "<ApLayer TagName='Lake' Name='lakes'/>"

    Private Shared Function Param(sName As String) As String
        ' Reads a DrainageLines parameter of HydroConfig, "" when it is missing.
        Return ApConfig.apProgMgr.GetFunctionParam("HydroConfig", "DrainageLines", sName, "")
    End Function

    <Test>
    Public Sub LoadsGridsShapefilesCoveragesAndAppliesLayerFiles()
        ' The folder name is what loadLayers stores as the HUC.
        Dim sData As String = Session.NewFolder("01020304")
        WriteGrid(Path.Combine(sData, "dem.asc"), 2, 10, {1, 2, 3, 4})
        CopyShapefile("Basins", sData, "dem")          ' the grid wins
        CopyShapefile("Streams", sData, "rivers")
        CopyShapefile("Basins", Path.Combine(sData, "basins"), "polygon")  ' coverage basins
        ' the application's layer files (lyrFilePathWBS)
        Dim sAppLyr As String = Path.Combine(Session.BinFolder, "lyrfiles")
        Dim sDocLyr As String = Path.Combine(Session.DocFolder, "lyrfiles")
        Directory.CreateDirectory(sAppLyr)
        ' The renderer uses NAME and TYPE, which the Streams copy has, and the file also carries a
        ' label class and display settings.
        File.WriteAllText(Path.Combine(sAppLyr, "rivers.lyr"), "<Layer displayField='NAME' displayAnnotation='true'>" & _
            "<Renderer type='UniqueValue' fields='NAME,TYPE'/><LabelClass class='R' expression='[NAME]' where='TYPE = 1'/></Layer>")
        ' The renderer's field TYPE is missing from the basins coverage, so a simple renderer is
        ' expected instead.
        File.WriteAllText(Path.Combine(sAppLyr, "Basins.lyr"), "<Layer displayField='AREA_KM2'><Renderer type='UniqueValue' fields='TYPE'/></Layer>")
        ' the folder as Windows writes it: the HUC is the name after the last backslash
        Dim cfg = DataConfig.Make(Path.GetDirectoryName(sData) & "\" & Path.GetFileName(sData))
        Dim pMap As New Map
        Dim sMsg As String = ""
        Try
            ' Only the folder dialog is expected, and it is answered with OK.
            Using d As New Dialogs(Dialogs.Click("OK"))
                Assert.IsTrue(cfg.loadLayers(pMap, ApLayersNode(Layers), "", "DrainageLines", "DATAHUC", sMsg))
                Assert.AreEqual(1, d.Seen.Count, "only the folder dialog")
            End Using
            StringAssert.StartsWith("3 layer(s) loaded from ", sMsg)
            ' The map's index 0 is the top layer, so the layers appear in the reverse of their
            ' configuration order: Basin, River, Dem.
            Dim basins = CType(pMap.Layer(0), IGeoFeatureLayer)
            ' The layer's name comes from Alias, and the feature class alias is the coverage's
            ' polygon class.
            Assert.AreEqual({"Basins", "polygon"}, {basins.Name, basins.FeatureClass.AliasName})
            Assert.IsInstanceOf(Of SimpleRendererClass)(basins.Renderer, "no field TYPE")
            Assert.AreEqual("AREA_KM2", basins.DisplayField)
            Dim river = CType(pMap.Layer(1), IGeoFeatureLayer)
            Assert.AreEqual("River", river.Name, "TagName when Alias is empty")
            Assert.AreEqual(2, CType(river.Renderer, IUniqueValueRenderer).FieldCount)
            Assert.AreEqual({"NAME", "True"}, {river.DisplayField, CStr(river.DisplayAnnotation)})
            Dim props As IAnnotateLayerProperties = Nothing
            ' The first annotation class takes the where clause and expression from the layer
            ' file, but its class is named Default, not R.
            river.AnnotationProperties.QueryItem(0, props, Nothing, Nothing)
            Assert.AreEqual({"Default", "TYPE = 1", "[NAME]"}, {props.Class, props.WhereClause, CType(props, ILabelEngineLayerProperties).Expression})
            Assert.IsInstanceOf(Of IRasterLayer)(pMap.Layer(2))
            Assert.AreEqual("dem", pMap.Layer(2).Name)
            ' The HUC is the folder's last name, stored under DATAHUC.
            Assert.AreEqual("01020304", Param("DATAHUC"))
            ' The application's layer files are copied into the document folder.
            Assert.IsTrue(File.Exists(Path.Combine(sDocLyr, "Basins.lyr")), "copied beside the document")
            ' the grid and the river are found again in the map: no dialog, nothing added
            Using d As New Dialogs()
                ' Both entries are already in the map by name, so nothing is asked and nothing is
                ' added.
                Assert.IsTrue(cfg.loadLayers(pMap, ApLayersNode("<ApLayer Name='dem'/><ApLayer Name='rivers'/>"), "", "DrainageLines", "DATAHUC", sMsg))
                Assert.AreEqual(0, d.Seen.Count)
            End Using
            Assert.AreEqual(3, pMap.LayerCount)
            ' copyLayerFiles copies only what the pattern matches
            File.WriteAllText(Path.Combine(sAppLyr, "notes.txt"), "")
            Dim sTarget As String = Session.NewFolder("lyrcopy")
            ApConfig.copyLayerFiles(sAppLyr, sTarget, "*.lyr", False)
            CollectionAssert.AreEquivalent({"Basins.lyr", "rivers.lyr"}, Directory.GetFiles(sTarget).Select(Function(f) Path.GetFileName(f)))
        Finally
            ' The DATAHUC node and the layer files are removed so that later tests see the shipped
            ' configuration and folders unchanged.
            Dim n = ApConfig.apProgMgr.GetFunctionParamNode("HydroConfig", "DrainageLines", "DATAHUC", "")
            If n IsNot Nothing Then n.parentNode.removeChild(n)
            For Each sDir In {sAppLyr, sDocLyr}
                File.Delete(Path.Combine(sDir, "rivers.lyr"))
                File.Delete(Path.Combine(sDir, "Basins.lyr"))
                File.Delete(Path.Combine(sDir, "notes.txt"))
            Next
        End Try
    End Sub

    <Test>
    Public Sub AllPresentCancelAndHucPrompt()
        Dim cfg = DataConfig.Make(Session.NewFolder("hucless"))
        ' sMsg is left as it was when no layer has to be loaded.
        Dim sMsg As String = "kept"
        Dim pDocMap As IMap = ApConfig.pMap
        Dim missing = ApLayersNode("<ApLayer Name='nowhere'/>")
        Using d As New Dialogs()
            ' Streams is already in the document map.
            Assert.IsTrue(cfg.loadLayers(pDocMap, ApLayersNode("<ApLayer Name='Streams'/>"), "", "DrainageLines", "MINLENGTH", sMsg))
            Assert.AreEqual("kept", sMsg)
            Assert.AreEqual(0, d.Seen.Count, "all in the map: no dialog")
        End Using
        Using d As New Dialogs(Dialogs.Click("Cancel"))
            ' A missing layer opens the folder dialog; cancelling it makes loadLayers return
            ' False.
            Assert.IsFalse(cfg.loadLayers(pDocMap, missing, "", "DrainageLines", "MINLENGTH", sMsg))
        End Using
        ' The stored value is saved so the finally block can put it back.
        Dim sOld As String = Param("MINLENGTH")
        Try
            ' a non-numeric answer is refused, then a number taken
            Using d As New Dialogs(Dialogs.Click("OK"), Answer("abc"), Dialogs.Click("OK"), Answer("12345678"))
                Assert.IsTrue(cfg.loadLayers(pDocMap, missing, "", "DrainageLines", "MINLENGTH", sMsg))
                Assert.AreEqual(4, d.Seen.Count)
            End Using
            ' Nothing named nowhere is in the folder, yet the call still succeeds once the
            ' parameter is given.
            StringAssert.StartsWith("0 layer(s) loaded from ", sMsg)
            Assert.AreEqual("12345678", Param("MINLENGTH"))
        Finally
            ' Restores the shipped value for the other tests.
            ApConfig.apProgMgr.SetFunctionParam("HydroConfig", "DrainageLines", "MINLENGTH", sOld, "")
        End Try
    End Sub
End Class
