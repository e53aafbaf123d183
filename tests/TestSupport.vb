Imports System.IO
Imports System.Reflection
Imports Blaze_to_QBD

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh copy of the sample data (stubs/data) that the program is started
''' in, and an answerer for the modal windows and message boxes a job opens.
''' </summary>
Friend Module TestSupport

    Friend ReadOnly Property RepoRoot As String
        Get
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until File.Exists(Path.Combine(folder, "BlazetoQBD.sln"))
                folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Return folder
        End Get
    End Property

    Friend ReadOnly Property SettingsFileName As String
        Get
            Return Blaze_to_QBD.My.MyProject.Application.Info.ProductName & ".XML"
        End Get
    End Property

    ''' <summary>
    ''' Copies the sample data to a new folder and points the program at it as its start would:
    ''' the shared folder is the start folder, the shop and company file come from the variables.
    ''' Returns the copy's folder.
    ''' </summary>
    Friend Function NewSample() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "blazetoqbd-tests", Guid.NewGuid().ToString("N"))
        For Each source As String In Directory.GetFiles(Path.Combine(RepoRoot, "stubs", "data"), "*", SearchOption.AllDirectories)
            Dim target As String = Path.Combine(root, source.Substring(Path.Combine(RepoRoot, "stubs", "data").Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(source, target)
        Next
        If SettingsFileName <> "BlazetoQBD.XML" Then File.Move(Path.Combine(root, "shared", "BlazetoQBD.XML"), Path.Combine(root, "shared", SettingsFileName))
        Environment.SetEnvironmentVariable("BLAZE_DATA_DIR", Path.Combine(root, "blaze"))
        Environment.SetEnvironmentVariable("QB_OPEN_COMPANY_FILE", Path.Combine(root, "qb", "GreenLeaf.qbw.xml"))
        Environment.CurrentDirectory = Path.Combine(root, "shared")
        Blaze_to_QBD.My.MySettings.Default.CommonDataFolder = ""
        AppMethodHelper.qbconn = Nothing
        AppMethodHelper.ActiveQBFileAndPath = ""
        Return root
    End Function

    ''' <summary>Starts the program's main window in the sample folder.</summary>
    Friend Function StartMain() As Main
        Dim frm As New Main
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Runs action while answering what it opens modally: each message box gets answer (its text
    ''' is collected), any other window is handed to onWindow, which must close it.
    ''' </summary>
    Friend Function Answering(action As Action, Optional answer As DialogResult = DialogResult.OK, Optional onWindow As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim known As New HashSet(Of Form)(Application.OpenForms.OfType(Of Form)())
        Dim failure As Exception = Nothing
        Using timer As New Timer With {.Interval = 40}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.OfType(Of Form)().ToList()
                        If known.Contains(f) OrElse handled.Contains(f) OrElse Not f.Visible OrElse Not f.Modal Then Continue For
                        handled.Add(f)
                        If f.GetType().Name = "MessageBoxForm" Then
                            messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                            f.DialogResult = answer
                        ElseIf onWindow IsNot Nothing Then
                            ' After this tick, so that the timer answers what the window opens.
                            Dim window As Form = f
                            f.BeginInvoke(Sub()
                                              Try
                                                  onWindow(window)
                                              Catch ex As Exception
                                                  failure = ex
                                                  window.Close()
                                              End Try
                                          End Sub)
                        Else
                            f.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        If failure IsNot Nothing Then Throw New Exception("In the window: " & failure.Message, failure)
        Return messages
    End Function

    ''' <summary>Clicks a link label as the user does.</summary>
    Friend Sub ClickLink(link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    ''' <summary>Moves the sample shop's sales so that its last day (15 December 2026) is yesterday.</summary>
    Friend Sub ShiftSalesToYesterday(root As String)
        Dim fileName As String = Path.Combine(root, "blaze", "greenleaf-main", "transactions.json")
        Dim days As Integer = CInt((Date.Today.AddDays(-1) - #12/15/2026#).TotalDays)
        Dim sales = Newtonsoft.Json.Linq.JArray.Parse(File.ReadAllText(fileName))
        For Each sale In sales
            sale("processedTime") = CDate(sale("processedTime")).AddDays(days)
        Next
        File.WriteAllText(fileName, sales.ToString())
    End Sub

    ''' <summary>Changes the stored settings of the sample copy before the program reads them.</summary>
    Friend Sub ChangeSettings(root As String, change As Action(Of AppClassHelper.AppSettings))
        Dim settings As New AppClassHelper.AppSettings(Path.Combine(root, "shared"))
        change(settings)
        settings.Save(Path.Combine(root, "shared", SettingsFileName))
    End Sub

    ''' <summary>The lines (description: amount) of the transactions of a type with a RefNumber in
    ''' the sample copy's company file; lines of the same description add up.</summary>
    Friend Function CompanyLines(root As String, txnType As String, refNumber As String) As Dictionary(Of String, Decimal)
        Return CompanyFile(root).Root.Elements(txnType).Where(Function(t) CStr(t.Attribute("RefNumber")) = refNumber).
            SelectMany(Function(t) t.Elements("Line")).GroupBy(Function(l) CStr(l.Attribute("Desc"))).
            ToDictionary(Function(g) g.Key, Function(g) g.Sum(Function(l) CDec(l.Attribute("Amount"))))
    End Function

    Friend Function CompanyFile(root As String) As XDocument
        Return XDocument.Load(Path.Combine(root, "qb", "GreenLeaf.qbw.xml"))
    End Function

    ''' <summary>The RefNumbers of the transactions of a type in the sample copy's company file.</summary>
    Friend Function RefNumbers(root As String, txnType As String) As IEnumerable(Of String)
        Return CompanyFile(root).Root.Elements(txnType).Select(Function(t) CStr(t.Attribute("RefNumber")))
    End Function

    Friend Function TodaysLog(root As String) As String
        Return File.ReadAllText(Path.Combine(root, "shared", "Logs", Blaze_to_QBD.My.MyProject.Application.Info.ProductName & "_" & Date.Today.ToString("yyyyMMdd") & ".log"))
    End Function

End Module
