Option Explicit On
Option Strict On

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.IO
Imports ESRI.ArcGIS.DataSourcesFile

''' <summary>
''' Holds the SDE feature classes opened at startup and writes each region's hydro points and lines
''' to shapefiles. GetFeatureClasses must succeed before any extract call.
''' </summary>
Public Class GNISExtractData

    'License Check variables
    Private m_aoInitialize As IAoInitialize
    Private m_currentSubFuncName As String
    Private m_regionFClass As IFeatureClass

    'Hydro Pt/Line FClasses
    Private m_hydroLineFClass As IFeatureClass
    Private m_hydroPointFClass As IFeatureClass

    'ProgressBar Form
    Public Shared frmProgress As New frmProgressBar
    ''' <summary>
    ''' Entries accumulate across exports. Nothing in this class clears the list.
    ''' </summary>
    Public noFeatureList As New List(Of String)

    'HUC Region DB Constants
    Const REGION_HOST As String = "gisdb.example"
    Const REGION_PORT As String = "5151"
    Const REGION_USER As String = "region_reader"
    Const REGION_PASS As String = "<REGION_DB_PASSWORD>"

    'Webgen DB Constants
    Const GNIS_DB_HOST As String = "gisdb.example"
    Const GNIS_DB_PORT As String = "5151"
    Const GNIS_DB_USER As String = "gnis_reader"
    Const GNIS_DB_PASS As String = "<GNIS_DB_PASSWORD>"
    Const GNIS_DB_SCHEMA_OWNER As String = "WEBGEN"

    'Output Location Constant
    Public Const DEFAULT_OUTPUT_LOC As String = "c:\data\gnisdata"

    'Name of Region Layer
    Const REGION_LAYER_NAME As String = "WEBGEN.Region"

    'SDE FeatClass Constants
    Public Const HYDRO_POINT_LAYER_NAME As String = "HYDRO_POINT_SDE"
    Public Const HYDRO_LINE_LAYER_NAME As String = "HYDRO_LINE_SDE"

    ''' <summary>
    ''' This deletes the region's earlier output first, then writes new files. Any error is rethrown
    ''' with the name of the last routine that set m_currentSubFuncName.
    ''' </summary>
    Public Sub GnisExtractData(ByVal listboxSel As String, ByVal regionID As String)

        'Export Selected Region Hydro Data
        '
        'Inputs
        '   ListBox Selection from Main Form (ie Region Id and Name)
        '
        'Outputs
        '   Exports GNIS Data to ShapeFiles for Use in GNIS Applications

        Try

            'DeleteExistingOuptut
            DeleteExistingOuptut(regionID)

            'Export Out the Hydro Data
            ExtractHydroData(listboxSel, regionID)

        Catch ex As Exception

            ' Re-throw error to Calling Routine
            Throw New Exception(m_currentSubFuncName & ": " & ex.Message)

        Finally
            ' The progress form is hidden whether the export succeeded or failed. DoEvents lets
            ' the hide take effect before control returns.
            frmProgress.Hide()
            System.Windows.Forms.Application.DoEvents()

        End Try

    End Sub

    ''' <summary>
    ''' Points are processed first, then lines. Each layer gets one shapefile and its own boundary
    ''' filter in that layer's spatial reference.
    ''' </summary>
    Public Sub ExtractHydroData(ByVal listboxSel As String, ByVal regionId As String)

        'Extracts Point and Line Data
        ' Clips the Hydro Data to the selected region.
        '
        Dim count As Long
        m_currentSubFuncName = "ExportHydroData"
        Try

            'Create Hydro Point and Line Feature List
            Dim featCol As New List(Of String)
            featCol.Add(HYDRO_POINT_LAYER_NAME)
            featCol.Add(HYDRO_LINE_LAYER_NAME)

            'Loop through the Hydro Feature Classes
            For Each layerName In featCol

                'Initialize Objects
                Dim outPutFClass As IFeatureClass
                Dim outCursor As IFeatureCursor = Nothing
                Dim outFields As IFields = Nothing
                Dim spatialFilter As ISpatialFilter
                Dim outputFeatBuff As IFeatureBuffer
                Dim featCursor As IFeatureCursor

                'Build Name for Progress Window
                Dim aliasName As String
                Dim featLength As Integer
                Dim featSteps As Integer

                Dim feature As IFeature
                'Define Spatial Filter
                spatialFilter = BuildSpatialFilter(regionId, layerName)

                ' Reset after BuildSpatialFilter changed it, so the error prefix names this
                ' routine.
                m_currentSubFuncName = "ExportHydroData"

                'Process Hydro Point
                If layerName = HYDRO_POINT_LAYER_NAME Then
                    featLength = m_hydroPointFClass.FeatureCount(spatialFilter)
                    featCursor = m_hydroPointFClass.Search(spatialFilter, False)
                    aliasName = "Point"

                    'Process Hydro Line
                Else
                    featLength = m_hydroLineFClass.FeatureCount(spatialFilter)
                    featCursor = m_hydroLineFClass.Search(spatialFilter, False)
                    aliasName = "Line"
                End If

                ' A layer with no features in the region creates no shapefile. It is recorded as
                ' "selection (Point)" or "selection (Line)" instead, and its search cursor is
                ' released.
                If featLength = 0 Then
                    noFeatureList.Add(listboxSel & " (" & aliasName & ")")
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(featCursor)
                Else
                    outPutFClass = CreateOutputFeatClass(layerName, regionId, outFields)
                    ' Passing True asks for a buffered insert cursor, so rows reach the shapefile
                    ' on Flush. That is why the loop flushes every 10000 features and once more
                    ' after the last one.
                    outCursor = outPutFClass.Insert(True)

                    ' Reset after CreateOutputFeatClass changed it, so an error in this loop is
                    ' reported under this routine's name.
                    m_currentSubFuncName = "ExportHydroData"
                    feature = featCursor.NextFeature
                    ' The bar is reset for each layer so the line layer starts from an empty bar.
                    frmProgress.progBar.Maximum = 100
                    frmProgress.progBar.Minimum = 0
                    frmProgress.progBar.Step = 10
                    frmProgress.progBar.Value = 0

                    'Show the Progress Bar for Greater Than 10 Records
                    If featLength > 10 Then
                        ' featLength is above 10 here, so featSteps is at least 1. For 250
                        ' features featSteps is 25, giving ten steps of 10 that fill the bar to
                        ' 100. For 15 features featSteps is 1, and PerformStep stops at Maximum.
                        featSteps = featLength \ 10
                        frmProgress.lblRegionName.Text = listboxSel & " (" & aliasName & ")"
                        frmProgress.Show()
                        System.Windows.Forms.Application.DoEvents()

                    End If

                    'Loop Through all the features in each layer
                    Do Until feature Is Nothing

                        count += 1
                        outputFeatBuff = outPutFClass.CreateFeatureBuffer

                        'Set the output geometry
                        outputFeatBuff.Shape = feature.Shape

                        'Add All Attributes in fromFeature to outputFeatBuffer Object
                        AddAttributes(outFields, feature, outputFeatBuff)

                        'Write the features from the buffer to the shapefile.
                        m_currentSubFuncName = "ExportHydroData"
                        ' An insert that throws ends the export, and the error is reported.
                        outCursor.InsertFeature(outputFeatBuff)

                        feature = featCursor.NextFeature

                        'Update the Progress Bar if Greater than 10
                        If featLength > 10 AndAlso count Mod featSteps = 0 Then
                            If count <> 0 Then
                                frmProgress.progBar.PerformStep()
                            End If
                        End If

                        'Flush the Insert Cursor
                        If count Mod 10000 = 0 Then
                            outCursor.Flush()
                            System.Windows.Forms.Application.DoEvents()
                        End If

                    Loop

                    'Flush the Insert Cursor
                    outCursor.Flush()
                    ' count spans both passes of the For Each, so it is reset here. This makes the
                    ' line layer's progress and flush counts start at zero.
                    count = 0

                    'Release the Cursors
                    If Not outCursor Is Nothing Then
                        ' Both cursors are released here so database and shapefile resources are
                        ' freed before the next layer starts.
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(outCursor)
                    End If

                    If Not featCursor Is Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(featCursor)
                    End If
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Shapefile (dBASE) field names hold at most 10 characters, so the output class stores
    ''' FEATURE_NAME as FEATURE_NA, FEATURE_CLASS as FEATURE_CL, STATE_ALPHA as STATE_ALPH and so
    ''' on. The loop walks the full source names in outFields, while each write looks up the
    ''' shortened name in the buffer. A DBNull source value leaves the buffer field at its default.
    ''' </summary>
    Private Sub AddAttributes(ByVal outFields As IFields, _
                         ByVal srcFeature As IFeature, _
                         ByVal featureBuffer As IFeatureBuffer)

        'Maps the Source Features Attributes to the Output Fields for all
        '  Applicable Columns
        '
        'Inputs
        '   outFields = Output Feature Class IFields Interface
        '   srcFeature   = Source IFeature Interface
        '   featureBuffer = Output Buffer IFeatureBuffer Interface
        '
        'Outputs
        '   TO IFeatureBuffer interface Populated with Source Feature Attributes

        m_currentSubFuncName = "AddAttributes"

        'Loop Through Each Field in the Output Feature Class
        For intFIndex As Integer = 0 To outFields.FieldCount - 1

            'Get the Target Field Name (Case Insensitive)
            Dim targFieldName As String = outFields.Field(intFIndex).Name

            'Skip the OID and Shape Fields
            If UCase(targFieldName) <> "OID" And UCase(targFieldName) <> "SHAPE" Then

                If UCase(targFieldName) = "FEATURE_ID" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("FEATURE_ID")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("FEATURE_ID")) = srcFeature.Value(srcFeature.Fields.FindField("FEATURE_ID"))
                    End If

                ElseIf UCase(targFieldName) = "FEATURE_NAME" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("FEATURE_NAME")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("FEATURE_NA")) = srcFeature.Value(srcFeature.Fields.FindField("FEATURE_NAME"))
                    End If

                ElseIf UCase(targFieldName) = "FEATURE_CLASS" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("FEATURE_CLASS")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("FEATURE_CL")) = srcFeature.Value(srcFeature.Fields.FindField("FEATURE_CLASS"))
                    End If

                ElseIf UCase(targFieldName) = "LATITUDE" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("LATITUDE")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("LATITUDE")) = srcFeature.Value(srcFeature.Fields.FindField("LATITUDE"))
                    End If

                ElseIf UCase(targFieldName) = "LONGITUDE" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("LONGITUDE")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("LONGITUDE")) = srcFeature.Value(srcFeature.Fields.FindField("LONGITUDE"))
                    End If

                ElseIf UCase(targFieldName) = "MOUTH_LAT" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("MOUTH_LAT")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("MOUTH_LAT")) = srcFeature.Value(srcFeature.Fields.FindField("MOUTH_LAT"))
                    End If

                ElseIf UCase(targFieldName) = "MOUTH_LONG" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("MOUTH_LONG")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("MOUTH_LONG")) = srcFeature.Value(srcFeature.Fields.FindField("MOUTH_LONG"))
                    End If

                ElseIf UCase(targFieldName) = "SOURCE_LAT" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("SOURCE_LAT")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("SOURCE_LAT")) = srcFeature.Value(srcFeature.Fields.FindField("SOURCE_LAT"))
                    End If

                ElseIf UCase(targFieldName) = "SOURCE_LONG" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("SOURCE_LONG")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("SOURCE_LON")) = srcFeature.Value(srcFeature.Fields.FindField("SOURCE_LONG"))
                    End If

                    'Update Sequence Values
                ElseIf UCase(targFieldName) = "SEQUENCE" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("SEQUENCE")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("SEQUENCE")) = srcFeature.Value(srcFeature.Fields.FindField("SEQUENCE"))
                    End If

                    'Update State Alpha Values
                ElseIf UCase(targFieldName) = "STATE_ALPHA" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("STATE_ALPHA")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("STATE_ALPH")) = srcFeature.Value(srcFeature.Fields.FindField("STATE_ALPHA"))
                    End If

                    'Update County Name Values
                ElseIf UCase(targFieldName) = "COUNTY_NAME" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("COUNTY_NAME")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("COUNTY_NAM")) = srcFeature.Value(srcFeature.Fields.FindField("COUNTY_NAME"))
                    End If

                    'Update NHD_FEATURE_TYPES Values
                ElseIf UCase(targFieldName) = "NHD_FEATURE_TYPES" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("NHD_FEATURE_TYPES")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("NHD_FEATUR")) = srcFeature.Value(srcFeature.Fields.FindField("NHD_FEATURE_TYPES"))
                    End If

                    'Update Build Date Values
                ElseIf UCase(targFieldName) = "BUILD_DATE" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("BUILD_DATE")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("BUILD_DATE")) = srcFeature.Value(srcFeature.Fields.FindField("BUILD_DATE"))
                    End If

                    'Update Line_Len Values
                ElseIf UCase(targFieldName) = "LINE.LEN" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("LINE.LEN")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("LINE_LEN")) = srcFeature.Value(srcFeature.Fields.FindField("LINE.LEN"))
                    End If

                    'Update Shape_Len Values
                ElseIf UCase(targFieldName) = "SHAPE_LEN" Then
                    If srcFeature.Value(srcFeature.Fields.FindField("SHAPE.LEN")) IsNot DBNull.Value Then
                        featureBuffer.Value(featureBuffer.Fields.FindField("SHAPE_LEN")) = srcFeature.Value(srcFeature.Fields.FindField("SHAPE.LEN"))
                    End If
                End If
            End If
        Next

    End Sub

    Private Function CreateOutputFeatClass(ByVal layerName As String, _
                                            ByVal regionId As String, _
                                            ByRef outFields As IFields) As IFeatureClass

        'Attempts to Create the output shapefile
        Dim outFClass As IFeatureClass

        'Local Variables
        Dim fClassname As String
        m_currentSubFuncName = "CreateOutputFeatClass"

        'Create Output Feature Class Name for Point and Line Output
        If layerName = HYDRO_POINT_LAYER_NAME Then
            ' The output name embeds the region id. For example, region 05 gives GNISR05pt and
            ' GNISR05line.
            fClassname = "GNISR" & regionId & "pt"
        Else
            fClassname = "GNISR" & regionId & "line"
        End If

        ' The same IFields is handed back through outFields, so AddAttributes iterates exactly the
        ' fields the shapefile was created from. m_currentSubFuncName is set again because
        ' AddFields overwrote it.
        outFields = AddFields(layerName)
        m_currentSubFuncName = "CreateOutputFeatClass"

        Try
            'Output location is taken from tbxOutputLoc on the form
            Dim outLocation As String = frmGNISExtract.tbxOutputLoc.Text & "\"

            'Open the Output Workspace
            Dim outputWorkspaceFact As IWorkspaceFactory = New ShapefileWorkspaceFactoryClass
            Dim outWSpace As IFeatureWorkspace = DirectCast(outputWorkspaceFact.OpenFromFile(outLocation, 0), IFeatureWorkspace)

            'Create Output FeatureClass
            outFClass = outWSpace.CreateFeatureClass(fClassname, outFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")

            Return outFClass

        Catch ex As Exception
            ' This message is also what the user sees when a shapefile of the same name is already
            ' in the folder. DeleteExistingOuptut runs first to remove such files.
            Throw New Exception("Unable to Create Output Shapefiles - Check that Output Directory Exists and is Empty - " & ex.Message)
        End Try
    End Function

    Public Sub DeleteExistingOuptut(ByVal regionID As String)

        'Deletes any Previous Output Files for the Region
        m_currentSubFuncName = "DeleteExistingOuptut"

        'Initialize Variables
        Dim regionDirectory As String
        Dim fileName As String
        Dim outputFiles As String()

        'Get Region Directories
        regionDirectory = frmGNISExtract.tbxOutputLoc.Text
        ' GetFiles throws if the folder typed on the form does not exist, so the export fails
        ' before any extraction starts.
        outputFiles = Directory.GetFiles(regionDirectory)

        'Loop through the Files
        For Each fileName In outputFiles
            ' Every file in the top level of the output folder named GNISR<id>pt or GNISR<id>line
            ' before its first dot is deleted. This covers each sidecar file (.shp, .dbf, .shx and
            ' others) of the region's two shapefiles.
            Dim baseName As String = Path.GetFileName(fileName).Split("."c)(0)
            If baseName = "GNISR" & regionID & "pt" Or baseName = "GNISR" & regionID & "line" Then
                'If the file region id matches the selected region then delete
                System.IO.File.Delete(fileName)
            End If
        Next fileName

    End Sub
    ''' <summary>
    ''' This must run before any export. ExtractHydroData, BuildSpatialFilter and AddFields read
    ''' these feature classes without checking for Nothing.
    ''' </summary>
    Public Sub GetFeatureClasses()

        'Gets the Feature Classes
        GetRegionFeatClass()
        GetHydroFeatClass()

    End Sub

    Private Sub GetRegionFeatClass()

        'Gets the Region Feature Class
        m_currentSubFuncName = "GetRegionFeatClass"

        Try
            'Define a Connection to the DB
            Dim oraclePropSet As IPropertySet = New PropertySetClass
            With oraclePropSet
                .SetProperty("Server", REGION_HOST)
                .SetProperty("Instance", REGION_PORT)
                .SetProperty("user", REGION_USER)
                .SetProperty("password", REGION_PASS)
                ' Both connections read the DEFAULT version of the geodatabase.
                .SetProperty("version", "sde.DEFAULT")
            End With

            'Open FeatureWorkspace
            Dim sWorkspaceFactory As IWorkspaceFactory = New SdeWorkspaceFactoryClass
            Dim sFeaWorkspace As IFeatureWorkspace = DirectCast(sWorkspaceFactory.Open(oraclePropSet, 0), IFeatureWorkspace)

            'Open Region Layers
            m_regionFClass = sFeaWorkspace.OpenFeatureClass(REGION_LAYER_NAME)

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try
    End Sub

    Private Sub GetHydroFeatClass()

        'Gets the Hydro Point and Line Feature Classes
        m_currentSubFuncName = "GetHydroFeatClass"

        Try
            'Define a Connection to the DB
            Dim oraclePropSet As IPropertySet = New PropertySetClass

            With oraclePropSet
                .SetProperty("Server", GNIS_DB_HOST)
                .SetProperty("Instance", GNIS_DB_PORT)
                .SetProperty("user", GNIS_DB_USER)
                .SetProperty("password", GNIS_DB_PASS)
                .SetProperty("version", "sde.DEFAULT")
            End With

            'Open FeatureWorkspace
            Dim sWorkspaceFactory As IWorkspaceFactory = New SdeWorkspaceFactoryClass
            Dim sFeaWorkspace As IFeatureWorkspace = DirectCast(sWorkspaceFactory.Open(oraclePropSet, 0), IFeatureWorkspace)

            'Open Webgen Hydro Layers
            m_hydroLineFClass = sFeaWorkspace.OpenFeatureClass(GNIS_DB_SCHEMA_OWNER & "." & HYDRO_LINE_LAYER_NAME)
            m_hydroPointFClass = sFeaWorkspace.OpenFeatureClass(GNIS_DB_SCHEMA_OWNER & "." & HYDRO_POINT_LAYER_NAME)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    Private Function BuildSpatialFilter(ByVal id As String, ByVal layerName As String) As ISpatialFilter

        'Builds a Spatial Filter Based on the Selected Region
        Dim regionFCursor As IFeatureCursor
        Dim regionFeature As IFeature
        Dim queryFilter As IQueryFilter
        Dim spatialFilter As ISpatialFilter

        'Get the Selected Region Boundary
        m_currentSubFuncName = "BuildSpatialFilter"

        'Define the Where Clause
        queryFilter = New QueryFilterClass

        'Select the Current Region Based on the Selected Index
        queryFilter.WhereClause = "HUC_2 = '" & Replace(id, "'", "''") & "'"
        regionFCursor = m_regionFClass.Search(queryFilter, False)

        'Get the Region Feature
        regionFeature = regionFCursor.NextFeature

        'Build a Spatial Filter on the Selected Region
        spatialFilter = New SpatialFilterClass

        'Project the Region Boundary to the Hydro Layer SpatialReference
        Dim outSR As ISpatialReference

        ' This is the same spatial reference AddFields gives the output shape field.
        If layerName = HYDRO_POINT_LAYER_NAME Then
            outSR = m_hydroPointFClass.Fields.Field(m_hydroPointFClass.Fields.FindField(m_hydroPointFClass.ShapeFieldName)).GeometryDef.SpatialReference
        Else
            outSR = m_hydroLineFClass.Fields.Field(m_hydroLineFClass.Fields.FindField(m_hydroLineFClass.ShapeFieldName)).GeometryDef.SpatialReference
        End If

        ' Assigning SpatialReference only labels the boundary with the hydro layer's reference. It
        ' does not call Project, so the region coordinates are taken as already being in that
        ' system.
        regionFeature.Shape.SpatialReference = outSR

        With spatialFilter
            .Geometry = regionFeature.Shape
            .GeometryField = "Shape"
            ' Intersects selects whole features that touch the boundary. The shape is copied
            ' unchanged at insert, so a line crossing the region edge is written in full.
            .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
        End With

        Return spatialFilter

    End Function

    Private Function AddFields(ByVal layerName As String) As IFields

        'Builds the Output Fields from the Source Hydro Layer
        '
        'Inputs
        '   layerName = Name of the Source Hydro Layer
        '
        'Outputs
        '   IFields Interface for the Output Feature Class

        m_currentSubFuncName = "AddFields"
        'Initialize local objects and variables
        Dim spatialRef As ISpatialReference
        Dim geometryDef As IGeometryDef
        Dim geometryDefEdit As IGeometryDefEdit
        Dim fieldN As IField
        Dim fieldNEdit As IFieldEdit
        Dim outFields As IFields
        Dim outFieldsEdit As IFieldsEdit
        Dim srcFields As IFields

        'Use the Defined Input Feature Class for Geometry
        If layerName = HYDRO_POINT_LAYER_NAME Then
            srcFields = m_hydroPointFClass.Fields
            spatialRef = m_hydroPointFClass.Fields.Field(m_hydroPointFClass.Fields.FindField(m_hydroPointFClass.ShapeFieldName)).GeometryDef.SpatialReference
        Else
            srcFields = m_hydroLineFClass.Fields
            spatialRef = m_hydroLineFClass.Fields.Field(m_hydroLineFClass.Fields.FindField(m_hydroLineFClass.ShapeFieldName)).GeometryDef.SpatialReference
        End If

        'These arrays are used to create new fields.
        outFields = New ESRI.ArcGIS.Geodatabase.Fields
        outFieldsEdit = DirectCast(outFields, IFieldsEdit)

        '*****ADD IN THE SHAPE FIELD*****
        'Create the shape field, its geometry definition, and spatial reference.
        'The GeometryDef is created as a unit.
        fieldN = New Field
        fieldNEdit = DirectCast(fieldN, IFieldEdit)
        fieldNEdit.Name = "Shape"
        fieldNEdit.Type = esriFieldType.esriFieldTypeGeometry
        geometryDef = New GeometryDef
        geometryDefEdit = DirectCast(geometryDef, IGeometryDefEdit)
        With geometryDefEdit
            If layerName = HYDRO_POINT_LAYER_NAME Then
                .GeometryType = esriGeometryType.esriGeometryPoint
            Else
                .GeometryType = esriGeometryType.esriGeometryPolyline
            End If
            .SpatialReference = spatialRef

        End With
        fieldNEdit.GeometryDef = geometryDef
        outFieldsEdit.AddField(fieldN)

        'Add in the rest of the fields from the source layer,
        'skipping the Geometry and OID Fields
        For i As Integer = 0 To srcFields.FieldCount - 1
            fieldN = srcFields.Field(i)

            ' OID is skipped because the shapefile supplies its own object id. Geometry is skipped
            ' because the Shape field above already defines it.
            If fieldN.Type <> esriFieldType.esriFieldTypeGeometry And fieldN.Type <> esriFieldType.esriFieldTypeOID Then

                ' A SHAPE.LEN field is replaced by a plain Double named SHAPE_LEN, since a dot
                ' cannot appear in a shapefile field name. AddAttributes fills it from SHAPE.LEN
                ' on the source.
                If fieldN.AliasName = "SHAPE.LEN" Then
                    fieldN = New Field
                    fieldNEdit = DirectCast(fieldN, IFieldEdit)
                    fieldNEdit.Name = "SHAPE_LEN"
                    fieldNEdit.Type = esriFieldType.esriFieldTypeDouble
                    outFieldsEdit.AddField(fieldN)

                Else
                    outFieldsEdit.AddField(fieldN)
                End If
            End If

        Next i

        Return outFields

    End Function

    Public Sub ShutdownEsriLicense()

        'Release the ESRI license.
        m_aoInitialize.Shutdown()

    End Sub

    Private Function AddHydroLIneFields() As IFields

        Dim field As IField
        Dim fieldEdit As IFieldEdit
        Dim spatialRef As ISpatialReference
        Dim fields As IFields
        Dim fieldsEdit As IFieldsEdit
        Dim geometryDef As IGeometryDef
        Dim geometryDefEdit As IGeometryDefEdit

        spatialRef = m_hydroLineFClass.Fields.Field(m_hydroLineFClass.Fields.FindField(m_hydroLineFClass.ShapeFieldName)).GeometryDef.SpatialReference

        'These arrays are used to create new fields.
        fields = New ESRI.ArcGIS.Geodatabase.Fields
        fieldsEdit = DirectCast(fields, IFieldsEdit)

        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        With fieldEdit
            .IsNullable = False
            .Name = "OID"
            .Type = esriFieldType.esriFieldTypeOID
        End With
        fieldsEdit.AddField(field)

        '*****ADD IN THE SHAPE FIELD*****
        'Create the shape field, its geometry definition, and spatial reference.
        'The GeometryDef is created as a unit.
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "Shape"
        fieldEdit.Type = esriFieldType.esriFieldTypeGeometry
        geometryDef = New GeometryDef
        geometryDefEdit = DirectCast(geometryDef, IGeometryDefEdit)
        With geometryDefEdit
            .GeometryType = esriGeometryType.esriGeometryLine
            .SpatialReference = spatialRef
        End With
        fieldEdit.GeometryDef = geometryDef
        fieldsEdit.AddField(field)

        'Full Dataset
        'Add the Applicable Hydro Line Fields

        'Add in the FEATURE_ID Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "FEATURE_ID"
        fieldEdit.Type = esriFieldType.esriFieldTypeInteger
        fieldsEdit.AddField(field)

        'Add in the FEATURE_NAME Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "FEATURE_NAME"
        fieldEdit.Type = esriFieldType.esriFieldTypeString
        fieldEdit.Length = 100
        fieldsEdit.AddField(field)

        'Add in the FEATURE_CLASS Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "FEATURE_CLASS"
        fieldEdit.Type = esriFieldType.esriFieldTypeString
        fieldEdit.Length = 25
        fieldsEdit.AddField(field)

        'Add in the LATITUDE Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "LATITUDE"
        fieldEdit.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(field)

        'Add in the LONGITUDE Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "LONGITUDE"
        fieldEdit.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(field)

        'Add in the SEQUENCE Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "SEQUENCE"
        fieldEdit.Type = esriFieldType.esriFieldTypeSmallInteger
        fieldsEdit.AddField(field)

        'Add in the SDEID Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "SDEID"
        fieldEdit.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(field)

        'Add in the STATE_ALPHA Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "STATE_ALPHA"
        fieldEdit.Type = esriFieldType.esriFieldTypeString
        fieldEdit.Length = 2
        fieldsEdit.AddField(field)

        'Add in the COUNTY_NAME Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "COUNTY_NAME"
        fieldEdit.Type = esriFieldType.esriFieldTypeString
        fieldEdit.Length = 50
        fieldsEdit.AddField(field)

        'Add in the LINE_LEN Field
        field = New Field
        fieldEdit = DirectCast(field, IFieldEdit)
        fieldEdit.Name = "LINE_LEN"
        fieldEdit.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(field)

        Return fields

    End Function

    ''' <summary>
    ''' The license check comes first because ArcObjects workspaces cannot be opened without an
    ''' initialized product.
    ''' </summary>
    Public Sub StartGnisExtractFormLoad()

        'Initialization Routine for GNIS Form
        Try

            'Get an Esri License
            Dim esriLicense As esriLicenseStatus = CheckOutLicense()

            'Exit if no license is available.
            If esriLicense <> esriLicenseStatus.esriLicenseAvailable Then
                Throw New Exception("No ESRI License Available")
            End If

            'Get Each of the Input Layers
            GetFeatureClasses()

            'Build The Region ID Listbox
            PopulateRegionIdListBox()

        Catch ex As Exception
            Throw New Exception(m_currentSubFuncName & ": " & ex.Message)
        Finally
            m_aoInitialize.Shutdown()
        End Try

    End Sub

    Public Function CheckOutLicense() As esriLicenseStatus

        'Initialize and check out the appropriate license.
        m_currentSubFuncName = "CheckOutLicense"

        'Set AoInitialize object
        m_aoInitialize = New AoInitializeClass

        'Check for standard license first...
        Dim currentStatus As esriLicenseStatus
        ' Standard is preferred, and Advanced is tried only if Standard is unavailable. The
        ' returned status comes from the last check, so it reads available only when one product
        ' was initialized.
        currentStatus = m_aoInitialize.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeStandard)
        If currentStatus = esriLicenseStatus.esriLicenseAvailable Then

            m_aoInitialize.Initialize(esriLicenseProductCode.esriLicenseProductCodeStandard)
        Else

            'Check for advanced license second...
            currentStatus = m_aoInitialize.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeAdvanced)
            If currentStatus = esriLicenseStatus.esriLicenseAvailable Then
                m_aoInitialize.Initialize(esriLicenseProductCode.esriLicenseProductCodeAdvanced)
            End If
        End If

        Return currentStatus

    End Function

    Private Sub PopulateRegionIdListBox()

        'Populates the Region List box with HUC_2 Records
        Dim regionFCursor As IFeatureCursor
        Dim regionFeature As IFeature

        Dim queryFilter As IQueryFilter
        m_currentSubFuncName = "PopulateRegionIdListBox"

        'Search for all the Regions Ordered by ID
        queryFilter = New QueryFilterClass
        Dim queryFilterDef As IQueryFilterDefinition = DirectCast(queryFilter, IQueryFilterDefinition)
        ' Rows are ordered by the text value of HUC_2.
        queryFilterDef.PostfixClause = "ORDER BY HUC_2"

        'Place each Region Name and ID into the Listbox
        regionFCursor = m_regionFClass.Search(queryFilter, False)
        regionFeature = regionFCursor.NextFeature
        Do Until regionFeature Is Nothing
            ' CType on a DBNull value throws, so a region with a null id or name stops the list
            ' from filling.
            Dim stateRegionId As String = CType(regionFeature.Value(regionFeature.Fields.FindField("HUC_2")), String)
            Dim stateRegionName As String = CType(regionFeature.Value(regionFeature.Fields.FindField("HU_2_NAME")), String)
            frmGNISExtract.lstboxRegionIds.Items.Add(stateRegionId + " - " + stateRegionName)
            regionFeature = regionFCursor.NextFeature
        Loop
        ' Releasing the cursor frees its database resources without waiting for garbage
        ' collection.
        If Not regionFCursor Is Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(regionFCursor)

    End Sub

End Class
