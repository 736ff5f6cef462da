' Entry point that prepares the process in a fixed order: visual styles, the Chilkat bundle
' unlock, the XPO default data layer on a local SQLite file, two logging statements, then the
' license check and the main form. Each stage's exceptions are caught and passed to the error
' handler instead of escaping Main. The database stage either creates the file or upgrades the
' schema when the running version is newer than the stored one. Only after that does it install
' XpoDefault.DataLayer, with auto-creation off.
Imports eComSyncDb
Imports DevExpress.Xpo
Imports System.IO

Friend NotInheritable Class Bootstrapper

    <STAThread()>
    Public Shared Sub Main()

        Try
            Call SetupVisualStyles()
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler(ResourceStrings.LookupString(-270341950), ex, ResourceStrings.LookupString(-270341918))
            err.handleError(True)
        End Try

        Try
            Call UnlockChilkat()
        Catch exFile As FileNotFoundException
            If DevExpress.XtraEditors.XtraMessageBox.Show(ResourceStrings.LookupString(-270341778), ResourceStrings.LookupString(-270340479), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
                Try
                    Process.Start(ResourceStrings.LookupString(-270340413))
                Catch exStart As Exception
                    Dim err As New synoTro.clsErrorHandler(ResourceStrings.LookupString(-270340340), exStart)
                    err.handleError(True)
                End Try
            End If
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler(ResourceStrings.LookupString(-270340313), ex, ResourceStrings.LookupString(-270340279))
            err.handleError(True)
        End Try

        Try
            Call SetupXpoDefaultDB()
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler(ResourceStrings.LookupString(-270340204), ex, ResourceStrings.LookupString(-270340162))
            err.handleError(True)
        End Try

        Try
            Call ToggleDataBaseLogging()
        Catch
        End Try

        Try
            Call StartApplication()
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler("Errore", ex)
            err.handleError(True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs two fixed SQL statements from resources on a default Session, so it relies on
    ''' SetupXpoDefaultDB having set XpoDefault.DataLayer. Failures are swallowed here and again in
    ''' Main.
    ''' </summary>
    Private Shared Sub ToggleDataBaseLogging()

        Try
            Using session As New Session()
                session.ExecuteNonQuery(ResourceStrings.LookupString(-270341065))
                session.ExecuteNonQuery(ResourceStrings.LookupString(-270341007))
            End Using
        Catch
        End Try

    End Sub

    Private Shared Sub SetupVisualStyles()

        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

    End Sub

    ''' <summary>
    ''' If ManageDBConnection returns False, the data layer is left unset. If it throws, the error
    ''' is reported and the data layer is still installed.
    ''' </summary>
    Private Shared Sub SetupXpoDefaultDB()
        Dim cnn As String = DatabaseLocation.GetConnectionString()

        Try
            If Not ManageDBConnection(cnn) Then
                Exit Sub
            End If
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler("Errore", ex)
            err.handleError(True)
        End Try

        ' AutoCreateOption.None expects the schema to exist already, because creation and upgrades
        ' happen only in ManageDBConnection.
        XpoDefault.DataLayer = XpoDefault.GetDataLayer(cnn, DB.AutoCreateOption.None)
        XpoDefault.Session = Nothing

    End Sub

    Private Shared Function ManageDBConnection(ByRef cnn As String) As Boolean

        If Not System.IO.File.Exists(DatabaseLocation.GetDatabaseFile()) Then
            Try
                CreateDatabase(cnn)
                ManageDBConnection = True
            Catch ex As Exception

                Dim err As synoTro.clsErrorHandler
                err = New synoTro.clsErrorHandler("Errore di Sistema", ex, "")
                err.handleError(True)

                ManageDBConnection = False

            End Try
        Else

            Dim storedVersion As New VersionInfo()

            ' Version.Parse sits outside the inner Try, so an unparsable version throws to
            ' SetupXpoDefaultDB's handler, and the data layer is then installed without an
            ' upgrade.
            If Version.Parse(VersionInfo.FormatFullVersion()) > Version.Parse(storedVersion.GetVersionText()) Then

                Try

                    Using dataLayer As IDataLayer = XpoDefault.GetDataLayer(cnn, DB.AutoCreateOption.DatabaseAndSchema)

                        Using uow As New Session(dataLayer)

                            ' Updates the tables for the persistent classes in the assembly that
                            ' holds syncDb.BASE_ALL, then writes XPO's object-type records.
                            uow.UpdateSchema(GetType(syncDb.BASE_ALL).Assembly)

                            uow.CreateObjectTypeRecords()

                        End Using

                    End Using

                    Try
                        ' The version is saved only after the schema update succeeds, so a failed
                        ' update is tried again on the next start. A failure to save is ignored.
                        Call VersionInfo.SaveVersion()
                    Catch

                    End Try

                Catch ex As Exception

                    Dim err As New synoTro.clsErrorHandler("Errore di Sistema", ex, "")
                    err.handleError(True)

                End Try

            End If

            ManageDBConnection = True

        End If

    End Function

    ''' <summary>
    ''' If the file already exists the user is asked. No returns without creating anything; Yes
    ''' moves the old file to the Recycle Bin before a new database and schema are built.
    ''' </summary>
    Friend Shared Sub CreateDatabase(ByVal cnn As String)

        'Crea la directory se non esiste
        If Not Directory.Exists(DatabaseLocation.GetDataDirectory()) Then
            Directory.CreateDirectory(DatabaseLocation.GetDataDirectory())
        End If

        If System.IO.File.Exists(DatabaseLocation.GetDatabaseFile()) Then
            If DevExpress.XtraEditors.XtraMessageBox.Show("Database Locale già Esistente. Ricrearlo?", "Errore Database Locale", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Stop) = System.Windows.Forms.DialogResult.Yes Then
                ' Rimuove il file
                My.Computer.FileSystem.DeleteFile(DatabaseLocation.GetDatabaseFile(), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            Else
                Exit Sub
            End If
        End If

        Using dataLayer As IDataLayer = XpoDefault.GetDataLayer(cnn, DB.AutoCreateOption.DatabaseAndSchema)

            Using uow As New Session(dataLayer)

                uow.UpdateSchema(GetType(syncDb.BASE_ALL).Assembly)

                uow.CreateObjectTypeRecords()

            End Using

        End Using

    End Sub

    Private Shared Sub StartApplication()

        ' The checker is built after Initialize and reads LicenseManager.LicenseFilePath when it
        ' is constructed.
        LicenseManager.Initialize()

        Dim status As LicenseResult
        Dim checker As New LicenseChecker(AppPaths.GetDatabaseName(), LicenseManager.LicenseFilePath)

        Try
            status = checker.Verify(20UI, 5UI, True, False)
        Catch ex As Exception
            Dim err As New synoTro.clsErrorHandler("Errore", ex)
            err.handleError(True)
        End Try

        ' Only a Trial result shows a notice; every other status goes on to the main form without
        ' one.
        If status = LicenseResult.Trial Then
            DevExpress.XtraEditors.XtraMessageBox.Show(ResourceStrings.LookupString(-270340730), ResourceStrings.LookupString(-270343655), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
        End If

        ' Reports when a server is stored but the database directory chosen by AppPaths is
        ' missing.
        If Not Directory.Exists(AppPaths.GetDatabaseDirectory()) AndAlso Not String.IsNullOrWhiteSpace(AppPaths.GetStoredServer()) Then
            Dim err As New synoTro.clsErrorHandler(ResourceStrings.LookupString(-270343648), Nothing, ResourceStrings.LookupString(-270343616))
            err.handleError(True)
        End If

        ' Runs the message loop until MainForm closes, after which Main returns.
        System.Windows.Forms.Application.Run(New MainForm())

    End Sub

    ''' <summary>
    ''' A False unlock result is only logged silently, and any exception raised inside the Try is
    ''' discarded.
    ''' </summary>
    Private Shared Sub UnlockChilkat()

        Try
            Dim myXpoProvider As New Chilkat.Global()
            Dim success As Boolean = myXpoProvider.UnlockBundle("CHILKAT_UNLOCK_CODE")

            If (success <> True) Then
                Dim err As New synoTro.clsErrorHandler("Errore", Nothing, "Bundle non inizializzato correttamente. Stampa Label e stampa documenti non funzionerà")
                err.handleErrorSilently()
            End If
        Catch
        End Try

    End Sub

End Class
