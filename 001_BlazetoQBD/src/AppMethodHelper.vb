Imports System.IO
Imports QBSDKHelperV2.QBSDKHelper

''' <summary>
''' The state the forms share (settings, folders, the log, the QuickBooks connection) and the
''' helpers that set it up and read QuickBooks lists through it.
''' </summary>
Public Module AppMethodHelper

    Public appSettings As New AppClassHelper.AppSettings
    Public appFolder As String = ""
    Public logFolder As String = ""
    Public logFile As String = ""
    Public strXMLAppSettingsFullFileName As String = ""

    Public qbconn As QBConnection
    Public qbComp As Company
    Public connInfo As New ConnectionInfo
    Public qbResponse As New QBResponse
    Public ActiveQBFileAndPath As String = ""
    ''' <summary>False: each entity's own company file is opened by its path.</summary>
    Public useCurrentOpenQBFile As Boolean = False
    Public qbPathAndFileName As String = ""

    ''' <summary>Which jobs this build runs: bills yes, cash drops and inventory adjustments no.</summary>
    Public processingBills As Boolean = True
    Public processingCashDrop As Boolean = False
    Public processingInvAdjustment As Boolean = False

    ''' <summary>Entities the licence allows. This build holds no licence, so it stays 0.</summary>
    Public ReadOnly maxDatabaseLicense As Integer = 0

    ''' <summary>
    ''' Makes sure the shared folder (the start folder until one is set) and its Logs folder exist,
    ''' loads the settings XML, creates today's log file and removes log files older than the
    ''' retention days.
    ''' </summary>
    Public Sub EstablishFoldersAndFiles()
        appFolder = My.Settings.CommonDataFolder
        If String.IsNullOrEmpty(appFolder) Then appFolder = Environment.CurrentDirectory
        Directory.CreateDirectory(appFolder)
        strXMLAppSettingsFullFileName = BuildFullFilename(appFolder, My.Application.Info.ProductName & ".XML", "\")
        appSettings = New AppClassHelper.AppSettings(appFolder)

        logFolder = BuildFullFilename(appFolder, "Logs", "\")
        Directory.CreateDirectory(logFolder)
        logFile = BuildFullFilename(logFolder, My.Application.Info.ProductName & "_" & Date.Today.ToString("yyyyMMdd") & ".log", "\")
        If Not File.Exists(logFile) Then File.WriteAllText(logFile, "")

        If appSettings.LogFileRetention > 0 Then
            For Each oldLog As String In Directory.GetFiles(logFolder, "*.log")
                If File.GetLastWriteTime(oldLog) < Date.Today.AddDays(-appSettings.LogFileRetention) Then File.Delete(oldLog)
            Next
        End If
    End Sub

    ''' <summary>
    ''' True when every public property of the two objects holds an equal value (lists: the same
    ''' list), leaving out the properties named in ignoreList. Two Nothings are equal.
    ''' </summary>
    Public Function CompareObjects(first As Object, second As Object, ignoreList As List(Of String)) As Boolean
        If first Is Nothing OrElse second Is Nothing Then Return first Is second
        For Each prop In first.GetType().GetProperties()
            If ignoreList IsNot Nothing AndAlso ignoreList.Contains(prop.Name) Then Continue For
            If Not Object.Equals(prop.GetValue(first), prop.GetValue(second)) Then Return False
        Next
        Return True
    End Function

    Public Function GetCustomerList(status As ActiveStatus) As List(Of Customer)
        Return New CustomerQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    Public Function GetClassList(status As ActiveStatus) As List(Of [Class])
        Return New ClassQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    Public Function GetItemOtherChargeList(status As ActiveStatus) As List(Of ItemOtherCharge)
        Return New ItemOtherChargeQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    Public Function GetItemPaymentList(status As ActiveStatus) As List(Of ItemPayment)
        Return New ItemPaymentQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    Public Function GetItemSubtotalList(status As ActiveStatus) As List(Of ItemSubtotal)
        Return New ItemSubtotalQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    Public Function GetItemDiscountList(status As ActiveStatus) As List(Of ItemDiscount)
        Return New ItemDiscountQuery With {.ActiveStatus = status}.Query(qbconn, qbResponse)
    End Function

    ''' <summary>The accounts of the given QuickBooks account types (all types when none given).</summary>
    Public Function GetAccountList(status As ActiveStatus, ParamArray accountTypes() As String) As List(Of Account)
        Dim query As New AccountQuery With {.ActiveStatus = status}
        query.AccountTypeList.AddRange(accountTypes)
        Return query.Query(qbconn, qbResponse)
    End Function

End Module
