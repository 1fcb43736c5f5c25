' Stand-in for ESRI ArcObjects (ArcGIS Engine), namespace DataSourcesFile: shapefiles in a folder,
' written with NetTopologySuite.IO.Esri.Shapefile. dBASE field names are cut to 10 characters, and
' a dot in them becomes an underscore.
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            ' ArcObjects opens a shapefile workspace from a property set that names the folder as
            ' DATABASE, but this stub only throws, so OpenFromFile is the only way in.
            Throw New NotSupportedException("A shapefile workspace is opened from its folder.")
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not Directory.Exists(fileName) Then Throw New DirectoryNotFoundException("Folder not found: " & fileName)
            Return New ShapefileWorkspace(fileName)
        End Function

    End Class

    Friend Class ShapefileWorkspace
        Implements IWorkspace, IFeatureWorkspace

        Private ReadOnly m_folder As String

        Friend Sub New(ByVal folder As String)
            m_folder = folder
        End Sub

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            ' Unlike ArcObjects, this stub cannot open an existing shapefile, and FeatureCount and
            ' Search on a written class throw as well.
            Throw New NotSupportedException("Shapefiles are only written.")
        End Function

        ' Writes the empty shapefile; one of the same name must not be there already.
        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As Object, ByVal EXTCLSID As Object,
                                           ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Dim path As String = System.IO.Path.Combine(m_folder, name & ".shp")
            If File.Exists(path) Then Throw New IOException("Shapefile exists already: " & path)
            Dim featureClass As New ShapefileFeatureClass(path, fields, shapeFieldName)
            featureClass.Write(New List(Of IFeatureBuffer))
            Return featureClass
        End Function

    End Class

    Friend Class ShapefileFeatureClass
        Implements IFeatureClass

        Private ReadOnly m_path As String
        Private ReadOnly m_fields As New Fields
        Private ReadOnly m_shapeFieldName As String
        Private ReadOnly m_shapeType As ShapeType
        Private ReadOnly m_projection As String

        ' The class's own fields hold the names in dBASE form; the shape field gives the
        ' shape type and the .prj.
        Friend Sub New(ByVal path As String, ByVal fields As IFields, ByVal shapeFieldName As String)
            m_path = path
            m_shapeFieldName = shapeFieldName
            For i As Integer = 0 To fields.FieldCount - 1
                Dim source As Field = DirectCast(fields.Field(i), Field)
                m_fields.AddField(New Field With {.Name = Left(source.Name.Replace("."c, "_"c), 10), .Type = source.Type, .Length = source.Length, .GeometryDef = source.GeometryDef})
                If source.Type = esriFieldType.esriFieldTypeGeometry Then
                    Dim definition As GeometryDef = DirectCast(source.GeometryDef, GeometryDef)
                    ' This stub writes every geometry type other than point as a polyline
                    ' shapefile, so a polygon field gives lines here. ArcObjects would make a
                    ' polygon shapefile.
                    m_shapeType = If(definition.GeometryType = esriGeometryType.esriGeometryPoint, ShapeType.Point, ShapeType.PolyLine)
                    Dim spatialReference As SpatialReference = TryCast(definition.SpatialReference, SpatialReference)
                    If spatialReference IsNot Nothing Then m_projection = spatialReference.Wkt
                End If
            Next
        End Sub

        ' Writes the .shp, .shx, .dbf and .prj anew with these rows.
        Friend Sub Write(ByVal rows As List(Of IFeatureBuffer))
            Dim options As New ShapefileWriterOptions(m_shapeType) With {.Projection = m_projection}
            For i As Integer = 0 To m_fields.FieldCount - 1
                Dim field As Field = DirectCast(m_fields.Field(i), Field)
                Select Case field.Type
                    Case esriFieldType.esriFieldTypeString : options.AddCharacterField(field.Name, field.Length)
                    Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger : options.AddNumericInt32Field(field.Name)
                    Case esriFieldType.esriFieldTypeDouble : options.AddNumericDoubleField(field.Name)
                    Case esriFieldType.esriFieldTypeDate : options.AddDateField(field.Name)
                End Select
            Next
            Using writer As ShapefileWriter = Shapefile.OpenWrite(m_path, options)
                For Each row As IFeatureBuffer In rows
                    writer.Geometry = DirectCast(row.Shape, ShapeGeometry).Shape
                    For Each dbfField As Dbf.Fields.DbfField In writer.Fields
                        Dim value As Object = row.Value(m_fields.FindField(dbfField.Name))
                        dbfField.Value = If(value Is DBNull.Value, Nothing, value)
                    Next
                    writer.Write()
                Next
            End Using
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return m_shapeFieldName
            End Get
        End Property

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New Feature(m_fields)
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New ShapefileInsertCursor(Me)
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Throw New NotSupportedException("Shapefiles are only written.")
        End Function

        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Throw New NotSupportedException("Shapefiles are only written.")
        End Function

    End Class

    ' Keeps each inserted buffer (the caller makes a new one for each feature); Flush writes every
    ' row kept so far.
    Friend Class ShapefileInsertCursor
        Implements IFeatureCursor

        Private ReadOnly m_featureClass As ShapefileFeatureClass
        Private ReadOnly m_rows As New List(Of IFeatureBuffer)

        Friend Sub New(ByVal featureClass As ShapefileFeatureClass)
            m_featureClass = featureClass
        End Sub

        Public Sub InsertFeature(ByVal buffer As IFeatureBuffer) Implements IFeatureCursor.InsertFeature
            m_rows.Add(buffer)
        End Sub

        Public Sub Flush() Implements IFeatureCursor.Flush
            ' Rows reach the file only when Flush is called, and each Flush rewrites the whole
            ' file with every row kept so far. useBuffering is ignored. Rows never flushed are not
            ' written, whereas an ArcObjects insert cursor also writes its buffer when it is
            ' released.
            m_featureClass.Write(m_rows)
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Throw New NotSupportedException("An insert cursor has no rows to read.")
        End Function

    End Class

End Namespace
