' Lets a user load GIS layer files into an ESRI or Cadcorp map control and export the ticked
' layers into VDF drawing files. The export covers the current or full extent, either as one file
' or as a grid of square tiles named by a two-letter row code and a column number. The chosen
' layer files and their visibility are kept in sLayerFileList and saved to the ini file after each
' change. Interactive runs export through btnGO, which calls splitEsri; splitEsri calls makeVdf
' once per output file. Runs started with an MXD argument wait on a timer, then read VDF, GRID and
' GRP arguments, and may export unattended and write an OK/CANCEL log before closing.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports System.IO
Imports System.ComponentModel
Imports Trimble.TPS.Esri
Imports Trimble.TPS.Tools
Imports System.Math
Imports Microsoft.Win32
Imports Trimble.TPS.Cadcorp


Public Class frmMain
    Private VD As AxVDProLib5.AxVDPro
    Private ini As New IniFile
    ''' <summary>
    ''' Maps each layer name shown in clbLyrFiles to the file it came from, with "-ON" or "-OFF"
    ''' appended to record its visibility; the values are what SaveLayerList writes to the ini file.
    ''' </summary>
    Dim sLayerFileList As New Dictionary(Of String, String)
    Dim tmrSearch As New System.Windows.Forms.Timer
    Dim cmd As CommandLineParser
    ''' <summary>
    ''' Set when a VDF argument is given; the export then goes to gsFile as one file and the form
    ''' closes afterwards.
    ''' </summary>
    Dim gbDoNotSplit As Boolean = False
    Dim gbEntireDataset As Boolean = False
    Private tmrExternalCmd As New Timer
    Dim gbFirstTime As Boolean = True
    Dim gsFile As String
    Dim mapControl As Control

    ''' <summary>
    ''' The same object as mapControl, reached through the map-control interface used for layers,
    ''' extents and search.
    ''' </summary>
    Dim tpsGisMapControl As Trimble.TPS.TpsGisMapControls.ItpsMapControl
    Dim eGisMode As EnumGisMode
    Dim gbExportComplete As Boolean
    Dim gsSearchLayer As String
    Dim gsSearchField As String

    ''' <summary>
    ''' Blocks the calling UI thread; the Double milliseconds are converted to an Integer for Sleep,
    ''' so 1.5 becomes 1500.
    ''' </summary>
    Private Sub pauseForSecs(ByVal dSecs As Double)
        Threading.Thread.Sleep(dSecs * 1000)
    End Sub
    Private Sub btnGO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGO.Click
        Dim sFolder As String
        Dim logFileName As String = ""

        ' Runs clbLyrFiles_Validating, which cancels when no layer is listed or ticked, so nothing
        ' is exported.
        If Not Me.ValidateChildren Then Return

        If gbDoNotSplit Then
            ' In VDF mode the output path and a sibling .log (C:\x\out.vdf gives C:\x\out.log)
            ' come from the command line, and no folder is asked for.
            sFolder = gsFile
            logFileName = Path.ChangeExtension(gsFile, "log")
        Else
            Dim B As New FolderBrowserDialog
            If B.ShowDialog <> Windows.Forms.DialogResult.OK Then Return
            sFolder = B.SelectedPath

        End If
        splitEsri(sFolder)
        If logFileName.Length > 0 Then
            makeLogFile(logFileName, gbExportComplete)
            Me.Close()
        End If
    End Sub
    Private Sub makeVdf(ByVal bkg As Trimble.TPS.TpsGisMapControls.IMapBkgrnd, ByVal rect As Trimble.TPS.TpsGisMapControls.ItpsMapControl.Extents, ByVal sFileName As String)
        ' A fresh frmVD is made for each file and never shown; only its VD control is used as the
        ' drawing document.
        Dim vdf As New frmVD

        If vdf Is Nothing Then
            vdf = New frmVD
            vdf.Show()
        End If
        Trace.WriteLine("About to Create VDF")
        ' Clears entities so each tile starts from an empty drawing.
        vdf.VD.ActiveDocument.Entities.EraseAll()

        bkg.StatusMessage = IO.Path.GetFileName(sFileName)
        ' A result of zero or less means nothing was drawn for this extent, so no file is saved
        ' for it; empty tiles leave gaps in the tile set.
        Dim i As Integer = bkg.createBackgroundVdf(vdf.VD, rect)
        If i > 0 Then

            ' Zooms to all entities so the saved drawing opens on the whole tile.
            vdf.VD.CommandAction.Zoom("ALL", "U", "U")

            pauseForSecs(1)
            Dim bTryAgain As Boolean = False
            Dim iTryCount As Integer = 0
            ' Up to 26 save attempts are made: the count reaches 26 on the 26th failure and only
            ' then exceeds 25, with a 5 second pause after each failure.
            Do
                bTryAgain = False
                Try
                    If IO.File.Exists(sFileName) Then
                        IO.File.Delete(sFileName)
                    End If
                    vdf.VD.ActiveDocument.SaveAs(sFileName, VDProLib5.VdConstFileVer.vdFileVersion_R14_D12)

                Catch ex As Exception
                    Trace.WriteLine("ErrSaving:" & ex.Message)
                    Trace.WriteLine("Entities:" & vdf.VD.ActiveDocument.Entities.Count)
                    bTryAgain = True
                End Try
                iTryCount += 1
                If bTryAgain Then
                    pauseForSecs(5)
                    Trace.WriteLine("Failure writing VDF to " & sFileName)
                    If iTryCount > 25 Then
                        Trace.WriteLine("Giving Up")
                        bTryAgain = False
                    Else
                        Trace.WriteLine("Trying again")
                        ' Each retry writes to a new name built from the previous one, so AA1.vdf
                        ' becomes AA1_T1.vdf, then AA1_T1_T2.vdf.
                        sFileName = IO.Path.GetDirectoryName(sFileName) & "\" & IO.Path.GetFileNameWithoutExtension(sFileName) & "_T" & iTryCount.ToString & ".vdf"
                    End If
                End If
            Loop While bTryAgain


        End If
        ' The form and its drawing control are released and a collection is forced before the next
        ' tile, so one frmVD at a time holds drawing data.
        vdf.Dispose()
        vdf.Close()
        vdf = Nothing
        pauseForSecs(2)
        GC.Collect()

    End Sub
    Public Sub splitEsri(ByVal sFolder As String)
        Trace.WriteLine("Starting to Split File")
        ' An exception that reaches the outer Catch, or a grid size that is not a positive number,
        ' sets this to False. Other early returns and save retries that give up leave it True.
        gbExportComplete = True
        Try

            Dim bkg As Trimble.TPS.TpsGisMapControls.IMapBkgrnd = Nothing

            ' The exporter wraps the native control of whichever map control the constructor
            ' created.
            Select Case eGisMode
                Case EnumGisMode.ESRI
                    bkg = New Trimble.TPS.TpsGisMapControls.EsriBkgrnd(TryCast(mapControl, Trimble.TPS.TpsGisMapControls.TpsEsriMapControl).getEsriMapControl())

                Case EnumGisMode.CadCorp
                    bkg = New Trimble.TPS.TpsGisMapControls.CadcorpBkgrnd(TryCast(mapControl, Trimble.TPS.TpsGisMapControls.TpsCadcorpMapControl).getCadcorpMapControl())

            End Select

            ' Reached when the mode is neither of the two handled values; nothing is exported and
            ' gbExportComplete stays True.
            If bkg Is Nothing Then Return

            ' Status messages, including the hole notice checked in bkg_StatusUpdate, arrive
            ' through this handler during the export.
            AddHandler bkg.statusUpdate, AddressOf bkg_StatusUpdate
            bkg.ExportAllFields = True
            Dim sLayers(clbLyrFiles.CheckedItems.Count) As String
            For i As Integer = 0 To clbLyrFiles.CheckedItems.Count - 1
                sLayers(i) = clbLyrFiles.CheckedItems.Item(i).ToString
            Next
            bkg.LayerList = sLayers
            Dim EsriRect As Trimble.TPS.TpsGisMapControls.ItpsMapControl.Extents
            If gbEntireDataset Then
                ' GRP runs set gbEntireDataset; interactive runs export only what the map
                ' currently shows.
                EsriRect = tpsGisMapControl.getFullExtents
            Else
                EsriRect = tpsGisMapControl.getCurrentExtents
            End If

            Trace.WriteLine("Extents LowerLeft " & EsriRect.xMin.ToString & "," & EsriRect.yMin.ToString)
            Trace.WriteLine("Extents UpperRight" & EsriRect.xMax.ToString & "," & EsriRect.yMax.ToString)

            If Not gbDoNotSplit Then
                Dim iMaxEntities As Integer = getMaxEntities()
                Dim iNumEntities As Integer = tpsGisMapControl.getNumEntities(EsriRect, sLayers)
                Trace.WriteLine("MaxEntities value = " & iMaxEntities.ToString)
                Trace.WriteLine("Number of entities = " & iNumEntities.ToString)

                ' A MAXENTITIES value of 1 forces splitting whatever the count. With the default
                ' 20000, an area holding 15000 entities goes to a single file.
                If (iMaxEntities <> 1) And (iNumEntities < iMaxEntities) Then
                    Trace.WriteLine("Exporting as Single File (Entities<MaxEntities)")
                    bkg.TestPolylineMiddlePoint = False
                    If IO.Path.GetExtension(sFolder).Length = 0 Then
                        ' A folder path gets a file named after the folder, so C:\out becomes
                        ' C:\out\out.vdf.
                        sFolder = sFolder & "\" & IO.Path.GetFileName(sFolder) & ".vdf"
                    End If

                    makeVdf(bkg, EsriRect, sFolder)
                    Return
                End If
            End If
            If gbDoNotSplit Then
                Trace.WriteLine("Exporting as Single File (doNotSplit=true)")
                bkg.TestPolylineMiddlePoint = False
                makeVdf(bkg, EsriRect, sFolder)
                Return
            End If



            Trace.WriteLine("Splitting")
            If (gbEntireDataset) Then
                ' Only full-dataset splits turn this on; it stays off for every single-file export
                ' above.
                bkg.TestPolylineMiddlePoint = True
            End If

            Dim gridSize As Double
            Dim dX, dY As Double
            Dim dStartX, dStartY As Double
            Dim dEndX, dEndY As Double
            Dim iColumn As Integer
            Dim sRowCode As String

            Try
                ' Empty or non-numeric text throws here and is caught below, so the export is
                ' abandoned as incomplete.
                gridSize = Convert.ToDouble(txtGridSize.Text)
                If gridSize <= 0 Then
                    gbExportComplete = False
                    Return
                End If
            Catch ex As Exception
                gbExportComplete = False
                Return
            End Try
            ' The exporter is also given the tile size for its own use.
            bkg.gridSize = gridSize
            dX = EsriRect.xMin
            dY = EsriRect.yMin

            ' Snap the grid origin down to a multiple of gridSize so tile edges line up between
            ' runs. Example: xMin 12345.6 and gridSize 1000 give Floor(12.3456) = 12, so dX = 12000,
            ' and xMin -150 gives Floor(-0.15) = -1, so dX = -1000.
            dX = Math.Floor(dX / gridSize)
            ' Example with gridSize 500: yMin 1200 gives Floor(2.4) = 2, so dY = 1000.
            dY = Math.Floor(dY / gridSize)

            dX = dX * gridSize
            dY = dY * gridSize

            dStartX = dX
            dStartY = dY

            dEndX = EsriRect.xMax
            dEndY = EsriRect.yMax
            sRowCode = "AA"
            Dim bFailure As Boolean = False
            ' Tiles start at the snapped origin and continue while their lower or left edge is
            ' below the far extent. With origin 1000, xMax 2100 and gridSize 500, columns start at
            ' 1000, 1500 and 2000, giving three columns.
            Do While dY < dEndY And Not bFailure
                dX = dStartX
                iColumn = 0

                Do While dX < dEndX And Not bFailure
                    ' Columns are numbered from 1 within each row, so the first tile is AA1.
                    iColumn += 1
                    EsriRect.xMin = dX
                    EsriRect.yMin = dY
                    EsriRect.xMax = dX + gridSize
                    EsriRect.yMax = dY + gridSize

                    Dim sFile As String
                    ' When sFolder already names a file (a GRP run passes group.vdf), tiles go
                    ' into that file's directory instead.
                    If IO.Path.GetExtension(sFolder).Length = 0 Then

                        sFile = sFolder & "\" & sRowCode & iColumn.ToString & ".vdf"
                    Else
                        sFile = IO.Path.GetDirectoryName(sFolder) & "\" & sRowCode & iColumn.ToString & ".vdf"
                    End If
                    ' EsriRect has been reused as the current tile's bounds, so the extent read
                    ' above no longer applies after the first tile.
                    makeVdf(bkg, EsriRect, sFile)
                    dX = dX + gridSize
                Loop
                dY = dY + gridSize
                ' The second letter runs A to Z, then the first letter advances: AA, AB ... AZ,
                ' BA.
                If sRowCode.EndsWith("Z") Then
                    sRowCode = Chr(Asc(sRowCode.Substring(0, 1)) + 1) & "A"
                Else
                    sRowCode = sRowCode.Substring(0, 1) & Chr(Asc(sRowCode.Substring(1, 1)) + 1)
                End If


            Loop

        Catch ex As Exception
            gbExportComplete = False
            Trace.Write(ex.Message)
            Trace.Write(ex.StackTrace)
        End Try


        Trace.Write("End of loop")
    End Sub
    Private Function getMaxEntities() As Integer
        ' Default tile threshold when MAXENTITIES is missing, zero or negative; text that is not a
        ' whole number throws from Integer.Parse.
        Dim result As Integer = 20000
        Dim sTemp As String = cmd.Item("MAXENTITIES")
        If sTemp.Length > 0 Then
            Dim iValue As Integer = Integer.Parse(sTemp)
            If iValue > 0 Then result = iValue
        End If
        Return result
    End Function

    ''' <summary>
    ''' Set by a status message during an export and not cleared afterwards; a GRP run uses it to
    ''' decide whether to write the .info file.
    ''' </summary>
    Dim _bHolesEncountered As Boolean = False
    Private Sub bkg_StatusUpdate(ByVal sMessage As String)
        Me.txtStatus.Text = sMessage
        ' The export runs on the UI thread, so the text box is repainted here or the new text
        ' would not appear until the export ends.
        Me.txtStatus.Refresh()
        If sMessage = "HOLE ENCOUNTERED" Then _bHolesEncountered = True

    End Sub

    Public Sub New()

        MyBase.New()

        Dim logFileName As String = ""

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            cmd = New CommandLineParser()

            ' The command-line MODE wins over the ini [MAPCONTROL] MODE value; only the exact
            ' strings ESRI and CADCORP are acted on below.
            Dim sGisMode As String = cmd.Item("MODE")
            If sGisMode.Length = 0 Then
                sGisMode = ini.Item("MAPCONTROL", "MODE")
                If sGisMode.Length = 0 Then
                    MsgBox("GIS Mode not set" & vbCrLf & "Either pass a MODE parameter or set MODE= in the ini file [MAPCONTROL] section", MsgBoxStyle.Critical)
                    Me.Close()
                End If
            End If
            logFileName = cmd.Item("DEBUG")
            If (logFileName.Length = 0) Then
                logFileName = ini("DEBUG", "DEBUGFILE")
            End If


            ' Any earlier log file is deleted so each run's trace starts empty.
            If (logFileName.Length > 0) Then
                If (File.Exists(logFileName)) Then File.Delete(logFileName)
                Trace.Listeners.Add(New System.Diagnostics.TextWriterTraceListener(logFileName))
            End If

            Trace.WriteLine("Program Started")

            Trace.WriteLine("Command: " & Command())

            If sGisMode = "ESRI" Then
                Trace.WriteLine("ESRI MODE")
                Me.eGisMode = EnumGisMode.ESRI


                Dim esriMapControl As New Trimble.TPS.TpsGisMapControls.TpsEsriMapControl()
                mapControl = esriMapControl

            ElseIf sGisMode = "CADCORP" Then
                Trace.WriteLine("CADCORP MODE")
                Me.eGisMode = EnumGisMode.CadCorp
                Dim ccMapControl As New Trimble.TPS.TpsGisMapControls.TpsCadcorpMapControl()
                Dim sLic As String
                sLic = cmd.Item("CCLIC")
                ' The licence string is KEY*SUFFIX or KEY*SUFFIX*SERVER; with three parts the
                ' third sets the network licence server.
                If sLic.Length = 0 Then sLic = ini.Item("CADCORP", "LICENCE")

                If sLic.Length > 0 Then
                    Trace.WriteLine("Cadcorp Licence supplied")
                    Dim asLic() As String = sLic.Split("*")
                    If asLic.Length = 3 Then
                        ccMapControl.getCadcorpMapControl.setNetworkLicenceServer(asLic(2))
                    End If
                    ccMapControl.getCadcorpMapControl.LicenceKey = asLic(0)
                    ccMapControl.getCadcorpMapControl.LicenceSuffix = asLic(1)
                End If

                ccMapControl.getCadcorpMapControl.Level = Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl.SISLevels.AdvancedView
                ccMapControl.getCadcorpMapControl.Level = Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl.SISLevels.AdvancedView

                ' Reading the level back shows whether the licence allowed AdvancedView; if not,
                ' the constructor returns before any map control is added.
                If ccMapControl.getCadcorpMapControl.Level <> Trimble.TPS.Controls.TpsSisControls.TpsSisMapControl.SISLevels.AdvancedView Then
                    Trace.WriteLine("Licencing error")
                    MsgBox("Cadcorp Licencing Error:" & sLic)
                    Debugger.Break()
                    Return
                End If

                mapControl = ccMapControl

            End If
            Trace.WriteLine("4")


            ' Both modes end here with the chosen control docked in the right-hand panel.
            tpsGisMapControl = mapControl
            SplitContainer1.Panel2.Controls.Add(mapControl)
            mapControl.Dock = DockStyle.Fill

            Dim sMxd As String = cmd.Item("MXD")
            If sMxd.Length = 0 Then

                Trace.WriteLine("No MXD Parameter specfied")
                Dim sLayer As String = ini("SEARCH", "LAYER")
                Dim sField As String = ini("SEARCH", "FIELD")
                ' Search is enabled only when the ini names a search layer; the 500 ms timer is
                ' started by cmbSearch_TextChanged and stays stopped until then.
                If (sLayer.Length > 0) Then
                    gsSearchLayer = sLayer
                    gsSearchField = sField
                    AddHandler tmrSearch.Tick, AddressOf SearchResults
                    tmrSearch.Interval = 500
                    tmrSearch.Stop()
                End If

                ' The grid size, then the saved layers, are loaded only in interactive runs; MXD
                ' runs build their layer list from the MXD alone.
                LoadSettings()
                LoadLayerList()
                setupToolTips()
            Else
                'lock down the entire window until we get the mxd loaded
                If sMxd.Length > 0 Then AddLayerFromFile(sMxd)
                Me.SplitContainer1.Enabled = False
                ' The tick fires 20 seconds after construction and handles the remaining
                ' command-line arguments.
                AddHandler tmrExternalCmd.Tick, AddressOf tmrExternalCmd_Tick
                tmrExternalCmd.Interval = 20000
                tmrExternalCmd.Start()
            End If



        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            If logFileName.Length > 0 Then
                ' Flushing and closing the listeners makes sure the exception message reaches the
                ' debug file even if the form never finishes loading.
                For Each M As TraceListener In Trace.Listeners

                    M.Flush()
                    M.Close()
                Next
            End If
        End Try

    End Sub

    Private Sub tmrExternalCmd_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Stopped first so the handler runs once.
        tmrExternalCmd.Stop()
        Dim sVdf As String = Me.cmd.Item("VDF")
        Trace.WriteLine("VDF File: " & sVdf)
        If sVdf.Length > 0 Then
            ' A VDF argument re-enables the form and waits for the user to press GO, which writes
            ' to that file and then closes.
            Me.SplitContainer1.Enabled = True
            Me.gbDoNotSplit = True
            Me.gbEntireDataset = False
            gsFile = sVdf
        End If
        Dim sGrid As String = cmd.Item("GRID")
        Trace.WriteLine("Grid Size: " & sGrid)
        If sGrid.Length > 0 Then
            ' GRID overrides the grid size text box, which splitEsri reads when splitting.
            txtGridSize.Text = sGrid
        End If
        Dim sGroup As String = cmd.Item("GRP")
        Trace.WriteLine("Group File: " & sGroup)
        If sGroup.Length > 0 Then
            gsFile = sGroup
            gbEntireDataset = True

            ' A GRP run exports the full extent straight away. Its output is the group path with a
            ' .vdf extension, split into tiles in that directory unless VDF was also given.
            Me.splitEsri(Path.ChangeExtension(sGroup, ".vdf"))
            pauseForSecs(5)
            ' The .info file always says OK and only signals that holes were reported; the .log
            ' says OK or CANCEL from gbExportComplete.
            If (_bHolesEncountered) Then makeLogFile(Path.ChangeExtension(sGroup, ".info"), True)
            makeLogFile(Path.ChangeExtension(sGroup, ".log"), gbExportComplete)

            Me.Close()
            MyBase.Dispose()

        End If

    End Sub
    Private Sub makeLogFile(ByVal sLogFile As String, ByVal bSuccess As Boolean)
        ' Overwrites any existing file with a single OK or CANCEL line, which is the result read
        ' back from an unattended run.
        Using SW As New System.IO.StreamWriter(sLogFile, False)
            If bSuccess Then
                SW.WriteLine("OK")
            Else
                SW.WriteLine("CANCEL")
            End If
        End Using

    End Sub
    Private Sub setupToolTips()

    End Sub
    Private Sub LoadSettings()
        Dim sGrid As String = ini("Settings", "GridSize")
        ' Falls back to a 500-unit grid when the ini has no GridSize.
        If Len(sGrid) = 0 Then sGrid = "500"

        Me.txtGridSize.Text = sGrid


    End Sub

    Private Sub btnAddLyr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddLyr.Click
        Dim B As New OpenFileDialog


        B.DefaultExt = "*.lyr"
        B.Filter = tpsGisMapControl.getLayerFilterList
        B.Multiselect = True

        If B.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return

        For Each Layer As String In B.FileNames
            ' A file is skipped if it is already listed under either visibility suffix; failures
            ' to open are ignored and the remaining files still load.
            If Not sLayerFileList.ContainsValue(Layer & "-ON") And Not sLayerFileList.ContainsValue(Layer & "-OFF") Then
                Try
                    AddLayerFromFile(Layer)
                Catch ex As Exception
                End Try
            End If
        Next

        SaveLayerList()
    End Sub

    Private Sub AddLayerFromFile(ByVal sLayer As String)
        Trace.WriteLine("Opening Layer " & sLayer)
        Try
            Dim bVisible As Boolean = True
            Dim sLayerToOpen As String = sLayer
            ' Saved entries carry a "-ON" or "-OFF" suffix that is stripped before opening; a
            ' plain path, as from the file dialog, opens visible.
            If sLayer.EndsWith("-ON") Then
                bVisible = True
                sLayerToOpen = sLayer.Substring(0, sLayer.Length - 3)
            ElseIf sLayer.EndsWith("-OFF") Then
                bVisible = False
                sLayerToOpen = sLayer.Substring(0, sLayer.Length - 4)
            End If
            ' Missing files are skipped without a message, so LoadLayerList's later save drops
            ' them from the ini.
            If File.Exists(sLayerToOpen) Then

                tpsGisMapControl.addLayerFromFile(sLayerToOpen)
                ' Assumes the new layer was appended as the last map layer.
                tpsGisMapControl.LayerVisibility(tpsGisMapControl.layerCount - 1) = bVisible

                If (bVisible) Then
                    sLayer = sLayerToOpen & "-ON"
                Else
                    sLayer = sLayerToOpen & "-OFF"
                End If
                Dim iLayer As Integer = 0
                ' The checklist is rebuilt from every map layer. Names not yet in sLayerFileList
                ' are mapped to this file, so a file that adds several layers maps all of them to
                ' it.
                clbLyrFiles.Items.Clear()
                Do While iLayer < tpsGisMapControl.layerCount
                    bVisible = tpsGisMapControl.LayerVisibility(iLayer)
                    If Not sLayerFileList.ContainsKey(tpsGisMapControl.getLayerName(iLayer)) Then sLayerFileList(tpsGisMapControl.getLayerName(iLayer)) = sLayer
                    clbLyrFiles.Items.Add(tpsGisMapControl.getLayerName(iLayer), bVisible)
                    iLayer += 1
                Loop
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try

    End Sub

    Private Sub RemoveLayer(ByVal sLayer As String)
        Dim iLayer As Integer = 0

        ' Removes the first map layer with this name only.
        Do While iLayer <= tpsGisMapControl.layerCount - 1
            If tpsGisMapControl.getLayerName(iLayer) = sLayer Then
                tpsGisMapControl.deleteLayer(iLayer)
                Exit Do
            End If
            iLayer += 1
        Loop
    End Sub

    Private Sub btnRemoveLyr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveLyr.Click
        If clbLyrFiles.SelectedIndex < 0 Then Return
        Dim sLayer As String = clbLyrFiles.Items(clbLyrFiles.SelectedIndex)

        RemoveLayer(sLayer)

        ' The map, checklist and dictionary entries are all removed; the ini is rewritten only
        ' when the name was recorded.
        clbLyrFiles.Items.RemoveAt(clbLyrFiles.SelectedIndex)
        If sLayerFileList.ContainsKey(sLayer) Then
            sLayerFileList.Remove(sLayer)
            SaveLayerList()
        End If

    End Sub

    Private Sub SaveLayerList()
        Dim sTemp As String = ""
        For Each s As String In sLayerFileList.Values

            ' Produces a string with a leading separator, e.g. "?C:\a.lyr-ON?C:\b.lyr-OFF"; the
            ' empty first piece is skipped when loading.
            sTemp = sTemp & "?" & s
        Next
        ini("MapControl", "Layers") = sTemp
        ini.Save()

    End Sub
    Private Sub LoadLayerList()
        Dim sFiles As String = ini("MapControl", "Layers")
        Dim lyrList() As String
        lyrList = Split(sFiles, "?")

        ' All map layers are cleared so the saved list fully defines what is shown.
        Do While tpsGisMapControl.layerCount > 0
            tpsGisMapControl.deleteLayer(0)
        Loop
        For Each s As String In lyrList
            If s.Length > 0 Then
                AddLayerFromFile(s)
            End If
        Next
        ' Rewrites the ini so entries whose files no longer exist are dropped.
        SaveLayerList()

    End Sub

    Private Sub txtGridSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGridSize.KeyPress
        ' Allows digits and control keys such as Backspace only, so the grid size is typed as a
        ' whole number.
        If Not (Char.IsNumber(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If

    End Sub

    Private Sub clbLyrFiles_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles clbLyrFiles.Validating
        ' Called through ValidateChildren in btnGO_Click; cancelling blocks the export and a
        ' tooltip explains why.
        If (Me.clbLyrFiles.Items.Count < 1) Then

            e.Cancel = True
            ToolTips.Show("Please add at least one lyr file", btnAddLyr, 5000)
        ElseIf (clbLyrFiles.CheckedItems.Count < 1) Then
            e.Cancel = True
            ToolTips.Show("Please select at least one lyr file", clbLyrFiles, 5000)
        End If
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyValue = Keys.F1 Then
            tpsGisMapControl.showHelpInfo()
        End If
    End Sub

    Private Enum EnumGisMode
        ESRI
        CadCorp
    End Enum

    Private Sub clbLyrFiles_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbLyrFiles.ItemCheck
        ' ItemCheck fires before the box changes state, so the new state comes from e.NewValue
        ' rather than the list.
        If e.NewValue = CheckState.Checked Then

            MakeLayerVisible(clbLyrFiles.GetItemText(clbLyrFiles.Items(e.Index)))

        Else
            MakeLayerInvisible(clbLyrFiles.GetItemText(clbLyrFiles.Items(e.Index)))
        End If
        mapControl.Refresh()
    End Sub

    Private Sub MakeLayerInvisible(ByVal sLayer As String)
        Try
            ' A name not in sLayerFileList throws here and is swallowed, leaving the map
            ' visibility unchanged.
            Dim sFileName As String = sLayerFileList(sLayer)
            If sFileName.EndsWith("-OFF") Then
                sFileName = sFileName.Substring(0, sFileName.Length - 4)
            ElseIf sFileName.EndsWith("-ON") Then
                sFileName = sFileName.Substring(0, sFileName.Length - 3)
            End If
            ' The file's suffix is replaced rather than appended, e.g. C:\a.lyr-ON becomes
            ' C:\a.lyr-OFF.
            sLayerFileList(sLayer) = sFileName & "-OFF"
            Dim iLayer As Integer = 0
            Do While iLayer <= tpsGisMapControl.layerCount - 1
                If tpsGisMapControl.getLayerName(iLayer) = sLayer Then
                    tpsGisMapControl.LayerVisibility(iLayer) = False
                    Exit Do
                End If
                iLayer += 1
            Loop
            SaveLayerList()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MakeLayerVisible(ByVal sLayer As String)
        Try
            ' Mirror of MakeLayerInvisible: same lookup and suffix rules, with "-ON" written and
            ' the layer shown.
            Dim sFileName As String = sLayerFileList(sLayer)
            If sFileName.EndsWith("-OFF") Then
                sFileName = sFileName.Substring(0, sFileName.Length - 4)
            ElseIf sFileName.EndsWith("-ON") Then
                sFileName = sFileName.Substring(0, sFileName.Length - 3)
            End If
            sLayerFileList(sLayer) = sFileName & "-ON"
            Dim iLayer As Integer = 0
            Do While iLayer <= tpsGisMapControl.layerCount - 1
                If tpsGisMapControl.getLayerName(iLayer) = sLayer Then
                    tpsGisMapControl.LayerVisibility(iLayer) = True
                    Exit Do
                End If
                iLayer += 1
            Loop
            SaveLayerList()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SearchResults(ByVal source As System.Windows.Forms.Timer, ByVal e As System.EventArgs)
        ' Runs once per pause in typing; cmbSearch_TextChanged restarts the timer on each
        ' keystroke.
        tmrSearch.Stop()
        If cmbSearch.Text.Length > 0 Then
            cmbSearch.Items.Clear()
            Dim asSearch() As String = tpsGisMapControl.search(gsSearchLayer, gsSearchField, cmbSearch.Text, False)

            If asSearch.Length > 0 Then

                For Each s As String In asSearch
                    ' Null entries in the search result are skipped.
                    If Not s Is Nothing Then
                        cmbSearch.Items.Add(s)
                    End If
                Next
            End If
            cmbSearch.DroppedDown = True
            ' Moving the caret to the end lets the user keep typing after the list drops down.
            cmbSearch.SelectionStart = cmbSearch.Text.Length

        End If
    End Sub

    Private Sub lstSearchResults_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub cmbSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSearch.TextChanged
        ' Text equal to an existing entry, as when one is picked from the list, does not start
        ' another search.
        If cmbSearch.Items.Contains(cmbSearch.Text) Then Return
        tmrSearch.Stop()
        tmrSearch.Start()

    End Sub

    Private Sub cmbSearch_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSearch.SelectedValueChanged
        ' Same search as SearchResults but with the final argument True, run on the value the user
        ' picked.
        tpsGisMapControl.search(gsSearchLayer, gsSearchField, cmbSearch.Text, True)
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Flushes buffered trace output so the debug file is complete when the form closes.
        Trace.Flush()
    End Sub

    Private Sub SplitContainer1_Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel2.Paint

    End Sub

    Private Sub clbLyrFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clbLyrFiles.SelectedIndexChanged

    End Sub

    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged

    End Sub
End Class
