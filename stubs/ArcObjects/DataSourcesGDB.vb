' Stand-in for ESRI ArcObjects (ArcGIS Engine), namespace DataSourcesGDB: the SDE geodatabase is a
' PostgreSQL database with PostGIS (stubs/sde), read with Npgsql. Each column of a table is a field
' named in upper case; a where clause and a postfix clause go into the SQL as given, a spatial
' filter's shape and SRID go in as parameters.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO
Imports Npgsql

Namespace ESRI.ArcGIS.DataSourcesGDB

    Public Class SdeWorkspaceFactoryClass
        Implements IWorkspaceFactory

        ' Server names the host unless GNIS_SDE_HOST is set; Instance is the port.
        Public Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Dim properties As Dictionary(Of String, Object) = DirectCast(connectionProperties, PropertySetClass).Properties
            ' The database name is always sde, and any DATABASE or VERSION property is ignored.
            ' GNIS_SDE_HOST, when set, overrides Server. ArcObjects would use the properties as
            ' given.
            Dim builder As New NpgsqlConnectionStringBuilder With {
                .Host = If(Environment.GetEnvironmentVariable("GNIS_SDE_HOST"), CStr(properties("Server"))),
                .Port = CInt(properties("Instance")),
                .Username = CStr(properties("user")),
                .Password = CStr(properties("password")),
                .Database = "sde"}
            Dim connection As New NpgsqlConnection(builder.ConnectionString)
            connection.Open()
            Return New SdeWorkspace(connection)
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Throw New NotSupportedException("An SDE workspace is opened from connection properties.")
        End Function

    End Class

    Friend Class SdeWorkspace
        Implements IWorkspace, IFeatureWorkspace

        Private ReadOnly m_connection As NpgsqlConnection

        Friend Sub New(ByVal connection As NpgsqlConnection)
            m_connection = connection
        End Sub

        ' "WEBGEN.Region" opens the table webgen.region.
        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            ' Only the first two dot-separated parts are used, and a name without a dot throws
            ' IndexOutOfRangeException here. ArcObjects also opens an unqualified name.
            Dim parts As String() = name.ToLowerInvariant().Split("."c)
            Return New SdeFeatureClass(m_connection, parts(0), parts(1))
        End Function

        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As Object, ByVal EXTCLSID As Object,
                                           ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            ' CreateFeatureClass, Insert, CreateFeatureBuffer, InsertFeature and Flush all throw
            ' in this stub, where the ArcObjects classes write to the geodatabase.
            Throw New NotSupportedException("The geodatabase is only read.")
        End Function

    End Class

    Friend Class SdeFeatureClass
        Implements IFeatureClass

        ' One row a column, in column order; the cast to regclass throws for a missing table.
        Private Const ColumnsSql As String =
            "SELECT a.attname, format_type(a.atttypid, NULL), CASE WHEN a.atttypmod > 4 THEN a.atttypmod - 4 ELSE 254 END, " &
            "EXISTS (SELECT 1 FROM pg_index i WHERE i.indrelid = a.attrelid AND i.indisprimary AND a.attnum = ANY (i.indkey)), " &
            "upper(g.type), g.srid, s.srtext FROM pg_attribute a " &
            "LEFT JOIN geometry_columns g ON g.f_table_schema = @schema AND g.f_table_name = @table AND g.f_geometry_column = a.attname " &
            "LEFT JOIN spatial_ref_sys s ON s.srid = g.srid " &
            "WHERE a.attrelid = format('%I.%I', @schema, @table)::regclass AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum"

        Private ReadOnly m_connection As NpgsqlConnection
        Private ReadOnly m_table As String
        Private ReadOnly m_columns As New List(Of String)
        Private ReadOnly m_fields As New Fields
        Private m_shapeIndex As Integer = -1
        Private m_spatialReference As SpatialReference

        Friend Sub New(ByVal connection As NpgsqlConnection, ByVal schema As String, ByVal table As String)
            m_connection = connection
            m_table = QuoteName(schema) & "." & QuoteName(table)
            Using command As New NpgsqlCommand(ColumnsSql, connection)
                command.Parameters.AddWithValue("schema", schema)
                command.Parameters.AddWithValue("table", table)
                Using reader As NpgsqlDataReader = command.ExecuteReader()
                    Do While reader.Read()
                        Dim field As New Field With {.Name = reader.GetString(0).ToUpperInvariant(), .Length = reader.GetInt32(2)}
                        If reader.GetBoolean(3) Then
                            field.Type = esriFieldType.esriFieldTypeOID
                        ElseIf reader.GetString(1) = "geometry" Then
                            field.Type = esriFieldType.esriFieldTypeGeometry
                            m_spatialReference = New SpatialReference(reader.GetInt32(5), reader.GetString(6))
                            field.GeometryDef = New GeometryDef With {.GeometryType = GeometryTypeOf(reader.GetString(4)), .SpatialReference = m_spatialReference}
                            m_shapeIndex = m_columns.Count
                        Else
                            field.Type = FieldTypeOf(reader.GetString(1))
                        End If
                        m_columns.Add(reader.GetString(0))
                        m_fields.AddField(field)
                    Loop
                End Using
            End Using
        End Sub

        Private Shared Function QuoteName(ByVal name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        Private Shared Function FieldTypeOf(ByVal sqlType As String) As esriFieldType
            Select Case sqlType
                Case "smallint" : Return esriFieldType.esriFieldTypeSmallInteger
                Case "integer" : Return esriFieldType.esriFieldTypeInteger
                Case "double precision", "real", "numeric" : Return esriFieldType.esriFieldTypeDouble
                Case "character varying", "text" : Return esriFieldType.esriFieldTypeString
                Case "date", "timestamp without time zone" : Return esriFieldType.esriFieldTypeDate
                Case Else : Throw New NotSupportedException("Column type " & sqlType)
            End Select
        End Function

        Private Shared Function GeometryTypeOf(ByVal postgisType As String) As esriGeometryType
            Select Case postgisType
                Case "POINT" : Return esriGeometryType.esriGeometryPoint
                Case "LINESTRING", "MULTILINESTRING" : Return esriGeometryType.esriGeometryPolyline
                Case "POLYGON", "MULTIPOLYGON" : Return esriGeometryType.esriGeometryPolygon
                Case Else : Throw New NotSupportedException("Geometry type " & postgisType)
            End Select
        End Function

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return m_fields.Field(m_shapeIndex).Name
            End Get
        End Property

        ' The SELECT for a filter: shapes as WKB, the where clause as given, a spatial filter as
        ' ST_Intersects with the shape's WKB and SRID as parameters, the postfix clause as given.
        Private Function SelectCommand(ByVal filter As IQueryFilter) As NpgsqlCommand
            Dim command As New NpgsqlCommand With {.Connection = m_connection}
            Dim columns As String() = m_columns.Select(Function(c, i) If(i = m_shapeIndex, "ST_AsBinary(" & QuoteName(c) & ")", QuoteName(c))).ToArray()
            Dim conditions As New List(Of String)
            If filter IsNot Nothing AndAlso filter.WhereClause <> "" Then conditions.Add("(" & filter.WhereClause & ")")
            Dim spatialFilter As ISpatialFilter = TryCast(filter, ISpatialFilter)
            ' SpatialRel and GeometryField are ignored, so the test is always ST_Intersects
            ' against this class's own shape column. The filter shape goes in under its own SRID
            ' label without being projected, whereas ArcObjects honours SpatialRel.
            If spatialFilter IsNot Nothing Then
                Dim shape As ShapeGeometry = DirectCast(spatialFilter.Geometry, ShapeGeometry)
                conditions.Add("ST_Intersects(" & QuoteName(m_columns(m_shapeIndex)) & ", ST_GeomFromWKB(@geometry, @srid))")
                command.Parameters.AddWithValue("geometry", New WKBWriter().Write(shape.Shape))
                command.Parameters.AddWithValue("srid", DirectCast(shape.SpatialReference, SpatialReference).Srid)
            End If
            command.CommandText = "SELECT " & String.Join(", ", columns) & " FROM " & m_table
            If conditions.Count > 0 Then command.CommandText &= " WHERE " & String.Join(" AND ", conditions)
            Dim definition As IQueryFilterDefinition = TryCast(filter, IQueryFilterDefinition)
            If definition IsNot Nothing AndAlso definition.PostfixClause <> "" Then command.CommandText &= " " & definition.PostfixClause
            Return command
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Using command As NpgsqlCommand = SelectCommand(filter)
                command.CommandText = "SELECT count(*) FROM (" & command.CommandText & ") AS found"
                Return CInt(command.ExecuteScalar())
            End Using
        End Function

        ' The rows are read at once, so that the connection is free for the next command.
        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' All rows are read before the cursor is returned, and recycling is ignored, so each
            ' NextFeature gives a new Feature. In ArcObjects a recycling cursor reuses one feature
            ' object.
            Dim features As New Queue(Of IFeature)
            Using command As NpgsqlCommand = SelectCommand(filter), reader As NpgsqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    Dim feature As New Feature(m_fields)
                    For i As Integer = 0 To reader.FieldCount - 1
                        feature.Value(i) = reader.GetValue(i)
                    Next
                    If m_shapeIndex >= 0 AndAlso feature.Value(m_shapeIndex) IsNot DBNull.Value Then
                        feature.Shape = New ShapeGeometry(New WKBReader().Read(DirectCast(feature.Value(m_shapeIndex), Byte())), m_spatialReference)
                        feature.Value(m_shapeIndex) = feature.Shape
                    End If
                    features.Enqueue(feature)
                Loop
            End Using
            Return New SdeCursor(features)
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Throw New NotSupportedException("The geodatabase is only read.")
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Throw New NotSupportedException("The geodatabase is only read.")
        End Function

    End Class

    Friend Class SdeCursor
        Implements IFeatureCursor

        Private ReadOnly m_features As Queue(Of IFeature)

        Friend Sub New(ByVal features As Queue(Of IFeature))
            m_features = features
        End Sub

        ' Nothing after the last row.
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return If(m_features.Count > 0, m_features.Dequeue(), Nothing)
        End Function

        Public Sub InsertFeature(ByVal buffer As IFeatureBuffer) Implements IFeatureCursor.InsertFeature
            Throw New NotSupportedException("The geodatabase is only read.")
        End Sub

        Public Sub Flush() Implements IFeatureCursor.Flush
            Throw New NotSupportedException("The geodatabase is only read.")
        End Sub

    End Class

End Namespace
