Option Strict Off
Option Explicit On

Imports Intergraph.GeoMedia.PBasic
Imports Intergraph.GeoMedia.BaseApps.PClient
Imports Intergraph.GeoMedia.PView

Partial Public Class frmDxfExport
    Inherits System.Windows.Forms.Form

#Region "Methoden"

    ''' <summary>
    ''' Writes single DXF entities to the shared writer f and handles the form's buttons. POINT,
    ''' CIRCLE and ARC records are written here, next to the square and angle helpers that arcs and
    ''' flow arrows use, and the case-insensitive replace that text export uses. cmdExportDxf_Click
    ''' opens f on the chosen path, writes the header, passes each selected feature to ExportObject,
    ''' then writes the end and closes f. Every Wrt routine and ManageArc therefore only works
    ''' between that opening and closing. Points get no group 30, so no Z value is written for them.
    ''' </summary>
    Private Function WrtDXFPoint(ByVal cLinienTyp As String, ByVal cLayer As String, ByVal cX1 As String, _
                             ByVal cY1 As String, ByVal cFarbe As String) As Boolean

        f.WriteLine("0")
        f.WriteLine("POINT")

        f.WriteLine("6")
        f.WriteLine(cLinienTyp)

        f.WriteLine("8")
        f.WriteLine(cLayer)

        f.WriteLine("10")
        f.WriteLine(cX1)

        f.WriteLine("20")
        f.WriteLine(cY1)

        f.WriteLine("62")
        f.WriteLine(cFarbe)

    End Function

    ''' <summary>
    ''' The centre and radius arrive as text already formatted by the caller with Str, and no Z
    ''' group is written.
    ''' </summary>
    Private Function WrtDXFCircle(ByVal cLinienTyp As String, ByVal cLayer As String, ByVal cX1 As String, _
                             ByVal cY1 As String, ByVal cRadius As String, ByVal cFarbe As String) As Boolean

        f.WriteLine("0")
        f.WriteLine("CIRCLE")

        f.WriteLine("6")
        f.WriteLine(cLinienTyp)

        f.WriteLine("8")
        f.WriteLine(cLayer)

        f.WriteLine("10")
        f.WriteLine(cX1)

        f.WriteLine("20")
        f.WriteLine(cY1)

        f.WriteLine("40")
        f.WriteLine(cRadius)

        f.WriteLine("62")
        f.WriteLine(cFarbe)
    End Function

    ''' <summary>
    ''' DXF draws an arc counter-clockwise from angle 50 to angle 51. With origin (0,0), start (1,0)
    ''' and end (0,1), the record holds radius 1, start angle 0 and end angle 90.
    ''' </summary>
    Private Function ManageArc(ByVal cLineStyle As String, ByVal cTable As String, ByVal pktOrigin As Intergraph.GeoMedia.PBasic.point, _
                               ByVal pktStart As Intergraph.GeoMedia.PBasic.point, ByVal pktEnd As Intergraph.GeoMedia.PBasic.point, ByVal dRadius As Double, ByVal clColor As String) As Boolean

        Dim dWinkel As Double
        Dim dEndWinkel As Double

        dWinkel = GetWinkel(pktStart.X, pktStart.Y, pktOrigin.X, pktOrigin.Y)
        dEndWinkel = GetWinkel(pktEnd.X, pktEnd.Y, pktOrigin.X, pktOrigin.Y)
        ' The caller passes no radius, so it is the distance from the origin to the start point.
        dRadius = Math.Sqrt(quadrat(pktStart.X - pktOrigin.X) + quadrat(pktStart.Y - pktOrigin.Y))

        f.WriteLine("0")
        f.WriteLine("ARC")

        f.WriteLine("6")
        f.WriteLine(cLineStyle)

        f.WriteLine("8")
        f.WriteLine(cTable)

        f.WriteLine("10")
        f.WriteLine(Str(pktOrigin.X))

        f.WriteLine("20")
        f.WriteLine(Str(pktOrigin.Y))

        f.WriteLine("40")
        f.WriteLine(Str(dRadius))

        f.WriteLine("50")
        f.WriteLine(Str(dWinkel))

        f.WriteLine("51")
        f.WriteLine(Str(dEndWinkel))

        f.WriteLine("62")
        f.WriteLine(clColor)
    End Function

    Private Function quadrat(ByVal x As Double) As Double
        quadrat = x * x
    End Function

    Private Function GetWinkel(ByVal dStartX As Double, ByVal dStartY As Double, ByVal dOrgX As Double, ByVal dOrgY As Double) As Double
        Dim dX As Double
        Dim dY As Double
        Dim dWinkel As Double
        dX = dStartX - dOrgX
        dY = dStartY - dOrgY
        ' The direction of the point seen from the origin, in degrees counter-clockwise from the
        ' x axis, from 0 up to 360, as DXF takes the angles of an arc.
        dWinkel = Math.Atan2(dY, dX) * 180 / Math.PI
        ' Atan2 gives -180 to 180, so negative angles are shifted up. A point at (0,-1) seen from
        ' (0,0) gives -90, which becomes 270. A point equal to the origin gives 0.
        If dWinkel < 0 Then dWinkel = dWinkel + 360
        GetWinkel = dWinkel
    End Function

    Private Function ReplaceChar(ByVal cText As String, ByVal cLookup As String, ByVal cRep As String) As String
        Dim nPos As Integer
        Dim cNewText As String
        cNewText = cText

        ' CompareMethod.Text makes the match ignore case. The next search starts after the
        ' inserted replacement, so a replacement that contains the lookup is not matched again.
        ' Example: "aXbx" with "x" replaced by "-" becomes "a-bx" at position 2, then "a-b-" at
        ' position 4.
        nPos = InStr(cNewText, cLookup, CompareMethod.Text)
        Do While nPos > 0 And cLookup <> ""
            cNewText = Mid(cNewText, 1, nPos - 1) & cRep & Mid(cNewText, nPos + cLookup.Length, cNewText.Length - (nPos + cLookup.Length - 1))
            nPos = InStr(nPos + Len(cRep), cNewText, cLookup, CompareMethod.Text)
        Loop

        ReplaceChar = cNewText
    End Function

