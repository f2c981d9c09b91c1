' Stands in for GeoMedia as the host of the command: it selects some features in the stand-in's
' document, creates the command by its ProgId and calls Initialize, CanEnable, CanActivate and
' Activate, as GeoMedia does. The program ends when the dialog is closed.

Imports Intergraph.GeoMedia.BaseApps.PClient
Imports Intergraph.GeoMedia.PBasic

Module Host

    <STAThread()>
    Sub Main()
        Dim objApplication As New Application
        With objApplication.Document.SelectSet
            .Add(New SelectedFeature(New LineGeometry(New point(0, 0), New point(10, 0)), "HALTUNG"))
            .Add(New SelectedFeature(New LineGeometry(New point(0, 5), New point(10, 5)), "ABW.HALTUNG"))
            .Add(New SelectedFeature(New PolylineGeometry(New point(10, 0), New point(20, 5), New point(30, 5)), "ABW.LEITUNG"))
            .Add(New SelectedFeature(New PolygonGeometry(New point(0, 10), New point(10, 10), New point(10, 20)), "GEBAEUDE"))
            .Add(New SelectedFeature(New BoundaryGeometry(New PolygonGeometry(New point(20, 10), New point(30, 10), New point(30, 20), New point(20, 10))), "FLURSTUECK"))
            .Add(New SelectedFeature(New TextPointGeometry(New point(0, 30), "Schacht 1" & vbCrLf & "Tiefe 2,5 m", 0, 1), "BESCHRIFTUNG"))
            .Add(New SelectedFeature(New PointGeometry(New point(5, 25)), "SCHACHT"))
            .Add(New SelectedFeature(New OrientedPointGeometry(New point(15, 25)), "SCHIEBER"))
            .Add(New SelectedFeature(New GeometryCollection(New ArcGeometry(New point(40, 0), New point(40, 3), New point(40, 3)), New LineGeometry(New point(40, 0), New point(45, 0))), "BAUWERK"))
            .Add(New SelectedFeature(New CompositePolygonGeometry(New LineGeometry(New point(50, 0), New point(60, 0)), New ArcGeometry(New point(55, 0), New point(60, 0), New point(50, 0))), "BECKEN"))
            .Add(New SelectedFeature(New ArcGeometry(New point(70, 0), New point(73, 0), New point(70, 3)), "BAUWERK"))
        End With

        Dim objCommand As Object = CreateObject("PrjDxfExport.DxfExport")
        objCommand.Initialize(objApplication, New Intergraph.GeoMedia.PCmdMgr.GMViewListeners)
        If objCommand.CanEnable() And objCommand.CanActivate() Then objCommand.Activate()
    End Sub

End Module
