' Stand-in for ESRI ArcObjects (ArcGIS Engine), namespace Geodatabase: the workspace, feature class,
' cursor, field and filter types that GNISExtract calls. The workspaces themselves are in
' DataSourcesGDB.vb (the geodatabase) and DataSourcesFile.vb (shapefiles).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger
        esriFieldTypeInteger
        esriFieldTypeDouble
        esriFieldTypeString
        esriFieldTypeDate
        esriFieldTypeOID
        esriFieldTypeGeometry
    End Enum

    Public Enum esriFeatureType
        esriFTSimple
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects
    End Enum

    Public Interface IWorkspace
    End Interface

    Public Interface IWorkspaceFactory
        Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As Object, ByVal EXTCLSID As Object,
                                    ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property Fields As IFields
        ReadOnly Property ShapeFieldName As String
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function CreateFeatureBuffer() As IFeatureBuffer
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Sub InsertFeature(ByVal buffer As IFeatureBuffer)
        Sub Flush()
    End Interface

    Public Interface IFeatureBuffer
        Property Shape As IGeometry
        Property Value(ByVal index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface

    Public Interface IFeature
        Inherits IFeatureBuffer
    End Interface

    ' A row of a feature class: its shape and a value for each field, DBNull.Value where empty.
    Friend Class Feature
        Implements IFeature

        Private ReadOnly m_values As Object()

        Friend Sub New(ByVal fields As IFields)
            Me.Fields = fields
            m_values = Enumerable.Repeat(Of Object)(DBNull.Value, fields.FieldCount).ToArray()
        End Sub

        ''' <summary>
        ''' Shape and the shape field's Value are stored apart here, so setting one leaves the other
        ''' unchanged, whereas in ArcObjects Shape is the shape field's value.
        ''' SdeFeatureClass.Search sets both, and ShapefileFeatureClass.Write reads only Shape.
        ''' </summary>
        Public Property Shape As IGeometry Implements IFeatureBuffer.Shape

        Public Property Value(ByVal index As Integer) As Object Implements IFeatureBuffer.Value
            Get
                Return m_values(index)
            End Get
            Set(ByVal value As Object)
                m_values(index) = value
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IFeatureBuffer.Fields

    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal field As IField)
    End Interface

    Public Class Fields
        Implements IFields, IFieldsEdit

        Private ReadOnly m_fields As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        ' Names are compared without regard to case; -1 where no field has the name.
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(field)
        End Sub

    End Class

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property AliasName As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Interface IFieldEdit
        WriteOnly Property Name As String
        WriteOnly Property Type As esriFieldType
        WriteOnly Property Length As Integer
        WriteOnly Property IsNullable As Boolean
        WriteOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Class Field
        Implements IField, IFieldEdit

        Public Property Name As String Implements IField.Name, IFieldEdit.Name

        Public ReadOnly Property AliasName As String Implements IField.AliasName
            Get
                Return Name
            End Get
        End Property

        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
        Public Property Length As Integer Implements IFieldEdit.Length
        Public Property IsNullable As Boolean = True Implements IFieldEdit.IsNullable
        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef, IFieldEdit.GeometryDef

    End Class

    Public Interface IGeometryDef
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        WriteOnly Property GeometryType As esriGeometryType
        WriteOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit

        Public Property GeometryType As esriGeometryType Implements IGeometryDefEdit.GeometryType
        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference, IGeometryDefEdit.SpatialReference

    End Class

    Public Interface IQueryFilter
        Property WhereClause As String
    End Interface

    Public Interface IQueryFilterDefinition
        Property PostfixClause As String
    End Interface

    Public Class QueryFilterClass
        Implements IQueryFilter, IQueryFilterDefinition

        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
        Public Property PostfixClause As String = "" Implements IQueryFilterDefinition.PostfixClause

    End Class

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    Public Class SpatialFilterClass
        Inherits QueryFilterClass
        Implements ISpatialFilter

        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel

    End Class

End Namespace
