Imports FM_ESRI_Bkgnd
Imports Trimble.TPS.Tools

''' <summary>The rules and error paths that the jobs rest on.</summary>
Public Class RuleTests
    <Fact>
    Public Sub IniNamesMatchWhateverTheirCaseAndMissingValuesAreEmpty()
        ' Section and key are written in lower case and read back below in other cases.
        writeIni("[Settings]|gridsize=250")
        Dim ini As New IniFile
        Assert.Equal("250", ini("SETTINGS", "GridSize"))
        ' A missing key or a missing section reads as an empty string rather than failing.
        Assert.Equal("", ini("Settings", "Missing"))
        Assert.Equal("", ini("Missing", "GridSize"))
        ini("search", "LAYER") = "Roads"
        ini.Save()
        Dim saved As New IniFile
        Assert.Equal("Roads", saved("SEARCH", "layer"))
        ' Saving the new SEARCH section must keep the values already in the file.
        Assert.Equal("250", saved("Settings", "GridSize"))
    End Sub

    Private Shared Function startWithRoads() As frmMain
        Return startProgram("[MAPCONTROL]|MODE=ESRI|[MapControl]|Layers=?" & dataFile("roads.lyr") & "-ON")
    End Function

    <Fact>
    Public Sub AFailedSaveIsRetriedUnderANewName()
        Using frm As frmMain = startWithRoads()
            Dim sSite As String = Path.Combine(newFolder(), "Site")
            ' A folder named Site.vdf makes writing that file fail, so the export retries and
            ' writes Site_T1.vdf instead.
            Directory.CreateDirectory(Path.Combine(sSite, "Site.vdf"))
            frm.splitEsri(sSite)
            Assert.Contains("High Street", File.ReadAllText(Path.Combine(sSite, "Site_T1.vdf")))
        End Using
    End Sub

    <Fact>
    Public Sub ABadGridSizeOrMaxEntitiesExportsNothingAndFailsTheExport()
        Using frm As frmMain = startWithRoads()
            Dim sFolder As String = newFolder()
            setArgument(frm, "MAXENTITIES", "1")
            frm.txtGridSize.Text = "0"
            ' A grid size of 0 must write no tile and leave gbExportComplete False.
            frm.splitEsri(sFolder)
            Assert.Empty(Directory.GetFiles(sFolder))
            Assert.False(CBool(field(frm, "gbExportComplete")))

            frm.txtGridSize.Text = "100"
            ' A MAXENTITIES value that is not a number fails in the same way. The folder is
            ' reused, so it still being empty shows that neither run wrote anything.
            setArgument(frm, "MAXENTITIES", "many")
            frm.splitEsri(sFolder)
            Assert.Empty(Directory.GetFiles(sFolder))
            Assert.False(CBool(field(frm, "gbExportComplete")))
        End Using
    End Sub
End Class
