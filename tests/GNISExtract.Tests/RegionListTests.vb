Imports System.Reflection
Imports NUnit.Framework

' Behind the licence: the region list as StartGnisExtractFormLoad fills it after CheckOutLicense.
Public Class RegionListTests

    ''' <summary>
    ''' Reaches private instance methods by name; an exception raised inside the invoked method
    ''' reaches the test wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Sub CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args As Object())
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    <Test>
    Public Sub RegionListIsFilledInHucOrderAndSelected()
        ' The default form instance from My.Forms is shared across tests, so its list box is
        ' cleared first to keep earlier items out of the comparison.
        Dim form As frmGNISExtract = Global.GNISExtract.My.MyProject.Forms.frmGNISExtract
        form.lstboxRegionIds.Items.Clear()
        Dim data As New GNISExtractData()
        data.GetFeatureClasses()

        ' Run after GetFeatureClasses, matching the order this test sets up.
        CallPrivate(data, "PopulateRegionIdListBox")
        ' Expects three entries, each a two-digit code, then " - ", then a name, in ascending code
        ' order.
        Assert.That(form.lstboxRegionIds.Items, [Is].EqualTo({"01 - New England", "02 - Mid Atlantic", "05 - Ohio"}))

        ' Both click handlers take the form as sender and EventArgs.Empty, so all three entries
        ' are selected and then none.
        CallPrivate(form, "btnSelectAll_Click", form, EventArgs.Empty)
        Assert.That(form.lstboxRegionIds.SelectedItems.Count, [Is].EqualTo(3))
        CallPrivate(form, "btnUnSelectAll_Click", form, EventArgs.Empty)
        Assert.That(form.lstboxRegionIds.SelectedItems.Count, [Is].EqualTo(0))
    End Sub

End Class
