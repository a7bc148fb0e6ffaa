Imports System.IO
Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What every test shares: a fresh settings key, a fresh copy of the Outlook stand-in's store, the
''' SharePoint stand-in server on a free port, runs of the program as the add-in starts it, and a
''' way to act on a modal form from inside its message loop.
''' </summary>
Public Module TestSupport

    Public ReadOnly BinDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly ExePath As String = Path.Combine(BinDir, "PublisherOutlookToSharePoint.exe")
    Public Const StoreID As String = "0000000038A1BB1005E5101AA1BB08002B2A56C2"
    Public Const Mailbox As String = "\\Mailbox - Test User"

    ''' <summary>
    ''' Empties the program's settings, copies the sample store to a new file for this test and drops
    ''' the Outlook objects an earlier test left in the program's globals.
    ''' </summary>
    Public Function NewEnvironment() As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "pots-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\PublisherOutlookToSharePoint", False)
        Dim strStore As String = Path.Combine(strDir, "store.xml")
        File.Copy(Path.Combine(BinDir, "OutlookStore.sample.xml"), strStore)
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", strStore)
        oua = Nothing
        ounCurrNameSpace = Nothing
        objSharePoint = Nothing
        objUISettings = Nothing
        objSelectedFolderSetting = Nothing
        strRootFolderPath = ""
        RootFolderStoreID = ""
        RootFolderEntryID = ""
        SelectedRegistryKey = ""
        fProgressDialog = New frmProgressDialog
        subGetRootCurrent(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar)
        LoadSupportFields()
        objGlobalSettings = New cGlobalSettings
        objGlobalSettings.ReadGeneralSettings()
        Return strDir
    End Function

    ''' <summary>
    ''' Runs the program with one command line, as the add-in does, and returns its exit code. A run
    ''' that has not ended after two minutes is killed and fails the test.
    ''' </summary>
    Public Function RunProgram(ByVal strCommand As String) As Integer
        ' Mono splits the argument string as a shell does, so each backslash is doubled to arrive as one.
        Dim psi As New ProcessStartInfo("mono", """" & ExePath & """ """ & strCommand.Replace("\", "\\") & """")
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            If Not p.WaitForExit(120000) Then
                p.Kill()
                Assert.True(False, "the program did not end: " & strCommand)
            End If
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' The SharePoint stand-in server on a free port with a fresh copy of the sample data.
    ''' </summary>
    Public Class SharePointServer
        Implements IDisposable
        Public ReadOnly Port As Integer
        Public ReadOnly DataFile As String
        Private ReadOnly objProcess As Process

        Public Sub New(ByVal strDir As String)
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Port = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            DataFile = Path.Combine(strDir, "sharepoint.xml")
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "SharePointServer.exe") & """ " & Port & " """ & DataFile & """")
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            objProcess = Process.Start(psi)
            AddHandler objProcess.OutputDataReceived, Sub(s, e) Return
            objProcess.BeginOutputReadLine()
            For i As Integer = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", Port)
                        Exit For
                    End Using
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        End Sub

        Public ReadOnly Property SiteURL As String
            Get
                Return "http://127.0.0.1:" & Port & "/sites/demo"
            End Get
        End Property

        ''' <summary>
        ''' The list element of the data file, as the server last wrote it.
        ''' </summary>
        Public Function List(ByVal strTitle As String) As XmlElement
            Dim doc As New XmlDocument
            doc.Load(DataFile)
            Return CType(doc.SelectSingleNode("//List[@Title='" & strTitle & "']"), XmlElement)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not objProcess.HasExited Then objProcess.Kill()
            objProcess.WaitForExit()
        End Sub
    End Class

    ''' <summary>
    ''' Runs act, which opens a modal form, and hands the first visible form of type T to onShown
    ''' from inside the form's message loop.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(ByVal onShown As Action(Of T), ByVal act As Action, Optional ByVal intSeconds As Integer = 60)
        WhenFormShown(Function(f) TypeOf f Is T, Sub(f) onShown(CType(f, T)), act, GetType(T).Name, intSeconds)
    End Sub

    ''' <summary>
    ''' The same for a form that act opens over those already open (a message box, an input box,
    ''' the folder picker), with that title when one is given.
    ''' </summary>
    Public Sub WhenNewForm(ByVal onShown As Action(Of Form), ByVal act As Action, Optional ByVal strTitle As String = Nothing)
        Dim lstOld As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        WhenFormShown(Function(f) Not lstOld.Contains(f) AndAlso (strTitle Is Nothing OrElse f.Text = strTitle), onShown, act, If(strTitle, "a new form"), 60)
    End Sub

    ''' <summary>
    ''' A check that fails inside onShown closes the form and fails the test once act returns. After
    ''' the deadline every open form is closed, so a test never hangs, and the test fails.
    ''' </summary>
    Private Sub WhenFormShown(ByVal blnFits As Func(Of Form, Boolean), ByVal onShown As Action(Of Form), ByVal act As Action, ByVal strWhat As String, ByVal intSeconds As Integer)
        Dim blnDone As Boolean = False
        Dim exInside As Exception = Nothing
        Dim dtDeadline As Date = Now.AddSeconds(intSeconds)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick,
            Sub()
                If Now > dtDeadline Then
                    tmr.Stop()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        f.Close()
                    Next
                    Return
                End If
                Dim fShown As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso blnFits(f))
                If fShown Is Nothing Then Return
                tmr.Stop()
                blnDone = True
                Try
                    onShown(fShown)
                Catch ex As Exception
                    exInside = ex
                    ' Under Mono a form left disabled ignores Close.
                    fShown.Enabled = True
                    fShown.Close()
                End Try
            End Sub
        tmr.Start()
        Try
            act()
        Finally
            tmr.Stop()
        End Try
        If exInside IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(exInside).Throw()
        Assert.True(blnDone, strWhat & " was not shown")
    End Sub

End Module
