Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program as it runs: Form1's default instance on an STA thread with its message loop,
''' its settings file in a folder of the tests' own, the vendor's stand-in serving beside it and
''' the SIP server that the test command started. The first start has no saved password, so the
''' account dialog opens and is filled in as a user fills it in.
''' </summary>
Public Class App
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "evrovik-tests-" & Guid.NewGuid().ToString("N"))
    Public Form As Form1
    Public AccountTabs As Integer
    Public LoginLog As List(Of String)
    Private _web As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        StartWeb("2.04")
        IniPath = Path.Combine(Folder, "EvroVik.ini")
        Dim shown As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 Form = EvroVik.My.MyProject.Forms.Form1
                                 AddHandler Form.Shown, Sub() shown.Set()
                                 Application.Run(Form)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        shown.WaitOne(30000)
        Dim account As Dialog1 = Opened(Of Dialog1)()
        Run(Sub()
                AccountTabs = account.TabControl1.TabPages.Count
                account.TextBox1.Text = "1001"
                account.TextBox2.Text = "pass1001"
                account.CheckBox1.Checked = True
                account.Button2.PerformClick()
            End Sub)
        WaitRegistered()
        LoginLog = Log()
    End Sub

    ''' <summary>(Re)starts the vendor's stand-in, knowing the given newest version.</summary>
    Public Sub StartWeb(ByVal newest As String)
        If _web IsNot Nothing Then
            _web.Kill()
            _web.WaitForExit()
        End If
        Dim bin As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim exe As String = Path.GetFullPath(Path.Combine(bin.FullName, "..", "..", "..", "..", "..", "stubs", "VendorWeb", "bin", bin.Parent.Name, "net48", "VendorWeb.exe"))
        _web = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --data """ & Path.Combine(Folder, "web") & """ --newest " & newest) With {.UseShellExecute = False})
        WaitUntil(Function()
                      If _web.HasExited Then Throw New InvalidOperationException("the vendor's stand-in ended: are ports 80 and 443 free?")
                      Try
                          Return New WebClient().DownloadString("http://cp.softphone-vendor.example/") <> ""
                      Catch ex As Exception
                          Return False
                      End Try
                  End Function)
    End Sub

    Public ReadOnly Property WebFile(ByVal name As String) As String
        Get
            Dim file As String = Path.Combine(Folder, "web", name)
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        End Get
    End Property

    ''' <summary>Runs on the form's thread and waits for the result.</summary>
    Public Function Run(Of T)(ByVal f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub Run(ByVal a As Action)
        Form.Invoke(a)
    End Sub

    ''' <summary>Starts an action on the form's thread that opens a modal dialog, without waiting for it.</summary>
    Public Sub Start(ByVal a As Action)
        Form.BeginInvoke(a)
    End Sub

    Public Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > limit Then Throw New TimeoutException("condition not met in " & seconds & " s")
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>The visible form of the type, once it is open.</summary>
    Public Function Opened(Of T As Form)() As T
        Dim found As T = Nothing
        Try
            WaitUntil(Function()
                          found = Run(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible))
                          Return found IsNot Nothing
                      End Function)
        Catch ex As TimeoutException
            Throw New TimeoutException("no " & GetType(T).Name & " opened; open: " & Run(Function() String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name & If(f.Visible, "", "(hidden)") & If(f.Enabled, "", "(disabled)")))))
        End Try
        Return found
    End Function

    Public Function Log() As List(Of String)
        Return Run(Function() Form.ListBoxSIPLog.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToList())
    End Function

    Public Sub WaitLog(ByVal line As String, Optional ByVal seconds As Integer = 15)
        Try
            WaitUntil(Function() Log().Contains(line), seconds)
        Catch ex As TimeoutException
            Throw New TimeoutException("no """ & line & """ in the log: " & String.Join(" | ", Log()))
        End Try
    End Sub

    ''' <summary>
    ''' The text of the next message box, which is then answered with the given result, once the window
    ''' manager has activated it as a user sees it. Mono ignores a Close of the window under the box
    ''' while it still holds the box as the active form.
    ''' </summary>
    Public Function CloseMessageBox(Optional ByVal result As DialogResult = DialogResult.OK) As String
        Dim box As Form = Nothing
        WaitUntil(Function()
                      box = Run(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" And f.Visible And Form.ActiveForm Is f))
                      Return box IsNot Nothing
                  End Function)
        Dim text As String = Run(Function()
                                     Dim shown As String = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                     box.DialogResult = result
                                     Return shown
                                 End Function)
        WaitUntil(Function() Run(Function() Form.ActiveForm IsNot box))
        Return text
    End Function

    ''' <summary>Closes what an earlier test may have left open over the main window, and empties the log and the number.</summary>
    Public Sub Reset()
        Run(Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot Form And x.Visible).ToList()
                    f.Close()
                Next
                Form.ListBoxSIPLog.Items.Clear()
                Form.TextBoxPhoneNumber.Text = ""
            End Sub)
    End Sub

    ''' <summary>Closes a modal dialog and waits until the main window takes input again.</summary>
    Public Sub Close(ByVal dialog As Form)
        Run(Sub() dialog.Close())
        WaitUntil(Function() Run(Function() Form.Enabled))
    End Sub

    ''' <summary>A click on a control, as the mouse gives it.</summary>
    Public Sub Click(ByVal target As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty})
    End Sub

    ''' <summary>A key pressed on the main window, as the keyboard gives it.</summary>
    Public Sub Key(ByVal code As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {New KeyEventArgs(code)})
    End Sub

    ''' <summary>A mouse event on a control, as the mouse gives it.</summary>
    Public Sub Mouse(ByVal target As Control, ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>A click on the content of a grid's cell.</summary>
    Public Sub CellClick(ByVal grid As DataGridView, ByVal column As Integer, ByVal row As Integer)
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(column, row)})
    End Sub

    ''' <summary>Waits until the program is registered, with no call, and its balance shown.</summary>
    Public Sub WaitRegistered()
        WaitUntil(Function() _SIPLogined And flag = 0 And Run(Function() Form.Balance.Text.StartsWith("$")), 30)
    End Sub

    ''' <summary>The newest history entry: type, number and duration.</summary>
    Public Function LastCall() As String
        Return Run(Function() GetKeyStr("HISTORY", "TYP" & (HistCount - 1)) & " " & GetKeyStr("HISTORY", "Phone" & (HistCount - 1)) & " " & GetKeyStr("HISTORY", "Dur" & (HistCount - 1)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Run(Sub() Form.Close())
        Catch ex As Exception
        End Try
        If _web IsNot Nothing AndAlso Not _web.HasExited Then _web.Kill()
        Try
            Directory.Delete(Folder, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of App)
End Class
