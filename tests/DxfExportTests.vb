Imports System.Windows.Forms
Imports Intergraph.GeoMedia.PBasic
Imports GeoMedia = Intergraph.GeoMedia.BaseApps.PClient
Imports Xunit

''' <summary>
''' Drives the command as GeoMedia does: it creates the command by its ProgId, calls Initialize
''' and then Activate, which shows the dialog modally; the dialog is worked while it is shown.
''' </summary>
Public Class DxfExportTests
    Implements IDisposable

    ' A folder whose name holds a space, as paths on Windows often do.
    Private ReadOnly mcOrdner As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "DXF Test " & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Every Export call writes to and reads back this one file; it lies inside the per-test
    ''' folder, so Dispose removes it with that folder.
    ''' </summary>
    Private ReadOnly mcDatei As String = IO.Path.Combine(mcOrdner, "export.dxf")
    ''' <summary>
    ''' Export fills this from the dialog's list lstLE right after the export, so a test can compare
    ''' what the dialog reported.
    ''' </summary>
    Private mcolReport As List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it takes the DXF file and any viewer script and argument
        ' file with it; xUnit makes a new instance for each test, so each test gets a fresh
        ' folder.
        IO.Directory.Delete(mcOrdner, True)
    End Sub

    ''' <summary>
    ''' Activates the command, runs objAction on the dialog while it is shown and then presses Ende.
    ''' </summary>
    Private Shared Function Activate(ByVal objCommand As Object, ByVal objAction As Action(Of Form)) As Form
        Dim frm As Form = Nothing
        Dim objError As Exception = Nothing
        ' A Windows Forms timer ticks on the UI thread's message loop, so its tick fires 50 ms
        ' later inside the modal loop that objCommand.Activate runs while the dialog is shown.
        Dim objTimer As New Timer With {.Interval = 50}
        AddHandler objTimer.Tick,
            Sub()
                ' The timer is stopped first so the handler runs only once, even though the modal
                ' loop keeps pumping until the dialog closes.
                objTimer.Stop()
                ' The dialog is found by its form name among the open forms; frm is captured so
                ' the caller still gets the form after it has closed.
                frm = Application.OpenForms("frmDxfExport")
                ' An exception from the action is held rather than let loose inside the modal
                ' loop, so Command1 is still pressed and Activate can return.
                Try
                    objAction(frm)
                Catch ex As Exception
                    objError = ex
                End Try
                ' Per the summary, Command1 is Ende; closing the dialog ends the modal loop, and
                ' only then does objCommand.Activate return.
                Press(frm, "Command1")
            End Sub
        objTimer.Start()
        objCommand.Activate()
        objTimer.Dispose()
        ' The held exception is rethrown on the test's own call path with its original stack
        ' trace, so an assertion that fails inside the dialog fails the test.
        If objError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(objError).Throw()
        Return frm
    End Function

    Private Shared Function NewCommand(ByVal objApplication As GeoMedia.Application) As Object
        Dim objCommand As Object = CreateObject("PrjDxfExport.DxfExport")
        ' Late-bound calls to the COM command; Initialize hands it the application whose select
        ' set was filled, and it must come before Activate.
        objCommand.Initialize(objApplication, New Intergraph.GeoMedia.PCmdMgr.GMViewListeners)
        Return objCommand
    End Function

    Private Shared Sub Press(ByVal frm As Form, ByVal cButton As String)
        ' Controls(name) looks only at the form's direct children and gives Nothing for an unknown
        ' name, so a missing button fails here with a NullReferenceException.
        CType(frm.Controls(cButton), Button).PerformClick()
    End Sub

    Private Shared Sub Check(ByVal frm As Form, ByVal cCheckBox As String)
        CType(frm.Controls(cCheckBox), CheckBox).Checked = True
    End Sub

    ''' <summary>
    ''' Selects aFeatures, sets the dialog up with objSetup and presses DXF jetzt erstellen. Returns
    ''' the DXF file's records, each as its group codes and their values, code 0 giving its type;
    ''' mcolReport holds what the dialog's list shows.
    ''' </summary>
    Private Function Export(ByVal objSetup As Action(Of Form), ByVal ParamArray aFeatures() As GeoMedia.SelectedFeature) As List(Of Dictionary(Of String, String))
        ' A fresh application for each export, so the select set holds exactly aFeatures.
        Dim objApplication As New GeoMedia.Application
        For Each objFeature In aFeatures
            objApplication.Document.SelectSet.Add(objFeature)
        Next
        Activate(NewCommand(objApplication),
                 Sub(frm)
                     ' The file name is set before objSetup runs, so a setup action could still
                     ' change it.
                     frm.Controls("txtDatei").Text = mcDatei
                     If objSetup IsNot Nothing Then objSetup(frm)
                     Press(frm, "cmdExportDxf")
                     ' The list is read in the same tick right after the click, so this relies on
                     ' cmdExportDxf finishing its work synchronously.
                     mcolReport = CType(frm.Controls("lstLE"), ListBox).Items.Cast(Of String).ToList()
                 End Sub)

        ' Precondition: the file must begin with code 0, or Last() below finds no record and
        ' throws.
        Dim aLines() As String = IO.File.ReadAllLines(mcDatei)
        Dim colRecords As New List(Of Dictionary(Of String, String))
        ' The file is read as code/value line pairs; stepping by two up to Length - 2 drops a
        ' trailing unpaired line.
        For i = 0 To aLines.Length - 2 Step 2
            ' Each code 0 opens a new record. For example, "0","LINE","8","Linie_HALTUNG" gives
            ' {0: LINE, 8: Linie_HALTUNG}. A code repeated within a record keeps only its last
            ' value.
            If aLines(i) = "0" Then colRecords.Add(New Dictionary(Of String, String))
            colRecords.Last()(aLines(i)) = aLines(i + 1).Trim()
        Next
        Return colRecords
    End Function

    Private Shared Function Feature(ByVal objGeometry As Geometry, ByVal cTable As String) As GeoMedia.SelectedFeature
        Return New GeoMedia.SelectedFeature(objGeometry, cTable)
    End Function

    ''' <summary>
    ''' The records of the entities, leaving out those of their vertices, as type and layer.
    ''' </summary>
    Private Shared Function Entities(ByVal colRecords As List(Of Dictionary(Of String, String))) As String()
        ' Only records with layer code 8 count, which leaves out the SECTION, ENDSEC and EOF
        ' records; VERTEX and SEQEND are dropped so that each polyline appears once.
        Return colRecords.Where(Function(r) r.ContainsKey("8") AndAlso r("0") <> "VERTEX" AndAlso r("0") <> "SEQEND").Select(Function(r) r("0") & " " & r("8")).ToArray()
    End Function

    Private Shared Function Vertices(ByVal colRecords As List(Of Dictionary(Of String, String)), ByVal cLayer As String) As String()
        ' r("8") is read only after the type test, but every VERTEX must carry code 8 or the
        ' lookup throws. Values are compared as written, so "5.5" means a point as the decimal
        ' separator.
        Return colRecords.Where(Function(r) r("0") = "VERTEX" AndAlso r("8") = cLayer).Select(Function(r) r("10") & " " & r("20")).ToArray()
    End Function

    <Fact>
    Public Sub ActivateShowsTheDialogModallyUntilEndeAndKeepsItsSettings()
        ' A single command object is activated twice, to show that its dialog state survives
        ' between activations.
        Dim objCommand As Object = NewCommand(New GeoMedia.Application)
        Dim bShownModal As Boolean
        Dim frm As Form = Activate(objCommand, Sub(frmShown)
                                                  bShownModal = frmShown.Visible And frmShown.Modal
                                                  frmShown.Controls("txtDatei").Text = "/tmp/a.dxf"
                                              End Sub)
        Assert.True(bShownModal)
        ' After Ende the form still exists but is hidden.
        Assert.False(frm.Visible)

        Dim cDatei As String = Nothing
        ' On the second activation, the text typed during the first is expected to be still in the
        ' field.
        Activate(objCommand, Sub(frmShown) cDatei = frmShown.Controls("txtDatei").Text)
        Assert.Equal("/tmp/a.dxf", cDatei)
    End Sub

    <Fact>
    Public Sub ExportWritesEverySelectedFeatureToTheDxfFile()
        ' One feature of each geometry kind; the expected layers below show that each layer comes
        ' from the geometry kind and the table name.
        Dim colRecords = Export(Nothing,
            Feature(New LineGeometry(New point(0, 0), New point(10, 0)), "HALTUNG"),
            Feature(New PolylineGeometry(New point(0, 5), New point(10, 5.5), New point(20, 5)), "LEITUNG"),
            Feature(New PolygonGeometry(New point(0, 10), New point(10, 10), New point(10, 20), New point(0, 10)), "GEBAEUDE"),
            Feature(New BoundaryGeometry(New PolygonGeometry(New point(20, 10), New point(30, 10), New point(30, 20))), "FLURSTUECK"),
            Feature(New TextPointGeometry(New point(1, 2), "Schacht 1", 0, 1), "BESCHRIFTUNG"),
            Feature(New PointGeometry(New point(5, 25)), "SCHACHT"),
            Feature(New OrientedPointGeometry(New point(15, 25)), "SCHIEBER"),
            Feature(New GeometryCollection(New LineGeometry(New point(40, 0), New point(45, 0)), New PolygonGeometry(New point(40, 5), New point(45, 5), New point(45, 9), New point(40, 5))), "BAUWERK"),
            Feature(New CompositePolygonGeometry(New PolylineGeometry(New point(50, 0), New point(60, 0), New point(60, 5)), New LineGeometry(New point(60, 5), New point(50, 0)),
                                                  New BoundaryGeometry(New PolygonGeometry(New point(52, 1), New point(55, 1), New point(55, 3))), New TextPointGeometry(New point(53, 2), "Becken 1", 0, 1)), "BECKEN"))

        ' The raw first byte must be the character 0 (48), so the file may start with no
        ' byte-order mark or leading space.
        Assert.Equal(AscW("0"c), IO.File.ReadAllBytes(mcDatei)(0))
        Assert.Equal("SECTION ENTITIES", colRecords.First()("0") & " " & colRecords.First()("2"))
        Assert.Equal({"ENDSEC", "EOF"}, colRecords.Skip(colRecords.Count - 2).Select(Function(r) r("0")))
        Assert.Equal({"LINE Linie_HALTUNG", "POLYLINE Polylinie_LEITUNG", "POLYLINE Polygon_GEBAEUDE", "POLYLINE Boundary_FLURSTUECK",
                      "TEXT Text_BESCHRIFTUNG", "POINT Punkt_SCHACHT", "POINT oPunkt_SCHIEBER",
                      "LINE Collection Linie BAUWERK", "POLYLINE Collection Polygon BAUWERK",
                      "POLYLINE Composite Polyline BECKEN", "LINE Composite Linie BECKEN", "POLYLINE Composite Boundary BECKEN", "TEXT Text_BECKEN"}, Entities(colRecords))
        ' Index 0 is the SECTION record, so index 1 is the first entity, the HALTUNG line selected
        ' first.
        Dim objLine = colRecords(1)
        Assert.Equal("0 0 10 0", objLine("10") & " " & objLine("20") & " " & objLine("11") & " " & objLine("21"))
        Assert.Equal({"0 5", "10 5.5", "20 5"}, Vertices(colRecords, "Polylinie_LEITUNG"))
        Assert.Equal({"0 10", "10 10", "10 20", "0 10"}, Vertices(colRecords, "Polygon_GEBAEUDE"))
        ' The boundary stays at three vertices and is not closed, unlike an open polygon in the
        ' next test.
        Assert.Equal({"20 10", "30 10", "30 20"}, Vertices(colRecords, "Boundary_FLURSTUECK"))
        Assert.Equal({"52 1", "55 1", "55 3"}, Vertices(colRecords, "Composite Boundary BECKEN"))
        Dim objText = colRecords.First(Function(r) r("0") = "TEXT")
        Assert.Equal("Schacht 1 1 2", objText("1") & " " & objText("10") & " " & objText("20"))
        objText = colRecords.Last(Function(r) r("0") = "TEXT")
        Assert.Equal("Becken 1 53 2", objText("1") & " " & objText("10") & " " & objText("20"))
        ' Of all these features, only the composite's boundary adds a list entry; the last entry
        ' names the file written.
        Assert.Equal({"2) boundary: Composite Boundary BECKEN", "DXF-Datei erstellt: " & mcDatei}, mcolReport)
    End Sub

    <Fact>
    Public Sub ExportClosesOpenPolygonsAndListsWhatItSkips()
        Dim colRecords = Export(Nothing,
            Feature(New PolygonGeometry(New point(0, 0), New point(10, 0), New point(10, 10)), "GEBAEUDE"),
            Feature(New ArcGeometry(New point(0, 0), New point(3, 0), New point(0, 3)), "BAUWERK"),
            Feature(New GeometryCollection(New PointGeometry(New point(1, 1)), New PolygonGeometry(New point(0, 0), New point(5, 0), New point(5, 5))), "BAUWERK"))

        ' The open polygon is closed by appending its first point, 0 0, as a fourth vertex; the
        ' polygon inside the collection is treated the same way.
        Assert.Equal({"0 0", "10 0", "10 10", "0 0"}, Vertices(colRecords, "Polygon_GEBAEUDE"))
        Assert.Equal({"0 0", "5 0", "5 5", "0 0"}, Vertices(colRecords, "Collection Polygon BAUWERK"))
        Assert.Equal({"POLYLINE Polygon_GEBAEUDE", "POLYLINE Collection Polygon BAUWERK"}, Entities(colRecords))
        ' Entries follow the order of the features: each appended point or skipped geometry adds
        ' one line, and the closing line comes last.
        Assert.Equal({"Info: Polygon erster/letzter Punkt ungleich -> ersten Punkt angefügt.",
                      "not Supported: ArcGeometry",
                      "not Supported in Collection: PointGeometry",
                      "Info: Polygon erster/letzter Punkt ungleich -> ersten Punkt angefügt.",
                      "DXF-Datei erstellt: " & mcDatei}, mcolReport)
    End Sub

    <Fact>
    Public Sub ExportWritesOneTextPerLineOffsetByTextversatz()
        ' The two line breaks, one CRLF and one LF, both split the text into separate lines.
        Dim colRecords = Export(Sub(frm) CType(frm.Controls("udTextversatz"), NumericUpDown).Value = 2,
            Feature(New TextPointGeometry(New point(100, 100), "Schacht 1" & vbCrLf & "Tiefe" & vbLf & "2,5 m", 30, 0), "BESCHRIFTUNG"))

        ' Line k (counting from 0) sits at y = 100 + 2k, giving 100, 102 and 104; x stays 100, and
        ' the rotation 30 goes into code 50 of every line.
        Assert.Equal({"Schacht 1 100 100 30", "Tiefe 100 102 30", "2,5 m 100 104 30"},
                     colRecords.Where(Function(r) r("0") = "TEXT").Select(Function(r) r("1") & " " & r("10") & " " & r("20") & " " & r("50")))
    End Sub

    <Fact>
    Public Sub ExportDrawsArrowsOnlyWhenAskedAndWithNurHaltungenOnlyForHaltungen()
        Dim aFeatures() As GeoMedia.SelectedFeature = {
            Feature(New LineGeometry(New point(0, 0), New point(10, 0)), "HALTUNG"),
            Feature(New LineGeometry(New point(0, 10), New point(10, 10)), "ABW.HALTUNG"),
            Feature(New LineGeometry(New point(0, 20), New point(10, 20)), "KANAL"),
            Feature(New PolylineGeometry(New point(0, 30), New point(10, 30), New point(10, 40)), "haltung"),
            Feature(New PolylineGeometry(New point(0, 50), New point(10, 50)), "KANAL")}
        ' The tips of the arrows on layer Pfeil, which sit in the middle of each segment.
        Dim Tips = Function(colRecords As List(Of Dictionary(Of String, String))) colRecords.Where(Function(r) r("0") = "LINE" AndAlso r("8") = "Pfeil").Select(Function(r) r("10") & " " & r("20")).Distinct().ToArray()

        ' Without cbFliessPfeil, no Pfeil lines are written.
        Assert.Empty(Tips(Export(Nothing, aFeatures)))
        ' Each tip sits at a segment's midpoint: (0,0)-(10,0) gives 5 0, and the two-segment
        ' polyline gives 5 30 and 10 35. Distinct merges the several Pfeil lines that share a tip.
        Assert.Equal({"5 0", "5 10", "5 20", "5 30", "10 35", "5 50"}, Tips(Export(Sub(frm) Check(frm, "cbFliessPfeil"), aFeatures)))
        ' With cbHaltungspfeil also checked, both KANAL features lose their arrows, while HALTUNG,
        ' ABW.HALTUNG and lower-case haltung keep theirs.
        Assert.Equal({"5 0", "5 10", "5 30", "10 35"}, Tips(Export(Sub(frm)
                                                                 Check(frm, "cbFliessPfeil")
                                                                 Check(frm, "cbHaltungspfeil")
                                                             End Sub, aFeatures)))
    End Sub

    <Fact>
    Public Sub ExportWritesCompositeArcsAsArcsAndCollectionArcsAsCircles()
        ' The arc's radius is the distance from (100,100) to (103,104): √(9+16) = 5. The
        ' collection arc starts and ends at (40,3), around (40,0).
        Dim colRecords = Export(Nothing,
            Feature(New CompositePolygonGeometry(New LineGeometry(New point(96, 97), New point(103, 104)), New ArcGeometry(New point(100, 100), New point(103, 104), New point(96, 97))), "BECKEN"),
            Feature(New GeometryCollection(New ArcGeometry(New point(40, 0), New point(40, 3), New point(40, 3))), "BAUWERK"))

        ' Single also checks that exactly one ARC is written.
        Dim objArc = colRecords.Single(Function(r) r("0") = "ARC")
        Assert.Equal({"Composite Kreis BECKEN", "100", "100", "5"}, {objArc("8"), objArc("10"), objArc("20"), objArc("40")})
        ' The start angle is atan2(4,3) = 53.1301°, and the end angle is atan2(-3,-4) = 180 +
        ' 36.8699 = 216.8699°.
        Assert.Equal(53.1301, Val(objArc("50")), 4)
        Assert.Equal(216.8699, Val(objArc("51")), 4)
        Dim objCircle = colRecords.Single(Function(r) r("0") = "CIRCLE")
        ' Because its start and end points are equal, the collection arc is written as a full
        ' circle with radius 3.
        Assert.Equal({"Collection Kreis BAUWERK", "40", "0", "3"}, {objCircle("8"), objCircle("10"), objCircle("20"), objCircle("40")})
        ' Arcs in a composite or a collection add no list entry, unlike the standalone arc in the
        ' earlier test.
        Assert.Equal({"DXF-Datei erstellt: " & mcDatei}, mcolReport)
    End Sub

    <Fact>
    Public Sub ExportStartsTheViewerWithTheFile()
        Dim cViewer As String = IO.Path.Combine(mcOrdner, "viewer.sh")
        Dim cArgument As String = IO.Path.Combine(mcOrdner, "argument.txt")
        IO.File.WriteAllText(cViewer, "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & cArgument & """" & vbLf)
        Process.Start("chmod", "+x """ & cViewer & """").WaitForExit()

        Export(Sub(frm)
                   Check(frm, "cbViewer")
                   frm.Controls("txtViewer").Text = cViewer
               End Sub, Feature(New PointGeometry(New point(1, 1)), "SCHACHT"))

        ' The viewer may run on after the export returns, so the test polls every 50 ms for up to
        ' 10 seconds.
        Dim dtBis As Date = Now.AddSeconds(10)
        While Not IO.File.Exists(cArgument) And Now < dtBis
            Threading.Thread.Sleep(50)
        End While
        ' The viewer must receive the whole path as a single argument, even though the folder name
        ' holds a space.
        Assert.Equal(mcDatei, IO.File.ReadAllText(cArgument))
    End Sub

End Class
