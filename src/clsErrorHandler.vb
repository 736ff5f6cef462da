Imports System.IO
Imports DevExpress.XtraEditors

Namespace synoTro

    ''' <summary>
    ''' Appends an error entry (time, title, detail, exception) to a log file in the application
    ''' data folder, and with handleError(True) also shows it to the user.
    ''' </summary>
    Public NotInheritable Class clsErrorHandler

        Private ReadOnly _title As String
        Private ReadOnly _ex As Exception
        Private ReadOnly _detail As String

        ''' <summary>
        ''' The log's name; the entry goes to that name with a .log extension.
        ''' </summary>
        Public Property Log As String = "errori"

        Public Sub New(ByVal title As String, ByVal ex As Exception, Optional ByVal detail As String = "")
            _title = title
            _ex = ex
            _detail = detail
        End Sub

        Public Function GetLogFilePath() As String
            Return Path.Combine(AppPaths.GetAppDataPath(String.Empty), Log & ".log")
        End Function

        Public Sub handleError(ByVal show As Boolean)
            handleErrorSilently()
            If show Then
                XtraMessageBox.Show(String.Join(Environment.NewLine, {_detail, If(_ex Is Nothing, String.Empty, _ex.Message)}).Trim(), _title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        Public Sub handleErrorSilently()
            Dim logFile As String = GetLogFilePath()
            Directory.CreateDirectory(Path.GetDirectoryName(logFile))
            File.AppendAllText(logFile, String.Format("{0:s}" & vbTab & "{1}" & vbTab & "{2}" & vbTab & "{3}{4}", DateTime.Now, _title, _detail, _ex, Environment.NewLine))
        End Sub

    End Class

End Namespace
