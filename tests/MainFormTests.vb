Imports Mono.Data.Sqlite

''' <summary>
''' Each test builds its own shop file and main form and drives the form's handlers through Harness;
''' parallel runs are turned off there, so these tests never share settings at the same time.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' The store stock ids put in the last column of the A1 and B1 art_ecommerce rows, so the tests
    ''' can match the idArticolo of each update the portal receives.
    ''' </summary>
    Private Shared ReadOnly StockA As Guid = Guid.NewGuid()
    Private Shared ReadOnly StockB As Guid = Guid.NewGuid()

    ''' <summary>
    ''' Batch 7 queues A and B, which have stock (B with a residual), D, which has stock but no
    ''' store stock id, and C, which has no art_ecommerce row; batch 3 waits for a later pass.
    ''' </summary>
    Private Shared Function QueuedShop() As SqliteConnection
        ' The five queue rows are why the pause test counts 5, and D1's NULL last column is its
        ' missing store stock id.
        Return NewShop(
            String.Format("INSERT INTO art_ecommerce VALUES ('A1', 10, 3, 0, 0, 5, '{0}'), ('B1', 4, 1, 0, 1, 2, '{1}'), ('D1', 1, 1, 0, 0, 1, NULL)", StockA, StockB),
            String.Format("INSERT INTO ars_art_ecommerce VALUES ('{0}', 7, 'A1', 'A1', 'Articolo A'), ('{1}', 7, 'D1', 'D1', 'Articolo D'), ('{2}', 7, 'B1', 'B1', 'Articolo B'), ('{3}', 7, 'C1', 'C1', 'Articolo C'), ('{4}', 3, 'A1', 'A1', 'Articolo A')", Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()))
    End Function

    ''' <summary>
    ''' Texts of every cell in one grid row; the first cell is the dadLog column, which the tests
    ''' drop with Skip(1).
    ''' </summary>
    Private Shared Function GridRow(ByVal form As MainForm, ByVal index As Integer) As String()
        Return form.GridControl.Items(index).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()
    End Function

    <Fact>
    Public Sub SyncPass_SendsTheBatchToThePortalAndLogsEachArticleNewestFirst()
        Using shop As SqliteConnection = QueuedShop(), form As MainForm = NewMainForm()
            ' Counted before the pass, so only the entries it adds are compared: four, one for
            ' each batch 7 row (A, D, B, C).
            Dim logged As Integer = form.LogEntries.Count
            Using portal As PortalServer = StartPortal()
                RunPass(form)

                ' Updates keep arrival order: A then B, while D and C never reach the portal.
                Assert.Equal({StockA, StockB}, portal.Updates.Select(Function(u) CType(u("idArticolo"), Guid)))
                ' B's residual of 1 publishes one figure: 4 + 2 - 1 - 1.
                Assert.Equal({10D, 3D, 5D, 4D, 0D, 0D}, portal.Updates.SelectMany(Function(u) {CDec(u("stock1")), CDec(u("stock2")), CDec(u("stockResiduo"))}))
            End Using
            ' Each row gives its four stored figures: A1 stores 10 3 0 5 as sent, and B1 stores 4
            ' 0 1 0, its residual of 1 kept as the third figure.
            Assert.Equal("10 3 0 5 4 0 1 0", CStr(Scalar(shop, "SELECT group_concat(stockEcommerce1 || ' ' || stockEcommerce2 || ' ' || stockEcommerce3 || ' ' || stockResiduo, ' ') FROM art_ecommerce WHERE artCodString IN ('A1', 'B1')")))
            ' Every batch 7 row leaves the queue, the failed C and D rows included; only batch 3's
            ' row remains.
            Assert.Equal(0L, Scalar(shop, "SELECT COUNT(*) FROM ars_art_ecommerce WHERE ars_art_ecommerce_num_ars = 7"))
            Assert.Equal(1L, Scalar(shop, "SELECT COUNT(*) FROM ars_art_ecommerce"))
            Assert.Equal(logged + 4, form.LogEntries.Count)
            Assert.Equal({"dadLog", "idArticolo", "Descrizione", "risultato"}, form.GridControl.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text))
            ' Newest first: the queue's insert order A, D, B, C appears reversed, so C is row 0
            ' and A is row 3.
            Assert.Equal({"C1", "Articolo C", "Impossibile aggiornare lo stock dell'articolo"}, GridRow(form, 0).Skip(1))
            Assert.Equal({"B1", "Articolo B", "OK"}, GridRow(form, 1).Skip(1))
            Assert.Equal({"D1", "Articolo D", "Impossibile aggiornare lo stock dell'articolo"}, GridRow(form, 2).Skip(1))
            Assert.Equal({"A1", "Articolo A", "OK"}, GridRow(form, 3).Skip(1))
            ' The highest Oid is the last entry written, which is C's failure.
            Dim errore As eComSyncDb.syncDb.ecLog = form.LogEntries.Cast(Of eComSyncDb.syncDb.ecLog)().OrderBy(Function(l) l.Oid).Last()
            Assert.Contains("InvalidCastException", errore.logEsteso)
            Assert.Equal(ResourceStrings.LookupString(-270337924), form.StatusLabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SyncPass_WithThePortalStoppedLogsStillQueued()
        Using shop As SqliteConnection = QueuedShop(), form As MainForm = NewMainForm()
            ' Its probe listener is stopped before it returns, so nothing answers at the named
            ' port and every send fails.
            SetPortalOnFreePort()

            RunPass(form)

            ' Rows 1 and 3 are B and A in the same newest-first order, and cell 3 is the risultato
            ' column.
            Assert.Equal({"KO_AncoraInCoda", "KO_AncoraInCoda"}, {GridRow(form, 1)(3), GridRow(form, 3)(3)})
            Assert.Equal(ResourceStrings.LookupString(-270337940), form.DetailLabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SyncPass_OnAnEmptyQueueSendsAndLogsNothing()
        ' Schema only, so batch 7 has no queued rows.
        Using shop As SqliteConnection = NewShop(), form As MainForm = NewMainForm()
            Using portal As PortalServer = StartPortal()
                Dim logged As Integer = form.LogEntries.Count

                RunPass(form)

                Assert.Empty(portal.Updates)
                Assert.Equal(logged, form.LogEntries.Count)
                Assert.Equal(ResourceStrings.LookupString(-270337924), form.StatusLabel.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PauseButton_TogglesTheRefreshAndStopsARunningPassAtItsNextRow()
        Using shop As SqliteConnection = QueuedShop(), form As MainForm = NewMainForm()
            Using portal As PortalServer = StartPortal()
                Raise(form, "PauseButton_Click")
                ' Kept to check at the end that resuming swaps the button's image.
                Dim paused As DevExpress.Utils.Svg.SvgImage = form.PauseButton.ImageOptions.SvgImage
                Assert.Equal("Start", form.PauseButton.Text)
                Assert.False(form.RefreshTimer.Enabled)

                ' The tick is raised directly although the timer is off; with the pause set
                ' nothing reaches the portal and all five queue rows remain.
                RunPass(form)

                Assert.Empty(portal.Updates)
                Assert.Equal(5L, Scalar(shop, "SELECT COUNT(*) FROM ars_art_ecommerce"))

                Raise(form, "PauseButton_Click")
                Assert.Equal("Stop", form.PauseButton.Text)
                Assert.True(form.RefreshTimer.Enabled)
                Assert.NotSame(paused, form.PauseButton.ImageOptions.SvgImage)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ExitButton_StopsTheTimersAndWaitsForTheRunningPass()
        Using shop As SqliteConnection = QueuedShop(), form As MainForm = NewMainForm()
            Using portal As PortalServer = StartPortal()
                ' Both timers are switched on before the tick starts a pass, which runs on without
                ' being waited for.
                form.RefreshTimer.Enabled = True
                form.EnableTimer.Enabled = True
                Raise(form, "RefreshTimer_Tick")

                Raise(form, "ExitButton_Click")

                Assert.False(form.SyncWorker.IsBusy)
                Assert.False(form.RefreshTimer.Enabled)
                Assert.False(form.EnableTimer.Enabled)
                ' Two updates mean the pass had sent A and B by the time ExitButton_Click
                ' returned.
                Assert.Equal(2, portal.Updates.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Minimising_GoesToTheTrayWithABalloonAndDoubleClickRestores()
        Using form As MainForm = NewMainForm()
            form.WindowState = FormWindowState.Minimized
            ' The handler reads the minimised state set just above; it is raised directly rather
            ' than through a real resize.
            Raise(form, "MainForm_Resize")

            Assert.False(form.ShowInTaskbar)
            Assert.Equal("Il motore di sincronizzazione è in esecuzione in background.", form.TrayIcon.BalloonTipTitle)
            Assert.Equal(ToolTipIcon.Info, form.TrayIcon.BalloonTipIcon)

            Raise(form, "TrayIcon_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
            ' Resize is raised again after the double-click, as a real restore would, before the
            ' window state and taskbar are checked.
            Raise(form, "MainForm_Resize")

            Assert.Equal(FormWindowState.Normal, form.WindowState)
            Assert.True(form.ShowInTaskbar)
        End Using
    End Sub

End Class
