' Runs a small window that, on a timer, takes stock changes queued in the ars_art_ecommerce table,
' passes them to clsS_Articolo_updateStock and logs each outcome. RefreshTimer starts SyncWorker
' only when it is idle. GestioneAttivita then reads the newest queue batch over OleDb, deletes
' each queue row, works out the stock figures, calls AggiornaStockArticolo and writes the figures
' back to art_ecommerce. Results come back through ReportProgress: a percentage of 99 carries an
' item result that AggiornaProgress saves as a log record, and a percentage of 1 only updates the
' labels. The UI thread and the worker loop share the stop flag set by PauseButton, and ExitButton
' waits for the worker to finish before closing.
Imports DevExpress.XtraEditors
Imports synoTro

Public NotInheritable Class MainForm

    ''' <summary>
    ''' True only between a left-button press and the next button release on the form; MouseMove
    ''' moves the window only while it is set.
    ''' </summary>
    Private moDrag As Boolean
    ''' <summary>
    ''' Distance from the form's left edge to the cursor, taken at mouse-down so the grab point
    ''' stays under the cursor while dragging.
    ''' </summary>
    Private moXOffset As Integer
    Private moYOffset As Integer
    ''' <summary>
    ''' Supplies the OleDb connection string through ADO_CNSTR each time a sync run opens its
    ''' connection.
    ''' </summary>
    Private moConnect As nf_getCConnect
    ''' <summary>
    ''' Read by the worker loop before each queue row and toggled on the UI thread by PauseButton.
    ''' It starts False, so processing is on by default.
    ''' </summary>
    Private mballElaborazioneStop As Boolean = False

