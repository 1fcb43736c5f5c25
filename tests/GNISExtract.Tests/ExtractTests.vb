Imports System.IO
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri
Imports NUnit.Framework

' Behind the licence: GnisExtractData as StartExtractData calls it for each selected region, into a
' new folder.
Public Class ExtractTests

    Private m_folder As String
    Private m_data As GNISExtractData

    <SetUp>
    Public Sub SetUp()
        ' The tests use a fixed folder under the temp directory, emptied and made again before
        ' each test, so only files written by that test are read back.
        m_folder = Path.Combine(Path.GetTempPath(), "gnisextract-tests")
        If Directory.Exists(m_folder) Then Directory.Delete(m_folder, True)
        Directory.CreateDirectory(m_folder)
        ' The output folder is handed over through the text box on the form's default instance
        ' before the extract object is made.
        Global.GNISExtract.My.MyProject.Forms.frmGNISExtract.tbxOutputLoc.Text = m_folder
        m_data = New GNISExtractData()
        m_data.GetFeatureClasses()
    End Sub

    Private Function Read(ByVal name As String) As Feature()
        Return Shapefile.ReadAllFeatures(Path.Combine(m_folder, name & ".shp"))
    End Function

    Private Shared Function Ids(ByVal features As Feature()) As Integer()
        ' Attribute names are the .dbf names, cut to 10 characters by the shapefile stub, which is
        ' why the tests ask for FEATURE_NA or NHD_FEATUR.
        Return features.Select(Function(f) CInt(f.Attributes("FEATURE_ID"))).ToArray()
    End Function

    <Test>
    Public Sub RegionPointsAndLinesAreWrittenAndReplaced()
        ' Another file whose name holds the region id stays.
        Dim survey As String = Path.Combine(m_folder, "survey2005.txt")
        File.WriteAllText(survey, "")
        m_data.GnisExtractData("05 - Ohio", "05")

        Dim points As Feature() = Read("GNISR05pt")
        ' Enumerable.Range(1001, 12) gives the ids 1001 to 1012, and EquivalentTo ignores the
        ' order in which the rows were written.
        Assert.That(Ids(points), [Is].EquivalentTo(Enumerable.Range(1001, 12)))
        Dim spring As Feature = points.Single(Function(f) CInt(f.Attributes("FEATURE_ID")) = 1003)
        Assert.That(spring.Attributes("FEATURE_NA"), [Is].EqualTo("Maple Spring 3"))
        Assert.That(spring.Attributes("FEATURE_CL"), [Is].EqualTo("Spring"))
        Assert.That(spring.Attributes("STATE_ALPH"), [Is].EqualTo("OH"))
        Assert.That(spring.Attributes("NHD_FEATUR"), [Is].EqualTo("SpringSeep"))
        Assert.That(spring.Attributes("LONGITUDE"), [Is].EqualTo(-86.5))
        Assert.That(spring.Attributes("BUILD_DATE"), [Is].EqualTo(New DateTime(2026, 1, 15)))
        Assert.That(File.Exists(Path.Combine(m_folder, "GNISR05pt.prj")))

        ' The line that crosses into region 02 is written whole.
        Dim lines As Feature() = Read("GNISR05line")
        Assert.That(Ids(lines), [Is].EquivalentTo({2001, 2002, 2003}))
        Dim border As Feature = lines.Single(Function(f) CInt(f.Attributes("FEATURE_ID")) = 2003)
        Assert.That(border.Geometry.Length, [Is].EqualTo(2.0))
        Assert.That(border.Attributes("SHAPE_LEN"), [Is].EqualTo(2.0))
        Assert.That(border.Attributes("LINE_LEN"), [Is].EqualTo(2.0))
        Assert.That(border.Attributes("SOURCE_LON"), [Is].EqualTo(-81.0))
        Assert.That(border.Attributes("SEQUENCE"), [Is].EqualTo(2))
        Assert.That(m_data.noFeatureList, [Is].Empty)

        ' A second run into the same folder must replace the files: the counts stay 12 and 3
        ' rather than doubling, and the unrelated survey file survives.
        m_data.GnisExtractData("05 - Ohio", "05")
        Assert.That(Read("GNISR05pt").Length, [Is].EqualTo(12))
        Assert.That(Read("GNISR05line").Length, [Is].EqualTo(3))
        Assert.That(File.Exists(survey))
    End Sub

    <Test>
    Public Sub RegionWithoutLinesIsListedAndGetsNoLineFile()
        m_data.GnisExtractData("01 - New England", "01")

        Dim points As Feature() = Read("GNISR01pt")
        Assert.That(Ids(points), [Is].EquivalentTo({1013, 1014}))
        ' A NULL in the source leaves the field empty.
        Assert.That(points.Single(Function(f) CInt(f.Attributes("FEATURE_ID")) = 1014).Attributes("COUNTY_NAM"), [Is].Null)
        ' The entry is the region label with " (Line)" appended.
        Assert.That(m_data.noFeatureList, [Is].EqualTo({"01 - New England (Line)"}))
        Assert.That(File.Exists(Path.Combine(m_folder, "GNISR01line.shp")), [Is].False)
    End Sub

End Class
