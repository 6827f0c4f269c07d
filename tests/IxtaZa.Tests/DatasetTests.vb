Imports IxtaZa
Imports ESRI.ArcGIS.Geodatabase

' Fields, domains, datasets, files and colours.
<TestFixture>
Public Class DatasetTests
    ''' <summary>
    ''' Copies the sample shapefile into a fresh folder under the name sAs, hands the folder back
    ''' through sFolder, and opens the copy, so tests can change it without touching the sample.
    ''' </summary>
    Private Shared Function OpenCopy(sName As String, sAs As String, ByRef sFolder As String) As IFeatureClass
        sFolder = Session.NewFolder("data")
        CopyShapefile(sName, sFolder, sAs)
        Dim ws As IFeatureWorkspace = ApConfig.apProgMgr.pUtils.OpenVectorWorkSpace(sFolder, 0)
        Return ws.OpenFeatureClass(sAs)
    End Function

    <Test>
    Public Sub DeletesFieldsByNameOrGivenField()
        ' Each test here calls Make before apProgMgr.pUtils is used.
        Dim cfg = DataConfig.Make()
        Dim sFolder As String = ""
        Dim fc = OpenCopy("Streams", "s", sFolder)
        ' Lower-case "type" removes TYPE, so the name is matched regardless of case.
        Assert.IsTrue(cfg.deleteField(fc, "type"))
        Assert.AreEqual(-1, fc.FindField("TYPE"))
        Assert.IsFalse(cfg.deleteField(fc, "NOSUCH"))
        ' the given field wins over the name
        Assert.IsTrue(cfg.deleteField(fc, "LENGTH_KM", fc.Fields.Field(fc.FindField("NAME"))))
        Assert.AreEqual(-1, fc.FindField("NAME"))
        Assert.IsFalse(cfg.deleteField(fc, "FID"), "the OID field cannot go")
        ' Of the five fields (FID, shape, NAME, LENGTH_KM, TYPE), three remain.
        Assert.AreEqual(3, fc.Fields.FieldCount)
        ' the .dbf on disk lost the two columns; the records keep their values
        Dim sCopy As String = Session.NewFolder("dbf")
        ' The .dbf is copied under a new name and opened as a plain table, so the check reads what
        ' is on disk rather than the open feature class.
        File.Copy(Path.Combine(sFolder, "s.dbf"), Path.Combine(sCopy, "t.dbf"))
        Dim t = CType(ApConfig.apProgMgr.pUtils.OpenVectorWorkSpace(sCopy, 0), IFeatureWorkspace).OpenTable("t")
        ' Two fields: the object id column and LENGTH_KM.
        Assert.AreEqual({"2", "LENGTH_KM"}, {CStr(t.Fields.FieldCount), t.Fields.Field(1).Name})
        ' Value(2) of the feature (after FID and the shape) and Value(1) of the table row are both
        ' LENGTH_KM.
        Assert.AreEqual(fc.Search(Nothing, False).NextRow.Value(2), t.Search(Nothing, False).NextRow.Value(1))
        Assert.AreEqual(fc.FeatureCount(Nothing), t.RowCount(Nothing))
    End Sub

    <Test>
    Public Sub CopiesDomainsThatTheTargetLacks()
        DataConfig.Make()
        Dim utils = ApConfig.apProgMgr.pUtils
        Dim sFolder As String = Session.NewFolder("from")
        Dim src As IWorkspaceDomains = utils.OpenVectorWorkSpace(sFolder, 0)
        Dim dst As IWorkspaceDomains = utils.OpenVectorWorkSpace(Session.NewFolder("to"), 0)
        Dim material As New CodedValueDomainClass With {.Name = "Material"}
        material.AddCode(1, "Steel") : material.AddCode(2, "Concrete")
        src.AddDomain(material)
        ' The source's Status has no codes, and the target's STATUS differs from it only in letter
        ' case.
        src.AddDomain(New CodedValueDomainClass With {.Name = "Status"})
        Dim status As New CodedValueDomainClass With {.Name = "STATUS"}
        status.AddCode(0, "Old")
        dst.AddDomain(status)
        ' Returns True after copying Material; Status is skipped because the target already has
        ' that name in another case.
        Assert.IsTrue(ApFunctions.CopyAllDomains(src, dst))
        Dim copy As ICodedValueDomain = dst.DomainByName("Material")
        ' A distinct object with both codes, so the domain was copied rather than shared.
        Assert.AreNotSame(material, copy)
        Assert.AreEqual(2, copy.CodeCount)
        Assert.AreSame(status, dst.DomainByName("Status"), "kept, not overwritten")
        Assert.IsFalse(ApFunctions.CopyAllDomains(src, utils.OpenRasterWorkspace(sFolder)), "no domains there")
    End Sub

    <Test>
    Public Sub DeletesDatasetsFoldersAndFiles()
        DataConfig.Make()
        Dim sFolder As String = ""
        Dim fc = OpenCopy("Basins", "old", sFolder)
        ' Deleting the feature class removes all of its files and leaves the folder empty.
        Assert.IsTrue(ApFunctions.DeleteDataset(fc))
        Assert.AreEqual(0, Directory.GetFiles(sFolder).Length)
        Assert.IsFalse(ApFunctions.DeleteDataset(CType(fc, IDataset).Workspace), "a workspace cannot be deleted")
        Dim sFile As String = Path.Combine(sFolder, "a.txt")
        File.WriteAllText(sFile, "a")
        Assert.IsTrue(ApFunctions.DeleteFile(sFile))
        Assert.IsFalse(File.Exists(sFile))
        Directory.CreateDirectory(Path.Combine(sFolder, "sub"))
        File.WriteAllText(Path.Combine(sFolder, "sub", "b.txt"), "b")
        ' Removes the folder together with its subfolder and file.
        Assert.IsTrue(ApFunctions.DeleteFolder(sFolder))
        Assert.IsFalse(Directory.Exists(sFolder))
        ' A second call on the folder that is now gone returns False.
        Assert.IsFalse(ApFunctions.DeleteFolder(sFolder), "a missing folder")
    End Sub

    <Test>
    Public Sub GivesColoursByBase()
        DataConfig.Make()
        Dim utils = ApConfig.apProgMgr.pUtils
        ' Each array holds a base followed by the red, green and blue values that getAColor must
        ' return for it.
        For Each c In {({4, 0, 235, 0}), ({2, 0, 0, 245}), ({60, 0, 0, 0})}
            Dim rgb = ApFunctions.getAColor(utils, c(0))
            Assert.AreEqual({c(1), c(2), c(3)}, {rgb.Red, rgb.Green, rgb.Blue}, "base " & c(0))
        Next
    End Sub
End Class
