' Stand-in for ESRI ArcObjects (ArcGIS Engine), namespace Geometry: a shape is a NetTopologySuite
' geometry, and a spatial reference is an SRID with its WKT from the database's spatial_ref_sys.
Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryPoint
        esriGeometryPolyline
        esriGeometryPolygon
        esriGeometryLine
    End Enum

    Public Interface ISpatialReference
    End Interface

    Public Interface IGeometry
        Property SpatialReference As ISpatialReference
    End Interface

    Friend Class SpatialReference
        Implements ISpatialReference

        Friend ReadOnly Srid As Integer
        Friend ReadOnly Wkt As String

        Friend Sub New(ByVal srid As Integer, ByVal wkt As String)
            Me.Srid = srid
            Me.Wkt = wkt
        End Sub

    End Class

    ' Setting SpatialReference only labels the shape; nothing is projected.
    Friend Class ShapeGeometry
        Implements IGeometry

        Friend ReadOnly Shape As NetTopologySuite.Geometries.Geometry

        Friend Sub New(ByVal shape As NetTopologySuite.Geometries.Geometry, ByVal spatialReference As ISpatialReference)
            Me.Shape = shape
            Me.SpatialReference = spatialReference
        End Sub

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

    End Class

End Namespace
