' Writes one GeoMedia geometry, passed late-bound as Object, into the DXF output by dispatching on
' its Type string and calling the form's WrtDXFLine, WrtDXFPolyLine, WrtDXFPoint, WrtDXFCircle,
' ExportText and ManageArc writers. Each geometry goes to a layer named from a kind prefix plus
' the SourceTable of field 1 in the recordset, with a fixed colour per kind. Polylines are written
' as a strict sequence of WrtDXFPolyLine calls: mode 1 with empty coordinates, then mode 2 once
' per vertex, then mode 3 with empty coordinates. Collections and composite polygons are walked
' member by member with the same writers. Messages about closed-up polygons and skipped types go
' to lstLE. Option Strict Off is required because every property access on obj is late-bound.
Option Strict Off
Option Explicit On


Partial Public Class frmDxfExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Uses rs only to build layer names. Returns True on every path, including types that are only
    ''' logged and not written.
    ''' </summary>
    Private Function ExportObject _
            (ByVal obj As Object, _
             ByVal rs As Intergraph.GeoMedia.GDO.GRecordset) As Boolean


        ' Rebuilt in each branch, so each geometry kind from each source table gets its own layer,
        ' e.g. "Linie_" plus the table name.
        Dim ViewLayerName As String

        ' In VB.NET all three names are Long. j walks collection members, and i walks the 1-based
        ' Points lists.
        Dim j, anz, i As Long
        Dim PfeilZeichnen As Boolean

        ' The type names are matched exactly. A type outside this chain falls through to the final
        ' Else and is only logged.
        If obj.Type = "LineGeometry" Then
            ' Object is a Line
            ViewLayerName = "Linie_" & rs.GFields.Item(1).SourceTable
            ' Str formats with a period as the decimal separator whatever the culture, and puts a
            ' leading space before non-negative values.
            WrtDXFLine("CONTINUOUS", ViewLayerName, Str(obj.Start.x), Str(obj.Start.Y), Str(obj.Start.Z), _
                                                    Str(obj.End.x), Str(obj.End.Y), Str(obj.End.Z), clWeiss)
            ' Flow arrows are drawn only when cbFliessPfeil is checked. When cbHaltungspfeil is
            ' also checked, they are limited further to one table.
            PfeilZeichnen = cbFliessPfeil.Checked
            If PfeilZeichnen Then
                ' The table name is uppercased and passed through GetTablename before it is
                ' compared with "HALTUNG".
                If cbHaltungspfeil.Checked Then PfeilZeichnen = GetTablename(UCase(rs.GFields.Item(1).SourceTable)) = "HALTUNG"
                If PfeilZeichnen Then
                    ' The arrow gets only X and Y, so it is placed in plan view, pointing from
                    ' Start to End.
                    FliessPfeil(obj.Start.x, obj.Start.Y, obj.End.x, obj.End.Y)
                End If
            End If

        ElseIf obj.Type = "PolylineGeometry" Then
            ' Object is a Polyline
            ViewLayerName = "Polylinie_" & rs.GFields.Item(1).SourceTable
            ' The same layer and colour are passed to all three modes, so the header, vertices and
            ' end stay on one layer.
            WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
            ' Z is written for each vertex, unlike the points and circles below, which are written
            ' in 2D.
            For i = 1 To obj.Points.Count
                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                               Str(obj.Points(i).x), Str(obj.Points(i).Y), Str(obj.Points(i).Z), clGelb)
            Next i
            WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
            PfeilZeichnen = cbFliessPfeil.Checked
            If PfeilZeichnen Then
                ' In this branch the uppercased SourceTable is compared with "HALTUNG" directly,
                ' without GetTablename.
                If cbHaltungspfeil.Checked Then PfeilZeichnen = (UCase(rs.GFields.Item(1).SourceTable) = "HALTUNG")
                If PfeilZeichnen Then
                    ' Draws one arrow per segment, so N points give N-1 arrows; for example, 4
                    ' points give 3 arrows. With fewer than two points the loop does not run.
                    For i = 1 To obj.Points.Count - 1
                        FliessPfeil(obj.Points(i).x, obj.Points(i).Y, _
                                    obj.Points(i + 1).x, obj.Points(i + 1).Y)
                    Next i
                End If
            End If

        ElseIf obj.Type = "PolygonGeometry" Then
            ' Object is a Polygon
            ViewLayerName = "Polygon_" & rs.GFields.Item(1).SourceTable
            ' Polygons use the same 1/2/3 sequence as polylines but in clRot, and may get one
            ' extra closing vertex before mode 3.
            WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
            For i = 1 To obj.Points.Count
                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                               Str(obj.Points(i).x), Str(obj.Points(i).Y), Str(obj.Points(i).Z), clRot)
            Next i

            ' Only X and Y are compared, so a ring whose ends differ only in Z is treated as
            ' closed. Example: (0,0),(10,0),(10,10) has first and last points that differ, so
            ' (0,0) is written as a fourth vertex.
            If obj.Points(1).x <> obj.Points(obj.Points.Count).x Or _
               obj.Points(1).Y <> obj.Points(obj.Points.Count).Y Then
                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                               Str(obj.Points(1).x), Str(obj.Points(1).Y), Str(obj.Points(1).Z), clRot)
                ' The message is added every time a ring is closed this way, so one polygon can
                ' add one line to lstLE.
                lstLE.Items.Add("Info: Polygon erster/letzter Punkt ungleich -> ersten Punkt angefügt.")
            End If
            ' Mode 3 must come after the optional closing vertex, or that vertex would fall
            ' outside the polyline.
            WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clRot)

        ElseIf obj.Type = "TextPointGeometry" Then
            ' Object is a Text
            ViewLayerName = "Text_" & rs.GFields.Item(1).SourceTable
            ' udTextversatz.Value is passed as the text offset. Rotation and alignment come
            ' straight from the text geometry.
            ExportText(ViewLayerName, obj.Text, obj.Origin.x, obj.Origin.Y, obj.Rotation, obj.Alignment, _
                       udTextversatz.Value)

        ElseIf obj.Type = "PointGeometry" Then
            ' Object is a Point
            ViewLayerName = "Punkt_" & rs.GFields.Item(1).SourceTable
            ' Only Origin X and Y are written; Z is dropped.
            WrtDXFPoint("CONTINUOUS", ViewLayerName, Str(obj.Origin.x), Str(obj.Origin.Y), clMagenta)

        ElseIf obj.Type = "OrientedPointGeometry" Then
            ' Object is an oriented Point
            ViewLayerName = "oPunkt_" & rs.GFields.Item(1).SourceTable
            ' Oriented points are written like plain points, in clHellGruen. Their orientation is
            ' not passed on.
            WrtDXFPoint("CONTINUOUS", ViewLayerName, Str(obj.Origin.x), Str(obj.Origin.Y), clHellGruen)

        ElseIf obj.Type = "BoundaryGeometry" Then
            ' Object is a Boundary
            ViewLayerName = "Boundary_" & rs.GFields.Item(1).SourceTable
            ' Only the Exterior ring's points are written, without the closing check used for
            ' polygons.
            WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
            For i = 1 To obj.Exterior.Points.Count
                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                               Str(obj.Exterior.Points(i).x), _
                               Str(obj.Exterior.Points(i).Y), _
                               Str(obj.Exterior.Points(i).Z), clRot)
            Next i
            WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clRot)

        ElseIf obj.Type = "GeometryCollection" Then
            ' Object is a GeometryCollection
            For j = 1 To obj.Count
                ' Member layers use a space between prefix and table name, e.g. "Collection Kreis
                ' ", unlike the underscore in top-level layers.
                If obj.Item(j).Type = "ArcGeometry" Then
                    Dim Rad As Double
                    ViewLayerName = "Collection Kreis " & rs.GFields.Item(1).SourceTable
                    ' The radius is the distance between the centre and the start point.
                    ' A full circle is written, not an arc.
                    Rad = Math.Sqrt(quadrat(obj.Item(j).Origin.x - obj.Item(j).Start.x) + quadrat(obj.Item(j).Origin.Y - obj.Item(j).Start.Y))
                    ' Example: centre (2,1) and start (5,5) give a radius of sqrt(9+16) = 5. The
                    ' end point of the arc is not used.
                    WrtDXFCircle("CONTINUOUS", _
                                 ViewLayerName, _
                                 Str(obj.Item(j).Origin.x), _
                                 Str(obj.Item(j).Origin.Y), _
                                 Str(Rad), clSchwarz)
                Else
                    If obj.Item(j).Type = "PolylineGeometry" Then
                        ViewLayerName = "Collection Polyline " & rs.GFields.Item(1).SourceTable
                        WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
                        ' The member's point count is read once into anz and used as the loop
                        ' bound.
                        anz = obj.Item(j).Points.Count
                        For i = 1 To anz
                            WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                           Str(obj.Item(j).Points(i).x), _
                                           Str(obj.Item(j).Points(i).Y), _
                                           Str(obj.Item(j).Points(i).Z), clGelb)
                        Next i
                        WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
                    Else
                        ' The first-versus-last check matches the top-level polygon branch, so an
                        ' unclosed member ring also gets its first point appended and a message.
                        If obj.Item(j).Type = "PolygonGeometry" Then
                            ViewLayerName = "Collection Polygon " & rs.GFields.Item(1).SourceTable
                            WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
                            anz = obj.Item(j).Points.Count
                            For i = 1 To anz
                                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                               Str(obj.Item(j).Points(i).x), _
                                               Str(obj.Item(j).Points(i).Y), _
                                               Str(obj.Item(j).Points(i).Z), clRot)
                            Next i
                            If obj.Item(j).Points(1).x <> obj.Item(j).Points(obj.Item(j).Points.Count).x Or _
                               obj.Item(j).Points(1).Y <> obj.Item(j).Points(obj.Item(j).Points.Count).Y Then
                                WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                               Str(obj.Item(j).Points(1).x), _
                                               Str(obj.Item(j).Points(1).Y), _
                                               Str(obj.Item(j).Points(1).Z), clRot)
                                lstLE.Items.Add("Info: Polygon erster/letzter Punkt ungleich -> ersten Punkt angefügt.")
                            End If
                            WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
                        Else
                            ' Line members are written with Z, like top-level lines. No flow
                            ' arrows are drawn for members.
                            If obj.Item(j).Type = "LineGeometry" Then
                                ViewLayerName = "Collection Linie " & rs.GFields.Item(1).SourceTable
                                WrtDXFLine("CONTINUOUS", ViewLayerName, _
                                           Str(obj.Item(j).Start.x), Str(obj.Item(j).Start.Y), Str(obj.Item(j).Start.Z), _
                                           Str(obj.Item(j).End.x), Str(obj.Item(j).End.Y), Str(obj.Item(j).End.Z), clWeiss)
                            Else
                                If obj.Item(j).Type = "BoundaryGeometry" Then
                                    ViewLayerName = "Collection Boundary " & rs.GFields.Item(1).SourceTable
                                    ' Logs the layer name for each boundary member before its
                                    ' polyline is written.
                                    lstLE.Items.Add("2) boundary: " & ViewLayerName)
                                    WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
                                    anz = obj.Item(j).Exterior.Points.Count
                                    For i = 1 To anz
                                        WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                                       Str(obj.Item(j).Exterior.Points(i).x), _
                                                       Str(obj.Item(j).Exterior.Points(i).Y), _
                                                       Str(obj.Item(j).Exterior.Points(i).Z), clRot)
                                    Next i
                                    WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clRot)

                                Else
                                    ' An unknown member is logged and skipped. The loop goes on
                                    ' with the next member.
                                    lstLE.Items.Add("not Supported in Collection: " & obj.Item(j).Type)
                                End If
                            End If
                        End If
                    End If
                End If
            Next j

        ElseIf obj.Type = "CompositePolygonGeometry" Then
            ' Object is a Composite Polygon
            For j = 1 To obj.Count
                ' Unlike the collection branch, arcs here go to ManageArc with origin, start and
                ' end. Rad is still 0 when it is passed.
                If obj.Item(j).Type = "ArcGeometry" Then
                    Dim Rad As Double
                    ViewLayerName = "Composite Kreis " & rs.GFields.Item(1).SourceTable
                    ManageArc("CONTINUOUS", ViewLayerName, obj.Item(j).Origin, obj.Item(j).Start, obj.Item(j).End, Rad, clSchwarz)
                Else
                    If obj.Item(j).Type = "PolylineGeometry" Then
                        ViewLayerName = "Composite Polyline " & rs.GFields.Item(1).SourceTable
                        WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
                        anz = obj.Item(j).Points.Count
                        For i = 1 To anz
                            WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                           Str(obj.Item(j).Points(i).x), _
                                           Str(obj.Item(j).Points(i).Y), _
                                           Str(obj.Item(j).Points(i).Z), clGelb)
                        Next i
                        WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clGelb)
                    Else
                        If obj.Item(j).Type = "LineGeometry" Then
                            ViewLayerName = "Composite Linie " & rs.GFields.Item(1).SourceTable
                            WrtDXFLine("CONTINUOUS", ViewLayerName, _
                                       Str(obj.Item(j).Start.x), Str(obj.Item(j).Start.Y), Str(obj.Item(j).Start.Z), _
                                       Str(obj.Item(j).End.x), Str(obj.Item(j).End.Y), Str(obj.Item(j).End.Z), clWeiss)
                        Else
                            ' Boundary members write only their Exterior points, as in the
                            ' collection branch.
                            If obj.Item(j).Type = "BoundaryGeometry" Then
                                ViewLayerName = "Composite Boundary " & rs.GFields.Item(1).SourceTable
                                lstLE.Items.Add("2) boundary: " & ViewLayerName)
                                WrtDXFPolyLine(1, "CONTINUOUS", ViewLayerName, "", "", "", clRot)
                                anz = obj.Item(j).Exterior.Points.Count
                                For i = 1 To anz
                                    WrtDXFPolyLine(2, "CONTINUOUS", ViewLayerName, _
                                                   Str(obj.Item(j).Exterior.Points(i).x), _
                                                   Str(obj.Item(j).Exterior.Points(i).Y), _
                                                   Str(obj.Item(j).Exterior.Points(i).Z), clRot)
                                Next i
                                WrtDXFPolyLine(3, "CONTINUOUS", ViewLayerName, "", "", "", clRot)

                            Else
                                ' Text members use the same "Text_" layer as top-level text, so
                                ' both land on one layer per table.
                                If obj.Item(j).Type = "TextPointGeometry" Then
                                    ViewLayerName = "Text_" & rs.GFields.Item(1).SourceTable
                                    ExportText(ViewLayerName, obj.Item(j).Text, _
                                               obj.Item(j).Origin.x, obj.Item(j).Origin.Y, obj.Item(j).Rotation, _
                                               obj.Item(j).Alignment, _
                                               udTextversatz.Value)
                                Else
                                    ' Carries the same message as the collection branch, so the
                                    ' log does not show whether a collection or a composite
                                    ' polygon was being walked.
                                    lstLE.Items.Add("not Supported in Collection: " & obj.Item(j).Type)
                                End If
                            End If
                        End If
                    End If
                End If
            Next j
        Else
            ' Nothing is written for an unknown top-level type; only its Type string is logged.
            lstLE.Items.Add("not Supported: " & obj.Type)
        End If

        ' Success is reported even when a geometry or member was skipped. Callers have to read
        ' lstLE to see what was left out.
        Return True

    End Function

End Class