#End Region

#Region "Event Handling"

    Private Sub cmdGetDXFDatei_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetDXFDatei.Click
        ' The dialog starts at the current path, and txtDatei changes only when FileName is
        ' non-empty after the dialog closes.
        With DlgDXF
            .FileName = txtDatei.Text
            .Filter = "DXF (*.dxf)|*.dxf|alle|*.*"
            .ShowDialog()
            If .FileName <> "" Then txtDatei.Text = .FileName
        End With
    End Sub

    Private Sub cmdExportDxf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportDxf.Click
        Dim i As Long

        ' A StreamWriter writes UTF-8 without a byte-order mark, so the file starts with group code 0.
        f = New System.IO.StreamWriter(txtDatei.Text)
        WrtDXFHeader()
        ' The selected features are indexed from 1 up to Count.
        For i = 1 To gobjGeoApp.Document.SelectSet.Count
            ExportObject(gobjGeoApp.Document.SelectSet.Item(i).Geometry, gobjGeoApp.Document.SelectSet.Item(i).Recordset)
        Next i
        ' The end section must be written before Close, because Close flushes and releases the
        ' writer that every routine shares.
        WrtDXFEnd()
        f.Close()
        lstLE.Items.Add("DXF-Datei erstellt: " & txtDatei.Text)

        If cbViewer.Checked Then
            ' The file name is wrapped in quotes so that a path containing spaces reaches the
            ' viewer as one argument.
            System.Diagnostics.Process.Start(txtViewer.Text, """" & txtDatei.Text & """")
        End If
    End Sub

    Private Sub ToolTip1_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup

    End Sub

#End Region

End Class
