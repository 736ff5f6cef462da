Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Steps the tests share: the program started once, its message boxes answered, the main form's
''' handlers driven, and a shop file and settings for the sync pass.
''' </summary>
Friend Module Harness

    Private ReadOnly _startCaptions As New Lazy(Of List(Of String))(AddressOf RunMain, LazyThreadSafetyMode.None)

    ''' <summary>
    ''' Runs Bootstrapper.Main once per test run and gives the captions of the messages it showed.
    ''' </summary>
    Friend Function StartProgram() As List(Of String)
        Return _startCaptions.Value
    End Function

    Private Function RunMain() As List(Of String)
        Dim shown As New List(Of Form)
        Dim captions As List(Of String) = AnswerDialogs(AddressOf Bootstrapper.Main, shown)
        ' The program's process ends with Main. Here the timers that its Load starts after
        ' Application.Exit would go on ticking, so they are stopped instead.
        For Each form As MainForm In shown
            form.EnableTimer.Enabled = False
            form.RefreshTimer.Enabled = False
        Next
        Return captions
    End Function

    ''' <summary>
    ''' Runs the action while closing each message box that it shows; gives their captions. The
    ''' main forms seen meanwhile go to shownMainForms.
    ''' </summary>
    Friend Function AnswerDialogs(ByVal action As Action, Optional ByVal shownMainForms As List(Of Form) = Nothing) As List(Of String)
        Dim captions As New List(Of String)
        Dim closed As New HashSet(Of Form)
        Using closer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            If TypeOf form Is MainForm Then
                                                If shownMainForms IsNot Nothing AndAlso Not shownMainForms.Contains(form) Then shownMainForms.Add(form)
                                            ElseIf form.Modal Then
                                                If closed.Add(form) Then captions.Add(form.Text)
                                                form.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return captions
    End Function

    ''' <summary>
    ''' The main form as the program builds it, on the started program's log database, without
    ''' its Load (which stops at the licence).
    ''' </summary>
    Friend Function NewMainForm() As MainForm
        StartProgram()
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Return New MainForm()
    End Function

    Friend Sub Raise(ByVal form As MainForm, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        GetType(MainForm).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Fires the refresh tick and pumps messages until the pass it starts has ended.
    ''' </summary>
    Friend Sub RunPass(ByVal form As MainForm)
        Raise(form, "RefreshTimer_Tick")
        WaitForPass(form)
    End Sub

    Friend Sub WaitForPass(ByVal form As MainForm)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        Do While form.SyncWorker.IsBusy AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Names a free port of 127.0.0.1 as the portal's address in the settings; gives the port.
    ''' </summary>
    Friend Function SetPortalOnFreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        SettingsStore.GetSettings().setValue("PortalUrl", String.Format("http://127.0.0.1:{0}/", port), synoTro.nf_getCConnect.SYNC_SECTION)
        Return port
    End Function

    Friend Function StartPortal() As PortalServer
        Return New PortalServer(SetPortalOnFreePort())
    End Function

    ''' <summary>
    ''' A new shop file with the shipped schema, named in the settings; each SQL statement fills it.
    ''' </summary>
    Friend Function NewShop(ParamArray statements() As String) As SqliteConnection
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Dim connection As New SqliteConnection("Data Source=" & file & ";BinaryGUID=False")
        connection.Open()
        For Each sql As String In {IO.File.ReadAllText("shop-schema.sql")}.Concat(statements)
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        Next
        SettingsStore.GetSettings().setValue("ShopConnectionString", "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & file, synoTro.nf_getCConnect.SYNC_SECTION)
        Return connection
    End Function

    Friend Function Scalar(ByVal connection As SqliteConnection, ByVal sql As String) As Object
        Using command As New SqliteCommand(sql, connection)
            Return command.ExecuteScalar()
        End Using
    End Function

End Module
