Imports FM_ESRI_Bkgnd
Imports Trimble.TPS.TpsGisMapControls

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One test a job of the program, started from its ini file as its users start it.</summary>
Public Class JobTests
    ''' <summary>
    ''' Each saved layer entry is "?" plus the file path plus "-ON" or "-OFF" for its visibility.
    ''' Here Roads is shown and Wells is hidden.
    ''' </summary>
    Private ReadOnly sRoadsAndWells As String = "?" & dataFile("roads.lyr") & "-ON?" & dataFile("wells.lyr") & "-OFF"

    ''' <summary>Starts in ESRI mode with Roads shown and Wells hidden; sMore adds ini lines.</summary>
    Private Function startEsri(Optional ByVal sMore As String = "") As frmMain
        ' Ini lines are joined with "|". The section is written once as [MAPCONTROL] and once as
        ' [mapcontrol], which only works because ini names match whatever their case.
        Return startProgram("[MAPCONTROL]|MODE=ESRI|[mapcontrol]|Layers=" & sRoadsAndWells & "|" & sMore)
    End Function

    Private Shared Function mapOf(ByVal frm As frmMain) As ItpsMapControl
        ' Reaches the form's tpsGisMapControl field by its name, so renaming that field breaks
        ' every test that calls this.
        Return CType(field(frm, "tpsGisMapControl"), ItpsMapControl)
    End Function

    Private Shared Function listed(ByVal items As IEnumerable) As String
        ' Cast lets non-generic collections such as the list box's Items and CheckedItems be
        ' joined. An empty collection gives "".
        Return String.Join(",", items.Cast(Of Object))
    End Function

    ''' <summary>The names of the folder's files that match the pattern, in order.</summary>
    Private Shared Function filesIn(ByVal sFolder As String, Optional ByVal sPattern As String = "*") As String
        ' Sorting the names makes the result independent of the order the file system returns them
        ' in.
        Return listed(Directory.GetFiles(sFolder, sPattern).Select(AddressOf Path.GetFileName).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub EsriStartReloadsTheSavedLayers()
        Using frm As frmMain = startEsri()
            ' The ESRI control must be the first control placed in the form's right-hand panel.
            Assert.IsType(Of TpsEsriMapControl)(frm.SplitContainer1.Panel2.Controls(0))
            Assert.Equal("Roads,Wells", listed(frm.clbLyrFiles.Items))
            Assert.Equal("Roads", listed(frm.clbLyrFiles.CheckedItems))
            ' Index 1 is Wells, which the ini saved as -OFF, so it is loaded hidden.
            Assert.False(mapOf(frm).LayerVisibility(1))
            ' No grid size is set in the ini, so 500 is the value the form starts with.
            Assert.Equal("500", frm.txtGridSize.Text)
            ' Starting writes the same layer list back to the ini.
            Assert.Contains(sRoadsAndWells, readIni())
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutModeIsRefused()
        writeIni("[MAPCONTROL]|")
        Dim frm As frmMain = Nothing
        ' The refusal is shown in a dialog while the form is being constructed, and the form ends
        ' up disposed.
        Assert.Contains("GIS Mode not set", answerDialogs(Sub() frm = New frmMain))
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub CadcorpLicenceIsRefused()
        writeIni("[MAPCONTROL]|MODE=CADCORP|[CADCORP]|LICENCE=key*suffix*server")
        Dim frm As frmMain = Nothing
        ' The message repeats the LICENCE value as written.
        Assert.Contains("Cadcorp Licencing Error:key*suffix*server", answerDialogs(Sub() frm = New frmMain))
        ' After the refusal no map control is placed in the panel.
        Assert.Empty(frm.SplitContainer1.Panel2.Controls)
        ' The form is not in a Using block, so it is disposed here.
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub DebugFileGetsTheTrace()
        Dim sLog As String = Path.Combine(newFolder(), "trace.log")
        File.WriteAllText(sLog, "old run")
        startEsri("[DEBUG]|DEBUGFILE=" & sLog).Close()
        ' The trace listeners are closed and removed so the log is flushed before it is read and
        ' later tests stop writing to it. ToList copies the listeners first, because the loop
        ' removes them from the collection it walks.
        For Each listener As TextWriterTraceListener In Trace.Listeners.OfType(Of TextWriterTraceListener).ToList()
            Trace.Listeners.Remove(listener)
            listener.Close()
        Next
        Dim sText As String = File.ReadAllText(sLog)
        ' The old contents must be gone, so the file is overwritten, not appended to.
        Assert.DoesNotContain("old run", sText)
        Assert.Contains("Program Started", sText)
        Assert.Contains("ESRI MODE", sText)
    End Sub

    <Fact>
    Public Sub AddTakesSeveralLayerFilesAtOnce()
        Using frm As frmMain = startProgram("[MAPCONTROL]|MODE=ESRI")
            ' The file dialog is answered with two quoted paths separated by a space. Both files
            ' are added, and each is checked and saved as -ON in the order given.
            answerDialogs(Sub() frm.btnAddLyr.PerformClick(), """" & dataFile("parks.lyr") & """ """ & dataFile("wells.lyr") & """")
            Assert.Equal("Parks,Wells", listed(frm.clbLyrFiles.CheckedItems))
            Assert.Equal(2, mapOf(frm).layerCount)
            Assert.Contains("?" & dataFile("parks.lyr") & "-ON?" & dataFile("wells.lyr") & "-ON", readIni())
        End Using
    End Sub

    <Fact>
    Public Sub RemoveTakesTheLayerOutOfMapListAndIni()
        Using frm As frmMain = startEsri()
            ' Remove acts on the selected item, so Roads at index 0 is selected first.
            frm.clbLyrFiles.SelectedIndex = 0
            frm.btnRemoveLyr.PerformClick()
            Assert.Equal("Wells", listed(frm.clbLyrFiles.Items))
            ' Wells moves down from index 1 to index 0 once Roads is deleted.
            Assert.Equal("Wells", mapOf(frm).getLayerName(0))
            Assert.Equal(1, mapOf(frm).layerCount)
            Assert.DoesNotContain("roads", readIni())
        End Using
    End Sub

    <Fact>
    Public Sub CheckingALayerShowsItAndIsSaved()
        Using frm As frmMain = startEsri()
            ' Checking Wells must both show it on the map and rewrite its ini entry from -OFF to
            ' -ON.
            frm.clbLyrFiles.SetItemChecked(1, True)
            Assert.True(mapOf(frm).LayerVisibility(1))
            Assert.Contains(dataFile("wells.lyr") & "-ON", readIni())
        End Using
    End Sub

    <Fact>
    Public Sub GridSizeTakesDigitsOnly()
        Using frm As frmMain = startEsri()
            Dim letter As New KeyPressEventArgs("x"c)
            Dim digit As New KeyPressEventArgs("7"c)
            ' OnKeyPress is protected, so it is called by reflection to raise the text box's
            ' KeyPress event. Handled set to True means the key is rejected.
            invoke(frm.txtGridSize, GetType(Control), "OnKeyPress", letter)
            invoke(frm.txtGridSize, GetType(Control), "OnKeyPress", digit)
            Assert.True(letter.Handled)
            Assert.False(digit.Handled)
        End Using
    End Sub

    <Fact>
    Public Sub ExportByHandWritesOneFileOrTiles()
        Using frm As frmMain = startEsri()
            frm.clbLyrFiles.SetItemChecked(0, False)
            ' Wells is already unchecked, so unchecking Roads leaves no layer checked and
            ' validation fails. Roads is checked again before exporting.
            Assert.False(frm.ValidateChildren())
            frm.clbLyrFiles.SetItemChecked(0, True)

            Dim sSite As String = Directory.CreateDirectory(Path.Combine(newFolder(), "Site")).FullName
            ' No MAXENTITIES is set, so one file is written, named after the target folder
            ' (Site.vdf). Hidden layers such as Wells are left out.
            frm.splitEsri(sSite)
            Dim sSingle As String = File.ReadAllText(Path.Combine(sSite, "Site.vdf"))
            Assert.Contains("POLYLINE 1020,2140 1180,2140 | NAME=Mill Lane | CLASS=C", sSingle)
            Assert.DoesNotContain("Well", sSingle)

            ' Forced splitting: the current extent 1000-1240 x 2000-2150 in 100 squares; AB3 holds nothing.
            setArgument(frm, "MAXENTITIES", "1")
            frm.txtGridSize.Text = "100"
            Dim sTiles As String = newFolder()
            frm.splitEsri(sTiles)
            ' With a grid of 100, x 1000-1240 gives columns starting at 1000, 1100 and 1200, and y
            ' 2000-2150 gives rows starting at 2000 and 2100. That makes six tiles with the number
            ' counting columns, and the empty AB3 gets no file.
            Assert.Equal("AA1.vdf,AA2.vdf,AA3.vdf,AB1.vdf,AB2.vdf", filesIn(sTiles))
            Assert.Contains("High Street", File.ReadAllText(Path.Combine(sTiles, "AA1.vdf")))
            ' The status box is left showing the last tile visited, even though that tile wrote
            ' nothing.
            Assert.Equal("AB3.vdf", frm.txtStatus.Text)
        End Using

        ' The grid starts on the multiple of the grid size at or below the extent, negative or not.
        Dim sPoints As String = Path.Combine(newFolder(), "points.lyr")
        ' Trace with a grid of 200: x -150..40 starts at -200, giving columns -200 and 0, and y
        ' -40..30 likewise gives rows -200 and 0. West lands in AA1 and East in AB2, and the empty
        ' AA2 and AB1 are skipped.
        File.WriteAllText(sPoints, "LAYER Points" & vbLf & "FIELDS NAME" & vbLf & "POINT -150,-40 | West" & vbLf & "POINT 40,30 | East")
        Using frm As frmMain = startProgram("[MAPCONTROL]|MODE=ESRI|[MapControl]|Layers=?" & sPoints & "-ON")
            setArgument(frm, "MAXENTITIES", "1")
            frm.txtGridSize.Text = "200"
            Dim sTiles As String = newFolder()
            frm.splitEsri(sTiles)
            Assert.Equal("AA1.vdf,AB2.vdf", filesIn(sTiles))
            Assert.Contains("West", File.ReadAllText(Path.Combine(sTiles, "AA1.vdf")))
        End Using
    End Sub

    <Fact>
    Public Sub GroupFileRunExportsTheWholeDatasetAndCloses()
        Dim sFolder As String = newFolder()
        Dim sGroup As String = Path.Combine(sFolder, "site.grp")
        Dim sExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FMESRIBkgnd.exe")
        ' The program runs as its own process under mono, driven only by command-line arguments.
        ' Its log and info files take the group file's name.
        Dim run As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" MODE=ESRI MXD=""{1}"" GRP=""{2}"" GRID=100 MAXENTITIES=1", sExe, dataFile("site.mxd"), sGroup)) With {.UseShellExecute = False})
        ' The run gets at most two minutes.
        Assert.True(run.WaitForExit(120000))
        Assert.Equal("OK", File.ReadAllText(Path.Combine(sFolder, "site.log")).Trim())
        Assert.True(File.Exists(Path.Combine(sFolder, "site.info")))
        ' Exporting the whole dataset also fills AB3, which stays empty in the hand export of
        ' Roads alone.
        Assert.Equal("AA1.vdf,AA2.vdf,AA3.vdf,AB1.vdf,AB2.vdf,AB3.vdf", filesIn(sFolder, "*.vdf"))
        ' High Street runs through AA1 to AA3 and is drawn only in AA2, which holds its middle point.
        Assert.Equal("AA2.vdf", listed(Directory.GetFiles(sFolder, "*.vdf").Where(Function(f) File.ReadAllText(f).Contains("High Street")).Select(AddressOf Path.GetFileName)))
    End Sub

    <Fact>
    Public Sub VdfRunExportsOneFileOnExport()
        Using frm As frmMain = startEsri()
            Dim sVdf As String = Path.Combine(newFolder(), "one.vdf")
            setArgument(frm, "VDF", sVdf)
            setArgument(frm, "MAXENTITIES", "1")
            ' The timer handler is called directly, so the VDF argument is acted on without
            ' waiting for the timer. The GO click then does the export.
            invoke(frm, GetType(frmMain), "tmrExternalCmd_Tick", Nothing, EventArgs.Empty)
            frm.btnGO.PerformClick()
            Assert.Contains("NAME=High Street", File.ReadAllText(sVdf))
            Assert.Equal("OK", File.ReadAllText(Path.ChangeExtension(sVdf, "log")).Trim())
            ' After a VDF run the form closes itself.
            Assert.True(frm.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub SearchDropsDownValuesAndZoomsToThePickedOne()
        Using frm As frmMain = startEsri("[SEARCH]|LAYER=Roads|FIELD=NAME")
            frm.cmbSearch.Text = "mi"
            ' The dropdown is filled after a delay, so messages are pumped for 1.5 seconds before
            ' the items are checked.
            pump(1.5)
            Assert.Equal("Mill Lane", listed(frm.cmbSearch.Items))
            frm.cmbSearch.SelectedIndex = 0
            Dim rect As ItpsMapControl.Extents = mapOf(frm).getCurrentExtents
            ' Picking Mill Lane zooms to that line's bounds, which have zero height because both
            ' of its points have y 2140.
            Assert.Equal({1020.0, 2140, 1180, 2140}, {rect.xMin, rect.yMin, rect.xMax, rect.yMax})
            Dim sFolder As String = newFolder()
            ' A target ending in a .vdf name writes that single file. High Street lies outside the
            ' zoomed extent and is left out.
            frm.splitEsri(sFolder & "\x.vdf")
            Assert.DoesNotContain("High Street", File.ReadAllText(Path.Combine(sFolder, "x.vdf")))
        End Using
    End Sub

    <Fact>
    Public Sub F1ShowsTheMapControlsHelp()
        Using frm As frmMain = startEsri()
            ' F1 is sent through the protected OnKeyDown, and the help it shows comes up as a
            ' dialog.
            Assert.Contains("ESRI map control", answerDialogs(Sub() invoke(frm, GetType(Control), "OnKeyDown", New KeyEventArgs(Keys.F1))))
        End Using
    End Sub

    <Fact>
    Public Sub CadcorpMapControlBehindTheLicenceDoesTheSameJobs()
        Using ctl As New TpsCadcorpMapControl
            Dim map As ItpsMapControl = ctl
            map.addLayerFromFile(dataFile("site.mxd"))
            ' Loading site.mxd gives the three layers in this order.
            Assert.Equal("Roads,Parks,Wells", listed(Enumerable.Range(0, map.layerCount).Select(AddressOf map.getLayerName)))
            map.LayerVisibility(2) = False
            Assert.False(map.LayerVisibility(2))
            ' Deleting index 1 removes Parks, leaving Roads and Wells for the search and the count
            ' below.
            map.deleteLayer(1)
            Assert.Equal({"Mill Lane"}, map.search("Roads", "NAME", "mi", False))
            Dim tile As New ItpsMapControl.Extents With {.xMin = 1000, .yMin = 2000, .xMax = 1100, .yMax = 2100}
            ' The 1000-1100 by 2000-2100 tile holds two entities across Roads and Wells.
            Assert.Equal(2, map.getNumEntities(tile, {"Roads", "Wells", Nothing}))
            Dim bkg As IMapBkgrnd = New CadcorpBkgrnd(ctl.getCadcorpMapControl())
            bkg.LayerList = {"Wells", Nothing}
            Using vd As New AxVDProLib5.AxVDPro
                ' With Wells alone in the list, only one entity is written for the same tile.
                Assert.Equal(1, bkg.createBackgroundVdf(vd, tile))
            End Using
        End Using
    End Sub
End Class
