Imports NUnit.Framework

Public Class LicenceTests

    <Test>
    Public Sub FormLoadStopsWithoutLicence()
        ' NUnit's Assert.Throws(Of Exception) passes only when the exact type Exception is thrown,
        ' not a subclass, so form load must raise a plain Exception.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Call New GNISExtractData().StartGnisExtractFormLoad())
        Assert.That(ex.Message, [Is].EqualTo("CheckOutLicense: No ESRI License Available"))
    End Sub

End Class
