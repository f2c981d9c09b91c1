' Stands in for GeoMedia, which can't be had here: a plain replacement for the few classes and
' members of its libraries that the DXF export command calls, so that the command builds and runs.
' Collections are indexed from 1 to Count, as the command reads them.

Namespace Intergraph.GeoMedia.PCmdMgr

    ''' <summary>
    ''' The view listeners that GeoMedia hands to a command's Initialize; the command only keeps them.
    ''' </summary>
    Public Class GMViewListeners
    End Class

End Namespace

Namespace Intergraph.GeoMedia.GDO

    Public Class GField
        Public SourceTable As String
    End Class

    ''' <summary>
    ''' The recordset of a feature's table, with one field of that table.
    ''' </summary>
    Public Class GRecordset
        Public ReadOnly GFields As New Collection

        Public Sub New(ByVal cSourceTable As String)
            GFields.Add(New GField With {.SourceTable = cSourceTable})
        End Sub
    End Class

End Namespace

Namespace Intergraph.GeoMedia.PBasic

    Public Class point
        Public X, Y, Z As Double

        Public Sub New(ByVal dX As Double, ByVal dY As Double)
            X = dX
            Y = dY
        End Sub
    End Class

    ''' <summary>
    ''' Type names the kind of a geometry, which is the name of its class.
    ''' </summary>
    Public MustInherit Class Geometry
        Public ReadOnly Property [Type] As String
            Get
                Return Me.GetType().Name
            End Get
        End Property
    End Class

    Public Class PointGeometry
        Inherits Geometry
        Public Origin As point

        Public Sub New(ByVal pktOrigin As point)
            Origin = pktOrigin
        End Sub
    End Class

    Public Class OrientedPointGeometry
        Inherits PointGeometry

        Public Sub New(ByVal pktOrigin As point)
            MyBase.New(pktOrigin)
        End Sub
    End Class

    Public Class TextPointGeometry
        Inherits PointGeometry
        Public Text As String
        Public Rotation As Double
        Public Alignment As Integer

        Public Sub New(ByVal pktOrigin As point, ByVal cText As String, ByVal dRotation As Double, ByVal nAlignment As Integer)
            MyBase.New(pktOrigin)
            Text = cText
            Rotation = dRotation
            Alignment = nAlignment
        End Sub
    End Class

    Public Class LineGeometry
        Inherits Geometry
        Public Start, [End] As point

        Public Sub New(ByVal pktStart As point, ByVal pktEnd As point)
            Start = pktStart
            [End] = pktEnd
        End Sub
    End Class

    ''' <summary>
    ''' An arc around Origin from Start to End.
    ''' </summary>
    Public Class ArcGeometry
        Inherits LineGeometry
        Public Origin As point

        Public Sub New(ByVal pktOrigin As point, ByVal pktStart As point, ByVal pktEnd As point)
            MyBase.New(pktStart, pktEnd)
            Origin = pktOrigin
        End Sub
    End Class

    Public Class PolylineGeometry
        Inherits Geometry
        Public ReadOnly Points As New Collection

        Public Sub New(ByVal ParamArray aPoints() As point)
            For Each pkt As point In aPoints
                Points.Add(pkt)
            Next
        End Sub
    End Class

    Public Class PolygonGeometry
        Inherits PolylineGeometry

        Public Sub New(ByVal ParamArray aPoints() As point)
            MyBase.New(aPoints)
        End Sub
    End Class

    ''' <summary>
    ''' An area given by its exterior ring; holes are not kept.
    ''' </summary>
    Public Class BoundaryGeometry
        Inherits Geometry
        Public Exterior As PolygonGeometry

        Public Sub New(ByVal objExterior As PolygonGeometry)
            Exterior = objExterior
        End Sub
    End Class

    Public Class GeometryCollection
        Inherits Geometry
        Private ReadOnly mcolItems As New Collection

        Public Sub New(ByVal ParamArray aItems() As Geometry)
            For Each objItem As Geometry In aItems
                mcolItems.Add(objItem)
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mcolItems.Count
            End Get
        End Property

        Public Function Item(ByVal nIndex As Integer) As Geometry
            Return mcolItems(nIndex)
        End Function
    End Class

    ''' <summary>
    ''' The outline of an area as a chain of lines, polylines and arcs.
    ''' </summary>
    Public Class CompositePolygonGeometry
        Inherits GeometryCollection

        Public Sub New(ByVal ParamArray aItems() As Geometry)
            MyBase.New(aItems)
        End Sub
    End Class

End Namespace

Namespace Intergraph.GeoMedia.BaseApps.PClient

    Public Class Application
        Public ReadOnly Document As New Document
    End Class

    ''' <summary>
    ''' SelectSet holds the features that the user has selected.
    ''' </summary>
    Public Class Document
        Public ReadOnly SelectSet As New Collection
    End Class

    ''' <summary>
    ''' A selected feature: its geometry and the recordset of its table.
    ''' </summary>
    Public Class SelectedFeature
        Public Geometry As PBasic.Geometry
        Public Recordset As GDO.GRecordset

        Public Sub New(ByVal objGeometry As PBasic.Geometry, ByVal cSourceTable As String)
            Geometry = objGeometry
            Recordset = New GDO.GRecordset(cSourceTable)
        End Sub
    End Class

End Namespace
