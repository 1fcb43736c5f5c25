' Lets a user pick regions from a list box and an output directory, then runs an extraction for
' each chosen region through the one GNISExtractData instance held in m_gnisExtractData. Form load
' initializes that instance and fills in the default output path. The GO button validates the
' directory and selection, then StartExtractData checks out an ESRI license, extracts each region,
' reports regions with no features and releases the license. Most handlers catch exceptions and
' show them in message boxes.
Option Explicit On 
Option Strict On

Imports GNISExtract.GNISExtractData
Public Class frmGNISExtract
   Dim m_gnisExtractData As New GNISExtractData

#Region "Events"

   ''' <summary>
   ''' Closes frmProgress whenever this form closes, including when a load failure closes it.
   ''' </summary>
   Private Sub frmGNISExtract_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      frmProgress.Close()
   End Sub

   Private Sub GNISExtract_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Try
         ' If initialization throws, the default path is never set and the form closes itself
         ' after reporting the error.
         m_gnisExtractData.StartGnisExtractFormLoad()
         tbxOutputLoc.Text = DEFAULT_OUTPUT_LOC
      Catch ex As Exception
         MessageBox.Show("Initialization Error - " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Me.Close()
      End Try
   End Sub

   Private Sub btnGO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGO.Click
      ' The path can be typed into the text box as well as browsed, so it is checked at click time
      ' and nothing runs for a missing folder.
      If System.IO.Directory.Exists(tbxOutputLoc.Text) = False Then
         MessageBox.Show("Output Directory Not Found - Check Directory Location", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Return
      End If

      If lstboxRegionIds.SelectedItems.Count = 0 Then
         MessageBox.Show("No Regions Selected - Please Select At Least One  ", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Return
      End If
      StartExtractData()
   End Sub

   Public Sub StartExtractData()
      Try
         ' Cleared first so the report after the loop lists only regions from this run.
         m_gnisExtractData.noFeatureList.Clear()

         ' The license is checked out before any region is processed, and the Finally block shuts
         ' it down on every path, including when this check throws.
         Dim lic As ESRI.ArcGIS.esriSystem.esriLicenseStatus = m_gnisExtractData.CheckOutLicense
         If lic <> ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            Throw New Exception("No ESRI License Available")
         End If

         Dim message As String
         Dim regionID As String
         Dim index As Integer
         Cursor = Cursors.WaitCursor
         For Each item As String In lstboxRegionIds.SelectedItems
            index = item.IndexOf("-")
            ' Keeps the text before the character that precedes the first hyphen, e.g. "AK -
            ' Alaska" gives index 3 and region ID "AK". An item with no hyphen, or one starting
            ' with a hyphen, gives a negative length and throws, which ends in the Extraction
            ' Error message.
            regionID = item.Substring(0, index - 1)
            m_gnisExtractData.GnisExtractData(item, regionID)
         Next
         ' Entries present after the loop are listed one per line under a heading; otherwise a
         ' completion message is shown.
         If m_gnisExtractData.noFeatureList.Count > 0 Then
            message = String.Empty
            For ndx As Integer = 0 To m_gnisExtractData.noFeatureList.Count - 1
               message = message & m_gnisExtractData.noFeatureList(ndx) & vbCrLf
            Next
            message = "No Features Found For:" & vbCrLf & message
            MessageBox.Show(message, "No Data ", MessageBoxButtons.OK, MessageBoxIcon.Information)
         Else
            MessageBox.Show("Data Extraction Completed", "All Done", MessageBoxButtons.OK, MessageBoxIcon.Information)
         End If
      Catch ex As Exception
         MessageBox.Show("Extraction Error - " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
         Cursor = Cursors.Arrow
         m_gnisExtractData.ShutdownEsriLicense()
      End Try

   End Sub

   Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
      Try
         For ndx As Integer = 0 To lstboxRegionIds.Items.Count - 1
            lstboxRegionIds.SetSelected(ndx, True)
         Next
      Catch ex As Exception
         MessageBox.Show("Selection Error_SelectAll_Click: " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

   Private Sub btnUnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnSelectAll.Click
      Try
         For ndx As Integer = 0 To lstboxRegionIds.Items.Count - 1
            lstboxRegionIds.SetSelected(ndx, False)
         Next
      Catch ex As Exception
         MessageBox.Show("Selection Error_UnSelectAll_Click: " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

   Private Sub bntClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntClose.Click
      Me.Close()
   End Sub

   Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
      Try
         Dim fbd As New FolderBrowserDialog
         fbd.Description = "Select Output Directory"
         ' Only existing folders can be chosen, matching the existence check in btnGO_Click.
         fbd.ShowNewFolderButton = False
         Dim dlgResult As System.Windows.Forms.DialogResult = fbd.ShowDialog()
         If dlgResult = Windows.Forms.DialogResult.OK Then
            tbxOutputLoc.Text = fbd.SelectedPath
         End If
      Catch ex As Exception
         MessageBox.Show("Browse Error_Browse_Click: " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub


#End Region

End Class