#Region "Init Form And Avvio"

    Public Sub New()

        InitializeComponent()

        moConnect = New nf_getCConnect
        moConnect.ENT = False

    End Sub

    Private Sub MainForm_Load(ByVal as_Sender As Object, ByVal ae_e As EventArgs) Handles MyBase.Load
        Dim loScrFrm As Rectangle
        loScrFrm = Screen.GetWorkingArea(Me)
        ' Places the window in the bottom-right corner of the working area. For example, with a
        ' right edge of 1920, a bottom of 1040 and a 400x300 form, the location is (1520, 740).
        Location = New Point(loScrFrm.Right - Size.Width, loScrFrm.Bottom - Size.Height)

        If LicenseManager.HasFeatureFlag512() = False Then
            XtraMessageBox.Show("Licenza Invalida.", "Licensing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End If

        Dim lstrInformazioni As String = AppInfo.PrivateLoadInformazioni()
        If String.IsNullOrWhiteSpace(lstrInformazioni) = True Then
            HeaderLabel.Text = "Aggiornamento in corso..."
        Else
            HeaderLabel.Text = "Aggiornamento in corso v." & lstrInformazioni
        End If

        StatusLabel.Text = String.Empty
        ' EnableTimer re-checks the licence on its first tick before it turns RefreshTimer on.
        EnableTimer.Enabled = True

        ' The stop flag is still False here, so this call already enables RefreshTimer and sets
        ' the button to "Stop".
        AggiornaStatoEsecuzione()

    End Sub

#End Region

#Region "LOGIN - Meccaniche operative sulla form"

    Private Sub MainForm_MouseDown(ByVal as_Sender As Object, ByVal ae_e As MouseEventArgs)

        If ae_e.Button = Windows.Forms.MouseButtons.Left Then
            moDrag = True
            ' Example: a cursor X of 500 with Left at 420 stores 80, so a later cursor X of 600
            ' puts Left at 520.
            moXOffset = Cursor.Position.X - Me.Left
            moYOffset = Cursor.Position.Y - Me.Top
        End If

    End Sub

    Private Sub MainForm_MouseMove(ByVal as_Sender As Object, ByVal ae_e As MouseEventArgs)

        If ae_e.Button = Windows.Forms.MouseButtons.Left AndAlso moDrag Then
            Me.Top = Cursor.Position.Y - moYOffset
            Me.Left = Cursor.Position.X - moXOffset
        End If

    End Sub

    Private Sub MainForm_MouseUp(ByVal as_Sender As Object, ByVal ae_e As MouseEventArgs)

        moDrag = False

    End Sub

    Private Sub lnkMinimizza_Click(ByVal as_Sender As Object, ByVal ae_e As EventArgs)

        Me.WindowState = FormWindowState.Minimized

    End Sub

    Private Sub MainForm_Resize(ByVal as_Sender As Object, ByVal ae_e As EventArgs) Handles MyBase.Resize

        ' When minimised, the window leaves the taskbar and is reached only through the tray icon.
        ' Restoring it raises Resize again and takes the Else branch.
        If WindowState = FormWindowState.Minimized Then
            ShowInTaskbar = False
            ShowTrayBalloon("E-Commerce sincronizzatore in esecuzione ...", "Il motore di sincronizzazione è in esecuzione in background.", ToolTipIcon.Info)
        Else
            ShowInTaskbar = True

        End If

    End Sub

    ''' <summary>
    ''' The balloon is asked to stay 3000 ms.
    ''' </summary>
    Friend Sub ShowTrayBalloon(ByVal as_Text As String, ByVal as_Title As String, ByVal ae_Icon As ToolTipIcon)

        TrayIcon.BalloonTipText = as_Text
        TrayIcon.BalloonTipTitle = as_Title
        TrayIcon.BalloonTipIcon = ae_Icon
        TrayIcon.ShowBalloonTip(3000)

    End Sub

    Private Sub TrayIcon_MouseDoubleClick(ByVal as_Sender As Object, ByVal ae_e As MouseEventArgs) Handles TrayIcon.MouseDoubleClick

        ' Setting Normal raises Resize, which puts the window back on the taskbar.
        WindowState = FormWindowState.Normal

    End Sub

#End Region

#Region "Caricamento transazioni e sdoganamento"

    Private Sub RefreshTimer_Tick(ByVal as_Sender As Object, ByVal ae_e As EventArgs) Handles RefreshTimer.Tick
        ' The IsBusy check stops ticks from overlapping. BackgroundWorker throws if RunWorkerAsync
        ' is called while it is still running.
        If SyncWorker.IsBusy = False Then SyncWorker.RunWorkerAsync()
    End Sub

    Private Sub SyncWorker_DoWork(ByVal as_Sender As Object, ByVal ae_e As System.ComponentModel.DoWorkEventArgs) Handles SyncWorker.DoWork
        ' Runs on a worker thread, so GestioneAttivita reaches the UI only through ReportProgress.
        GestioneAttivita()
    End Sub

    Private Sub SyncWorker_ProgressChanged(ByVal as_Sender As Object, ByVal ae_e As System.ComponentModel.ProgressChangedEventArgs) Handles SyncWorker.ProgressChanged
        ' Every ReportProgress call in this class passes a clsBgwProgress, so this branch only
        ' guards against an empty state object.
        If ae_e.UserState Is Nothing Then
            StatusLabel.Text = ResourceStrings.LookupString(-270337033)
            Exit Sub
        End If

        Dim loProgress As clsBgwProgress = CType(ae_e.UserState, clsBgwProgress)
        ' Only percentage 99 marks a per-item result worth logging. Status messages sent with 1
        ' skip the log and only change the labels below.
        If ae_e.ProgressPercentage = 99 AndAlso loProgress IsNot Nothing Then
            AggiornaProgress(loProgress)
        End If

        If loProgress.risultato = ResourceStrings.LookupString(-270338030) Then
            StatusLabel.Text = String.Format(ResourceStrings.LookupString(-270338005), loProgress.idArticolo, DateTime.Now)
            If loProgress.risultato = "KO_AncoraInCoda" Then
                DetailLabel.Text = loProgress.risultato
                Exit Sub
            End If
        Else
            ' A queued-again result shows its statoLavoro and the time in DetailLabel and leaves
            ' StatusLabel as it was.
            If loProgress.risultato = "KO_AncoraInCoda" Then
                DetailLabel.Text = String.Format(ResourceStrings.LookupString(-270337940), DateTime.Now, loProgress.statoLavoro)
                Exit Sub
            End If
            StatusLabel.Text = String.Format(ResourceStrings.LookupString(-270337924), loProgress.idArticolo, DateTime.Now)
        End If
    End Sub

    Private Sub GestioneAttivita()
        Dim lbgwProgress As clsBgwProgress

        Using oADOConn As New OleDb.OleDbConnection
            ' A new connection is opened on each run and disposed by the Using block, including on
            ' every early Exit Sub below.
            oADOConn.ConnectionString = moConnect.ADO_CNSTR()
            oADOConn.Open()

            Dim lintNumArs_Art_Ecommerce As Integer = -1

            Using lcmdMaxNumArs = New OleDb.OleDbCommand
                ' Only the batch with the highest ars_art_ecommerce_num_ars is processed per run.
                ' Older batch numbers are left for later runs.
                lcmdMaxNumArs.CommandText = "SELECT MAX(ars_art_ecommerce_num_ars) From ars_art_ecommerce"
                lcmdMaxNumArs.Connection = oADOConn
                Dim retVar As Object = lcmdMaxNumArs.ExecuteScalar()
                ' On an empty queue table, MAX returns NULL, which arrives as DBNull. The run
                ' reports this and ends without reading anything.
                If retVar Is Nothing OrElse retVar Is DBNull.Value Then
                    SyncWorker.ReportProgress(1, New clsBgwProgress("Nessun ElementoDaElaborare"))
                    Exit Sub
                End If

                lintNumArs_Art_Ecommerce = CInt(retVar)
                Using lcmdLetturaArs_Art_eCommerce = New OleDb.OleDbCommand
                    lcmdLetturaArs_Art_eCommerce.Connection = oADOConn
                    ' The LEFT JOIN keeps queue rows that have no matching art_ecommerce row, with
                    ' NULLs in the stock columns. Those rows later fail the CDec conversions and
                    ' are reported as errors.
                    lcmdLetturaArs_Art_eCommerce.CommandText = "SELECT ars_art_ecommerce.*, art_ecommerce.stockTradizionale, art_ecommerce.stockEcommerce1, art_ecommerce.stockEcommerce2, art_ecommerce.stockEcommerce3, art_ecommerce.stockResiduo, art_ecommerce.art_physical_store_stock_id From ars_art_ecommerce LEFT JOIN art_ecommerce ON (ars_art_ecommerce.arsArticolo = art_ecommerce.artCodString) WHERE (ars_art_ecommerce.ars_art_ecommerce_num_ars=?)"
                    ' OleDb binds "?" placeholders by position, so the parameter name has no
                    ' effect.
                    Dim lpmstrNumArs = New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Integer)
                    lpmstrNumArs.Value = lintNumArs_Art_Ecommerce
                    lcmdLetturaArs_Art_eCommerce.Parameters.Add(lpmstrNumArs)
                    SyncWorker.ReportProgress(1, New clsBgwProgress("Lettura elemento da elaborare..."))

                    Using ladpLettura = New OleDb.OleDbDataAdapter(lcmdLetturaArs_Art_eCommerce)
                        Using dstRigheDaElaborare = New System.Data.DataSet
                            ' The whole batch is loaded into memory before the loop, so the
                            ' deletes inside the loop do not disturb the rows being iterated.
                            ladpLettura.Fill(dstRigheDaElaborare, "tabVociOrdine")

                            Using lcmdDeleteArs_Art_eCommerce = New OleDb.OleDbCommand
                                lcmdDeleteArs_Art_eCommerce.Connection = oADOConn
                                ' One command is prepared once and reused for every row, with only
                                ' the Guid value changing per row.
                                lcmdDeleteArs_Art_eCommerce.CommandText = "DELETE FROM ars_art_ecommerce WHERE ars_art_ecommerce_id=?"
                                Dim lpmstrIdArs_Art_eCommerce As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Guid)
                                lcmdDeleteArs_Art_eCommerce.Parameters.Add(lpmstrIdArs_Art_eCommerce)

                                Using lcmUpdateStockArs_Art_eCommerce = New OleDb.OleDbCommand
                                    lcmUpdateStockArs_Art_eCommerce.Connection = oADOConn
                                    ' Parameters are bound in the order they are added below:
                                    ' NewStock1 to stockEcommerce1, NewStock2 to stockEcommerce2,
                                    ' NewStock3 to stockEcommerce3, NewStockResiduo to
                                    ' stockResiduo, and CodArticolo to artCodString. The shared
                                    ' "@p1" name does not matter because binding is by position.
                                    lcmUpdateStockArs_Art_eCommerce.CommandText = "UPDATE art_ecommerce SET art_ecommerce.stockEcommerce1 = ?, art_ecommerce.stockEcommerce2=?, art_ecommerce.stockEcommerce3=?, art_ecommerce.stockResiduo=? WHERE artCodString=?"
                                    Dim lpmstrCodArticolo As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.VarWChar)
                                    Dim lpmstrNewStock1 As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Decimal)
                                    Dim lpmstrNewStock2 As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Decimal)
                                    Dim lpmstrNewStock3 As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Decimal)
                                    Dim lpmstrNewStockResiduo As New OleDb.OleDbParameter("@p1", OleDb.OleDbType.Decimal)

                                    ' Declared outside the loop, so if the Try below fails for a
                                    ' row, that row's report carries the previous row's code and
                                    ' description.
                                    Dim ls_ArtCodString As String = String.Empty
                                    Dim ls_DesArticolo As String = String.Empty
                                    lcmUpdateStockArs_Art_eCommerce.Parameters.AddRange(New OleDb.OleDbParameter() {lpmstrNewStock1, lpmstrNewStock2, lpmstrNewStock3, lpmstrNewStockResiduo, lpmstrCodArticolo})

                                    For Each drRigaVociOrdine As DataRow In dstRigheDaElaborare.Tables(0).Rows
                                        ' Exiting here leaves the rest of the batch unprocessed.
                                        ' The Using blocks still dispose the commands and the
                                        ' connection.
                                        If mballElaborazioneStop = True Then Exit Sub

                                        lpmstrIdArs_Art_eCommerce.Value = drRigaVociOrdine.Item("ars_art_ecommerce_id")
                                        ' The queue row is removed before its stock figures are
                                        ' read, so each row read in this batch is attempted once,
                                        ' whatever happens below.
                                        lcmdDeleteArs_Art_eCommerce.ExecuteNonQuery()

                                                ' Decimal.MinValue means "not read" for the checks
                                                ' further down.
                                                Dim ln_Stock1 As Decimal = Decimal.MinValue
                                                Dim ln_Stock2 As Decimal = Decimal.MinValue
                                                Dim ln_Stock3 As Decimal = Decimal.MinValue
                                                Dim ln_StockResiduo As Decimal = Decimal.MinValue

                                                Try
                                                    ls_ArtCodString = drRigaVociOrdine.Item("idArticolo").ToString
                                                    ls_DesArticolo = drRigaVociOrdine.Item("Descrizione").ToString
                                                Catch ex As Exception
                                                End Try

                                                Try
                                                    ' The variable names do not match the columns.
                                                    ' ln_Stock1 holds stockTradizionale, ln_Stock2 holds
                                                    ' stockEcommerce1 and ln_Stock3 holds stockResiduo.
                                                    ' CDec throws on DBNull, so a missing join row ends
                                                    ' up in the Catch.
                                                    ln_Stock1 = CDec(drRigaVociOrdine.Item("stockTradizionale"))
                                                    ln_Stock2 = CDec(drRigaVociOrdine.Item("stockEcommerce1"))
                                                    ln_Stock3 = CDec(drRigaVociOrdine.Item("stockResiduo"))
                                                Catch ex As Exception
                                                    lbgwProgress = New clsBgwProgress("Impossibile aggiornare lo stock dell'articolo")
                                                    lbgwProgress.idArticolo = ls_ArtCodString
                                                    lbgwProgress.desArticolo = ls_DesArticolo
                                                    lbgwProgress.risultato = "ERRORE"
                                                    lbgwProgress.ex = ex
                                                    SyncWorker.ReportProgress(99, lbgwProgress)
                                                    Continue For
                                                End Try

                                                Try
                                                    ' stockEcommerce3 is the residual. If it is NULL or
                                                    ' cannot be converted, it counts as 0, which sends
                                                    ' the row down the first branch.
                                                    ln_StockResiduo = CDec(drRigaVociOrdine.Item("stockEcommerce3"))
                                                Catch ex As Exception
                                                    ln_StockResiduo = 0
                                                End Try

                                                SyncWorker.ReportProgress(1, New clsBgwProgress("Aggiornamento stock articolo... - " & ls_ArtCodString))
                                                Dim lrisIt As clsRisultatoOperazione = Nothing
                                                ' With no positive residual, the three figures go
                                                ' out as read. With a positive residual, they are
                                                ' combined into one figure and the other two are
                                                ' sent as 0.
                                                If ln_StockResiduo <= 0 Then

                                                    If ln_Stock3 > Decimal.MinValue AndAlso ln_Stock1 > Decimal.MinValue AndAlso ln_Stock2 > Decimal.MinValue Then
                                                        lpmstrNewStock1.Value = ln_Stock1
                                                        lpmstrNewStock2.Value = ln_Stock2
                                                        lpmstrNewStockResiduo.Value = ln_Stock3
                                                        Try
                                                            ' CType to Guid throws on a NULL
                                                            ' art_physical_store_stock_id. lrisIt is then still
                                                            ' Nothing, so the report below uses KO_AncoraInCoda.
                                                            lrisIt = AggiornaStockArticolo(CType(drRigaVociOrdine.Item("art_physical_store_stock_id"), Guid), ln_Stock1, ln_Stock2, ln_Stock3)
                                                        Catch ex As Exception
                                                            lbgwProgress = New clsBgwProgress("Impossibile aggiornare lo stock dell'articolo")
                                                            lbgwProgress.idArticolo = ls_ArtCodString
                                                            lbgwProgress.desArticolo = ls_DesArticolo
                                                            lbgwProgress.risultato = If((lrisIt Is Nothing), "KO_AncoraInCoda", lrisIt.portalResult)
                                                            lbgwProgress.ex = ex
                                                            SyncWorker.ReportProgress(99, lbgwProgress)
                                                        End Try
                                                    End If

                                                Else
                                                    If ln_Stock3 > Decimal.MinValue AndAlso ln_Stock1 > Decimal.MinValue AndAlso ln_Stock2 > Decimal.MinValue Then
                                                        ' Combined figure is stockTradizionale +
                                                        ' stockResiduo - stockEcommerce1 - residual
                                                        ' (stockEcommerce3). For
                                                        ' example 10 + 5 - 3 - 4 = 8. A negative result is
                                                        ' clamped, so 2 + 0 - 5 - 1 = -4 is sent as 0.
                                                        Dim ln_StockTotalEsp As Decimal = ln_Stock1 + ln_Stock3 - ln_Stock2
                                                        ln_StockTotalEsp = ln_StockTotalEsp - ln_StockResiduo
                                                        If ln_StockTotalEsp < 0 Then
                                                            ln_StockTotalEsp = 0
                                                        End If
                                                        ' Only this branch changes stockEcommerce1,
                                                        ' stockEcommerce2 and stockResiduo to figures other
                                                        ' than the ones read: the combined figure, 0 and 0.
                                                        lpmstrNewStock1.Value = ln_StockTotalEsp
                                                        lpmstrNewStock2.Value = 0D
                                                        lpmstrNewStockResiduo.Value = 0D
                                                        Try
                                                            lrisIt = AggiornaStockArticolo(CType(drRigaVociOrdine.Item("art_physical_store_stock_id"), Guid), ln_StockTotalEsp, 0, 0)
                                                        Catch ex As Exception
                                                            lbgwProgress = New clsBgwProgress("Impossibile aggiornare lo stock dell'articolo")
                                                            lbgwProgress.idArticolo = ls_ArtCodString
                                                            lbgwProgress.desArticolo = ls_DesArticolo
                                                            lbgwProgress.risultato = If((lrisIt Is Nothing), "KO_AncoraInCoda", lrisIt.portalResult)
                                                            lbgwProgress.ex = ex
                                                            SyncWorker.ReportProgress(99, lbgwProgress)
                                                        End Try
                                                    End If
                                                End If

                                                ' A call that threw has been reported above, and the
                                                ' row is left as it is.
                                                If lrisIt Is Nothing Then Continue For
                                                ' statoLavoro carries portalResult, and
                                                ' AggiornaProgress logs that value as the record's
                                                ' risultato.
                                                lbgwProgress = New clsBgwProgress(ls_ArtCodString, ls_DesArticolo, lrisIt.portalResult)
                                                lbgwProgress.statoLavoro = lrisIt.portalResult
                                                SyncWorker.ReportProgress(99, lbgwProgress)

                                                ' The row keeps the figures sent to the portal, with the
                                                ' residual as read.
                                                lpmstrNewStock3.Value = ln_StockResiduo
                                                ' arsArticolo is the join key, so it matches the
                                                ' artCodString of the art_ecommerce row being
                                                ' updated.
                                                lpmstrCodArticolo.Value = drRigaVociOrdine.Item("arsArticolo")
                                                Try
                                                    ' A failed write-back is ignored and the loop moves
                                                    ' on to the next row.
                                                    lcmUpdateStockArs_Art_eCommerce.ExecuteNonQuery()
                                                Catch ex As Exception
                                                End Try
                                    Next
                                    ' Sent after the loop even when rows were processed, so the
                                    ' labels show this message at the end of every completed
                                    ' batch.
                                    SyncWorker.ReportProgress(1, New clsBgwProgress("Non ci sono movimenti da processare !"))
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Every failure maps to portalResult KO_AncoraInCoda instead of an exception, with the
    ''' exception attached where there is one. That covers building or sending the request, a blank
    ''' reply, a reply that is not valid JSON and a reply of null.
    ''' </summary>
    Private Function AggiornaStockArticolo(ByVal idArticolo As Guid, ByVal stock1 As Decimal, ByVal stock2 As Decimal, ByVal stockResiduo As Decimal) As clsRisultatoOperazione
        Dim lJsResult As String = String.Empty
        Dim lris As clsRisultatoOperazione = Nothing
        Try
            ' Any exception from building the request or from aggiorna is caught here. After this
            ' point, a result always comes back instead of an exception.
            Dim lobj As New clsS_Articolo_updateStock(idArticolo, stock1, stock2, stockResiduo)
            lJsResult = lobj.aggiorna
        Catch ex As Exception
            lris = New clsRisultatoOperazione
            lris.portalResult = "KO_AncoraInCoda"
            lris.ex = ex
            Return lris
        End Try

        If String.IsNullOrWhiteSpace(lJsResult) = True Then
            lris = New clsRisultatoOperazione
            lris.portalResult = "KO_AncoraInCoda"
            Return lris
        End If

        Try
            lris = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsRisultatoOperazione)(lJsResult)
        Catch ex As Exception
            lris = New clsRisultatoOperazione
            lris.portalResult = "KO_AncoraInCoda"
            lris.ex = ex
            Return lris
        End Try
        ' DeserializeObject gives Nothing for a JSON null reply. This line turns that into a
        ' queued-again result with no exception attached.
        Return If(lris, New clsRisultatoOperazione With {.portalResult = "KO_AncoraInCoda"})
    End Function

    ''' <summary>
    ''' Lets AggiornaProgress call itself on the UI thread through Invoke when a caller is on
    ''' another thread.
    ''' </summary>
    Private Delegate Sub ProgressCallback(ByVal oProgress As clsBgwProgress)
    Private Sub AggiornaProgress(oProgress As clsBgwProgress)
        Try
            ' ProgressChanged is raised on the UI thread, so calls from there go straight to the
            ' Else branch. The Invoke path covers callers on other threads.
            If Me.InvokeRequired Then
                Dim d As New ProgressCallback(AddressOf AggiornaProgress)
                Me.Invoke(d, New Object() {oProgress})
            Else
                ' Builds one log record per item result. The exception text, if any, goes into
                ' logEsteso so that risultato stays a short value.
                Dim lecLog As New eComSyncDb.syncDb.ecLog(Me.Session)
                lecLog.idArticolo = oProgress.idArticolo
                lecLog.descrizione = oProgress.desArticolo
                lecLog.risultato = oProgress.statoLavoro
                If oProgress.ex IsNot Nothing Then
                    lecLog.logEsteso = oProgress.ex.ToString
                End If
                lecLog.Save()
                ' The record is added to LogEntries and the list is reloaded so the saved entry
                ' shows up without a separate refresh.
                LogEntries.Add(lecLog)
                LogEntries.Reload()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ExitButton_Click(ByVal as_Sender As Object, ByVal ae_e As EventArgs) Handles ExitButton.Click
        ' Both timers are stopped first so no new run can start while the loop waits.
        RefreshTimer.Enabled = False
        EnableTimer.Enabled = False
        Do While SyncWorker.IsBusy
            ' BackgroundWorker clears IsBusy in a completion step posted to this UI thread, so
            ' without DoEvents the loop could never see the worker finish.
            Application.DoEvents()
        Loop
        Application.Exit()
    End Sub

    Private Sub EnableTimer_Tick(as_Sender As Object, ae_e As EventArgs) Handles EnableTimer.Tick
        ' Turns itself off so it runs only once. RefreshTimer is switched on only if the licence
        ' check passes.
        EnableTimer.Enabled = False
        If LicenseManager.HasFeatureFlag512() = False Then
            XtraMessageBox.Show("Licenza Invalida.", "Licensing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        RefreshTimer.Enabled = True
    End Sub

    Private Sub PauseButton_Click(as_Sender As Object, ae_e As EventArgs) Handles PauseButton.Click
        ' Pausing takes effect at the next queue row of a running batch. Resuming lets
        ' RefreshTimer start new runs again.
        mballElaborazioneStop = Not mballElaborazioneStop
        AggiornaStatoEsecuzione()
    End Sub

    Private Sub AggiornaStatoEsecuzione()
        If mballElaborazioneStop = True Then
            PauseButton.ImageOptions.SvgImage = EmbeddedResources.basic_triangle_right_solid
            PauseButton.Text = "Start"
            ' Stopping the timer prevents new runs, and the flag ends the current one.
            RefreshTimer.Enabled = False
        Else
            PauseButton.Text = "Stop"
            PauseButton.ImageOptions.SvgImage = EmbeddedResources.width_96x96
            RefreshTimer.Enabled = True
        End If
    End Sub

#End Region

End Class
