Imports Newtonsoft.Json
Imports APIHelper.ClassHelper.Blaze
Imports System.Data.OleDb
Imports Blaze_to_QBD.AppClassHelper
Imports BlazeAPIHelper
Imports QBSDKHelper
Imports QBSDKHelper.QBClassHelper

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Sub ProcessAllEntities()
        Dim disp As String = ""

        If appSettings.BlazeEntitySettings.Count > 0 Then
            ' An exception from ProcessReceipts is not caught per entity, so it stops all
            ' remaining entities and is logged below.
            Try

                For Each be As BlazeEntity In appSettings.BlazeEntitySettings
                    CommonMethod.LogEntry(logFile, "Begin Processing Entity " + be.EntityName)
                    lblAllEntitiesStatus.Text = "Begin Processing Entity " + be.EntityName
                    ' Refresh repaints the label now, so the text shows before the long-running
                    ' calls that follow.
                    lblAllEntitiesStatus.Refresh()
                    Dim validat As Boolean = New Boolean

                    Try
                        lblAllEntitiesStatus.Text = "Begin Processing Entity - Verify Shop Key and API Connection " + be.EntityName
                        lblAllEntitiesStatus.Refresh()
                        ' A failed check is only logged; validat stays False, so this entity is
                        ' skipped and the loop moves on to the next one.
                        validat = BlazeAPI.TestConnection("YOUR_BLAZE_MASTER_KEY", be.ShopKey)
                    Catch ex As Exception
                        CommonMethod.LogEntry(logFile, "Invalid Shop Key for " + be.EntityName)
                    End Try

                    If validat = True Then
                        ProcessReceipts(be)
                        CommonMethod.LogEntry(logFile, "End Processing Entity " + be.EntityName)
                        lblAllEntitiesStatus.Text = "End Processing Entity " + be.EntityName
                        lblAllEntitiesStatus.Refresh()
                    End If
                Next
            Catch ex As Exception
                CommonMethod.LogEntry(logFile, "Error Processing Entities " + ex.ToString, True)
            End Try
        Else
            CommonMethod.LogEntry(logFile, "No Enties setup ")

        End If
        ' Logged on every path, including no entities and errors.
        CommonMethod.LogEntry(logFile, "Processing Completed ")
    End Sub
End Class
