' Stand-in for ESRI ArcObjects (ArcGIS Engine), namespace esriSystem: the licence manager and the
' property set. There is no licence server here, so every product is refused, whatever the
' setting, key or date.
Namespace ESRI.ArcGIS.esriSystem

    Public Enum esriLicenseStatus
        esriLicenseAvailable
        esriLicenseNotLicensed
    End Enum

    Public Enum esriLicenseProductCode
        esriLicenseProductCodeStandard
        esriLicenseProductCodeAdvanced
    End Enum

    Public Interface IAoInitialize
        Function IsProductCodeAvailable(ByVal productCode As esriLicenseProductCode) As esriLicenseStatus
        Function Initialize(ByVal productCode As esriLicenseProductCode) As esriLicenseStatus
        Sub Shutdown()
    End Interface

    Public Class AoInitializeClass
        Implements IAoInitialize

        Public Function IsProductCodeAvailable(ByVal productCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.IsProductCodeAvailable
            Return esriLicenseStatus.esriLicenseNotLicensed
        End Function

        Public Function Initialize(ByVal productCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.Initialize
            Return IsProductCodeAvailable(productCode)
        End Function

        ' Nothing was checked out, so nothing is released.
        Public Sub Shutdown() Implements IAoInitialize.Shutdown
        End Sub

    End Class

    Public Interface IPropertySet
        Sub SetProperty(ByVal name As String, ByVal value As Object)
    End Interface

    Public Class PropertySetClass
        Implements IPropertySet

        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(ByVal name As String, ByVal value As Object) Implements IPropertySet.SetProperty
            Properties(name) = value
        End Sub

    End Class

End Namespace
