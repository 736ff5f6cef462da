Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.LogoBox = New System.Windows.Forms.PictureBox()
        Me.EnableTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SyncWorker = New System.ComponentModel.BackgroundWorker()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LayoutControl = New DevExpress.XtraLayout.LayoutControl()
        Me.PauseButton = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl = New DevExpress.XtraGrid.GridControl()
        Me.LogEntries = New DevExpress.Xpo.XPCollection(Me.components)
        Me.Session = New DevExpress.Xpo.Session(Me.components)
        Me.GridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DateColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ArticleIdColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DescriptionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ExitButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DetailLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RootGroup = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LogoItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.HeaderItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.StatusItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.DetailItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.GridItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ExitItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.PauseItem = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl.SuspendLayout()
        CType(Me.GridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogEntries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Session, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RootGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExitItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PauseItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrayIcon
        '
        Me.TrayIcon.Icon = CType(resources.GetObject("nfyMain.Icon"), System.Drawing.Icon)
        Me.TrayIcon.Text = "E-Commerce sincronizzatore"
        Me.TrayIcon.Visible = True
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Location = New System.Drawing.Point(12, 12)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(712, 26)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label1"
        '
        'LogoBox
        '
        Me.LogoBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoBox.Image = EmbeddedResources.web_merce_96
        Me.LogoBox.Location = New System.Drawing.Point(12, 42)
        Me.LogoBox.Name = "LogoBox"
        Me.LogoBox.Size = New System.Drawing.Size(100, 39)
        Me.LogoBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.LogoBox.TabIndex = 4
        Me.LogoBox.TabStop = False
        '
        'EnableTimer
        '
        Me.EnableTimer.Interval = 1000
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 60000
        '
        'SyncWorker
        '
        Me.SyncWorker.WorkerReportsProgress = True
        Me.SyncWorker.WorkerSupportsCancellation = True
        '
        'StatusLabel
        '
        Me.StatusLabel.AllowHtmlString = True
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 85)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(12, 16)
        Me.StatusLabel.StyleController = Me.LayoutControl
        Me.StatusLabel.TabIndex = 6
        Me.StatusLabel.Text = "_"
        '
        'LayoutControl
        '
        Me.LayoutControl.Controls.Add(Me.PauseButton)
        Me.LayoutControl.Controls.Add(Me.GridControl)
        Me.LayoutControl.Controls.Add(Me.ExitButton)
        Me.LayoutControl.Controls.Add(Me.StatusLabel)
        Me.LayoutControl.Controls.Add(Me.DetailLabel)
        Me.LayoutControl.Controls.Add(Me.HeaderLabel)
        Me.LayoutControl.Controls.Add(Me.LogoBox)
        Me.LayoutControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl.Name = "LayoutControl1"
        Me.LayoutControl.Root = Me.RootGroup
        Me.LayoutControl.Size = New System.Drawing.Size(736, 441)
        Me.LayoutControl.TabIndex = 9
        Me.LayoutControl.Text = "LayoutControl1"
        '
        'PauseButton
        '
        Me.PauseButton.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PauseButton.Appearance.Options.UseBackColor = True
        Me.PauseButton.ImageOptions.SvgImage = EmbeddedResources.basic_triangle_right_solid
        Me.PauseButton.Location = New System.Drawing.Point(12, 395)
        Me.PauseButton.Name = "PauseButton"
        Me.PauseButton.Size = New System.Drawing.Size(354, 34)
        Me.PauseButton.StyleController = Me.LayoutControl
        Me.PauseButton.TabIndex = 9
        Me.PauseButton.Text = "Start "
        '
        'GridControl
        '
        Me.GridControl.DataSource = Me.LogEntries
        Me.GridControl.Location = New System.Drawing.Point(12, 105)
        Me.GridControl.MainView = Me.GridView
        Me.GridControl.Name = "GridControl"
        Me.GridControl.Size = New System.Drawing.Size(712, 286)
        Me.GridControl.TabIndex = 8
        Me.GridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView})
        '
        'LogEntries
        '
        Me.LogEntries.ObjectType = GetType(eComSyncDb.syncDb.ecLog)
        Me.LogEntries.Session = Me.Session
        '
        'GridView
        '
        Me.GridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DateColumn, Me.ArticleIdColumn, Me.DescriptionColumn, Me.StatusColumn})
        Me.GridView.GridControl = Me.GridControl
        Me.GridView.Name = "GridView"
        Me.GridView.OptionsView.ShowGroupPanel = False
        Me.GridView.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.DateColumn, DevExpress.Data.ColumnSortOrder.Descending)})
        '
        'DateColumn
        '
        Me.DateColumn.DisplayFormat.FormatString = "g"
        Me.DateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateColumn.FieldName = "dadLog"
        Me.DateColumn.Name = "DateColumn"
        Me.DateColumn.Visible = True
        Me.DateColumn.VisibleIndex = 0
        Me.DateColumn.Width = 170
        '
        'ArticleIdColumn
        '
        Me.ArticleIdColumn.FieldName = "idArticolo"
        Me.ArticleIdColumn.Name = "ArticleIdColumn"
        Me.ArticleIdColumn.Visible = True
        Me.ArticleIdColumn.VisibleIndex = 1
        Me.ArticleIdColumn.Width = 124
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.FieldName = "Descrizione"
        Me.DescriptionColumn.Name = "DescriptionColumn"
        Me.DescriptionColumn.Visible = True
        Me.DescriptionColumn.VisibleIndex = 2
        Me.DescriptionColumn.Width = 287
        '
        'StatusColumn
        '
        Me.StatusColumn.FieldName = "risultato"
        Me.StatusColumn.Name = "StatusColumn"
        Me.StatusColumn.Visible = True
        Me.StatusColumn.VisibleIndex = 3
        Me.StatusColumn.Width = 99
        '
        'ExitButton
        '
        Me.ExitButton.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ExitButton.Appearance.Options.UseBackColor = True
        Me.ExitButton.ImageOptions.Image = EmbeddedResources.menu_reset_48
        Me.ExitButton.Location = New System.Drawing.Point(370, 395)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(354, 34)
        Me.ExitButton.StyleController = Me.LayoutControl
        Me.ExitButton.TabIndex = 8
        Me.ExitButton.Text = "Esci"
        '
        'DetailLabel
        '
        Me.DetailLabel.AllowHtmlString = True
        Me.DetailLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DetailLabel.Appearance.Options.UseFont = True
        Me.DetailLabel.Location = New System.Drawing.Point(116, 42)
        Me.DetailLabel.Name = "DetailLabel"
        Me.DetailLabel.Size = New System.Drawing.Size(608, 39)
        Me.DetailLabel.StyleController = Me.LayoutControl
        Me.DetailLabel.TabIndex = 7
        Me.DetailLabel.Text = "_"
        '
        'RootGroup
        '
        Me.RootGroup.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.RootGroup.GroupBordersVisible = False
        Me.RootGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LogoItem, Me.HeaderItem, Me.StatusItem, Me.DetailItem, Me.GridItem, Me.ExitItem, Me.PauseItem})
        Me.RootGroup.Name = "Root"
        Me.RootGroup.Size = New System.Drawing.Size(736, 441)
        Me.RootGroup.TextVisible = False
        '
        'LogoItem
        '
        Me.LogoItem.Control = Me.LogoBox
        Me.LogoItem.Location = New System.Drawing.Point(0, 30)
        Me.LogoItem.MaxSize = New System.Drawing.Size(104, 43)
        Me.LogoItem.MinSize = New System.Drawing.Size(104, 43)
        Me.LogoItem.Name = "LogoItem"
        Me.LogoItem.Size = New System.Drawing.Size(104, 43)
        Me.LogoItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LogoItem.TextSize = New System.Drawing.Size(0, 0)
        Me.LogoItem.TextVisible = False
        '
        'HeaderItem
        '
        Me.HeaderItem.Control = Me.HeaderLabel
        Me.HeaderItem.Location = New System.Drawing.Point(0, 0)
        Me.HeaderItem.MinSize = New System.Drawing.Size(24, 24)
        Me.HeaderItem.Name = "HeaderItem"
        Me.HeaderItem.Size = New System.Drawing.Size(716, 30)
        Me.HeaderItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.HeaderItem.TextSize = New System.Drawing.Size(0, 0)
        Me.HeaderItem.TextVisible = False
        '
        'StatusItem
        '
        Me.StatusItem.Control = Me.StatusLabel
        Me.StatusItem.Location = New System.Drawing.Point(0, 73)
        Me.StatusItem.Name = "StatusItem"
        Me.StatusItem.Size = New System.Drawing.Size(716, 20)
        Me.StatusItem.TextSize = New System.Drawing.Size(0, 0)
        Me.StatusItem.TextVisible = False
        '
        'DetailItem
        '
        Me.DetailItem.Control = Me.DetailLabel
        Me.DetailItem.Location = New System.Drawing.Point(104, 30)
        Me.DetailItem.MinSize = New System.Drawing.Size(101, 20)
        Me.DetailItem.Name = "DetailItem"
        Me.DetailItem.Size = New System.Drawing.Size(612, 43)
        Me.DetailItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.DetailItem.TextSize = New System.Drawing.Size(0, 0)
        Me.DetailItem.TextVisible = False
        '
        'GridItem
        '
        Me.GridItem.Control = Me.GridControl
        Me.GridItem.Location = New System.Drawing.Point(0, 93)
        Me.GridItem.Name = "GridItem"
        Me.GridItem.Size = New System.Drawing.Size(716, 290)
        Me.GridItem.TextSize = New System.Drawing.Size(0, 0)
        Me.GridItem.TextVisible = False
        '
        'ExitItem
        '
        Me.ExitItem.Control = Me.ExitButton
        Me.ExitItem.Location = New System.Drawing.Point(358, 383)
        Me.ExitItem.Name = "ExitItem"
        Me.ExitItem.Size = New System.Drawing.Size(358, 38)
        Me.ExitItem.TextSize = New System.Drawing.Size(0, 0)
        Me.ExitItem.TextVisible = False
        '
        'PauseItem
        '
        Me.PauseItem.Control = Me.PauseButton
        Me.PauseItem.Location = New System.Drawing.Point(0, 383)
        Me.PauseItem.Name = "PauseItem"
        Me.PauseItem.Size = New System.Drawing.Size(358, 38)
        Me.PauseItem.TextSize = New System.Drawing.Size(0, 0)
        Me.PauseItem.TextVisible = False
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(736, 441)
        Me.Controls.Add(Me.LayoutControl)
        Me.IconOptions.Icon = CType(resources.GetObject("frmStockSync.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Sincronizzatore di stock"
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl.ResumeLayout(False)
        CType(Me.GridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogEntries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Session, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RootGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExitItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PauseItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents LogoBox As System.Windows.Forms.PictureBox
    Friend WithEvents EnableTimer As System.Windows.Forms.Timer
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents SyncWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DetailLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExitButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Session As DevExpress.Xpo.Session
    Friend WithEvents LayoutControl As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RootGroup As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LogoItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents HeaderItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents StatusItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents DetailItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ExitItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LogEntries As DevExpress.Xpo.XPCollection
    Friend WithEvents DateColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ArticleIdColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DescriptionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PauseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PauseItem As DevExpress.XtraLayout.LayoutControlItem
End Class
