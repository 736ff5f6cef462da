' Stand-in for DevExpress XPO (the persistent-object layer) over SQLite through Mono.Data.Sqlite:
' a data layer, sessions, persistent objects with Save, and a bindable collection.
Imports System.ComponentModel
Imports System.Reflection
Imports Mono.Data.Sqlite

Namespace DevExpress.Xpo.DB

    Public Enum AutoCreateOption
        DatabaseAndSchema
        SchemaOnly
        None
        SchemaAlreadyExists
    End Enum

    Public NotInheritable Class SQLiteConnectionProvider

        Public Shared Function GetConnectionString(ByVal database As String) As String
            Return "XpoProvider=SQLite;Data Source=" & database
        End Function

    End Class

End Namespace

Namespace DevExpress.Xpo

    Public Interface IDataLayer
        Inherits IDisposable
        ReadOnly Property AutoCreateOption As DB.AutoCreateOption
        ReadOnly Property Connection As IDbConnection
    End Interface

    Public NotInheritable Class XpoDefault

        Public Shared Property DataLayer As IDataLayer
        Public Shared Property Session As Session

        ''' <summary>
        ''' Opens the SQLite file named by the connection string; the XpoProvider part is dropped.
        ''' </summary>
        Public Shared Function GetDataLayer(ByVal connectionString As String, ByVal createOption As DB.AutoCreateOption) As IDataLayer
            ' Whatever provider the string names, a SQLite connection is opened on the rest of the
            ' string, unlike XPO, which chooses its database provider from the XpoProvider value.
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            builder.Remove("XpoProvider")
            Dim connection As New SqliteConnection(builder.ConnectionString)
            connection.Open()
            Return New SimpleDataLayer(connection, createOption)
        End Function

        Private NotInheritable Class SimpleDataLayer
            Implements IDataLayer

            Private ReadOnly _connection As SqliteConnection
            Private ReadOnly _option As DB.AutoCreateOption

            Public Sub New(ByVal connection As SqliteConnection, ByVal createOption As DB.AutoCreateOption)
                _connection = connection
                _option = createOption
            End Sub

            Public ReadOnly Property AutoCreateOption As DB.AutoCreateOption Implements IDataLayer.AutoCreateOption
                Get
                    Return _option
                End Get
            End Property

            Public ReadOnly Property Connection As IDbConnection Implements IDataLayer.Connection
                Get
                    Return _connection
                End Get
            End Property

            Public Sub Dispose() Implements IDisposable.Dispose
                _connection.Dispose()
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Persistent base: each public read/write property declared below it is a column of the
    ''' table named after the class, keyed by OID.
    ''' </summary>
    Public MustInherit Class XPObject

        Public Sub New(ByVal session As Session)
            Me.Session = session
        End Sub

        Public ReadOnly Property Session As Session
        Public Property Oid As Integer

        Public Sub Save()
            Session.Save(Me)
        End Sub

    End Class

    Public Class Session
        Inherits Component
        Implements ISupportInitialize

        Private _dataLayer As IDataLayer
        Private ReadOnly _updatedTypes As New List(Of Type)

        Public Sub New()
        End Sub

        Public Sub New(ByVal dataLayer As IDataLayer)
            _dataLayer = dataLayer
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' A session built without a layer uses XpoDefault.DataLayer, read at first use.
        ''' </summary>
        Private ReadOnly Property Layer As IDataLayer
            Get
                If _dataLayer Is Nothing Then _dataLayer = XpoDefault.DataLayer
                If _dataLayer Is Nothing Then Throw New InvalidOperationException("No data layer.")
                Return _dataLayer
            End Get
        End Property

        Private Function NewCommand(ByVal sql As String, ParamArray values() As Object) As IDbCommand
            Dim command As IDbCommand = Layer.Connection.CreateCommand()
            command.CommandText = sql
            For Each value As Object In values
                command.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return command
        End Function

        Public Function ExecuteNonQuery(ByVal sql As String) As Integer
            Using command As IDbCommand = NewCommand(sql)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Function PersistentTypes(ByVal assembly As Assembly) As IEnumerable(Of Type)
            Return assembly.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(XPObject)) AndAlso Not t.IsAbstract)
        End Function

        Private Shared Function Columns(ByVal type As Type) As IEnumerable(Of PropertyInfo)
            ' Only writable public properties of the simple types in SqlType become columns, so
            ' reference and collection properties are neither stored nor loaded, unlike XPO, which
            ' persists references to other persistent objects.
            Return type.GetProperties().Where(Function(p) p.CanWrite AndAlso p.DeclaringType IsNot GetType(XPObject) AndAlso SqlType(p.PropertyType) IsNot Nothing)
        End Function

        Private Shared Function SqlType(ByVal type As Type) As String
            Select Case type
                Case GetType(String) : Return "TEXT"
                Case GetType(Integer), GetType(Long), GetType(Boolean) : Return "INTEGER"
                Case GetType(Decimal) : Return "DECIMAL"
                Case GetType(Double) : Return "REAL"
                Case GetType(DateTime) : Return "DATETIME"
                Case GetType(Guid) : Return "GUID"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Creates the table of each persistent class of the assemblies and adds missing columns,
        ''' only on a layer that allows schema changes.
        ''' </summary>
        Public Sub UpdateSchema(ParamArray assemblies() As Assembly)
            If Layer.AutoCreateOption <> DB.AutoCreateOption.DatabaseAndSchema AndAlso Layer.AutoCreateOption <> DB.AutoCreateOption.SchemaOnly Then
                Throw New InvalidOperationException("The data layer does not allow schema changes.")
            End If
            For Each type As Type In assemblies.SelectMany(AddressOf PersistentTypes)
                ExecuteNonQuery(String.Format("CREATE TABLE IF NOT EXISTS [{0}] (OID INTEGER PRIMARY KEY AUTOINCREMENT)", type.Name))
                _updatedTypes.Add(type)
                Dim existing As New List(Of String)
                Using command As IDbCommand = NewCommand(String.Format("PRAGMA table_info([{0}])", type.Name))
                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            existing.Add(CStr(reader("name")).ToLowerInvariant())
                        End While
                    End Using
                End Using
                For Each column As PropertyInfo In Columns(type).Where(Function(p) Not existing.Contains(p.Name.ToLowerInvariant()))
                    ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD COLUMN [{1}] {2}", type.Name, column.Name, SqlType(column.PropertyType)))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Records the type names of the persistent classes that UpdateSchema handled.
        ''' </summary>
        Public Sub CreateObjectTypeRecords()
            ExecuteNonQuery("CREATE TABLE IF NOT EXISTS XPObjectType (OID INTEGER PRIMARY KEY AUTOINCREMENT, TypeName TEXT UNIQUE, AssemblyName TEXT)")
            For Each type As Type In _updatedTypes
                Using command As IDbCommand = NewCommand("INSERT OR IGNORE INTO XPObjectType (TypeName, AssemblyName) VALUES (?, ?)", type.FullName, type.Assembly.GetName().Name)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Friend Sub Save(ByVal item As XPObject)
            Dim properties As PropertyInfo() = Columns(item.GetType()).ToArray()
            Dim values As List(Of Object) = properties.Select(Function(p) p.GetValue(item)).ToList()
            Dim sql As String
            If item.Oid = 0 Then
                sql = String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", item.GetType().Name, String.Join(", ", properties.Select(Function(p) "[" & p.Name & "]")), String.Join(", ", properties.Select(Function(p) "?")))
            Else
                sql = String.Format("UPDATE [{0}] SET {1} WHERE OID = ?", item.GetType().Name, String.Join(", ", properties.Select(Function(p) "[" & p.Name & "] = ?")))
                values.Add(item.Oid)
            End If
            Using command As IDbCommand = NewCommand(sql, values.ToArray())
                command.ExecuteNonQuery()
            End Using
            If item.Oid = 0 Then
                Using command As IDbCommand = NewCommand("SELECT last_insert_rowid()")
                    item.Oid = CInt(command.ExecuteScalar())
                End Using
            End If
        End Sub

        Friend Function Load(ByVal type As Type) As List(Of Object)
            Dim items As New List(Of Object)
            Dim properties As PropertyInfo() = Columns(type).ToArray()
            ' Every row of the table is read, with no criteria, sorting or paging, and each call
            ' builds new objects, unlike an XPO session, which returns the same object instance
            ' for a row it has already loaded.
            Using command As IDbCommand = NewCommand(String.Format("SELECT * FROM [{0}]", type.Name))
                Using reader As IDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim item As XPObject = CType(Activator.CreateInstance(type, Me), XPObject)
                        item.Oid = CInt(reader("OID"))
                        For Each column As PropertyInfo In properties
                            Dim value As Object = reader(column.Name)
                            column.SetValue(item, If(value Is DBNull.Value, Nothing, Convert.ChangeType(value, column.PropertyType)))
                        Next
                        items.Add(item)
                    End While
                End Using
            End Using
            Return items
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>
    ''' A bindable list of the persistent objects of ObjectType, loaded from Session when
    ''' initialised and on Reload.
    ''' </summary>
    Public Class XPCollection
        Inherits BindingList(Of Object)
        Implements ISupportInitialize, IComponent

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ObjectType As Type
        Public Property Session As Session
        Public Property Site As ISite Implements IComponent.Site
        Public Event Disposed As EventHandler Implements IComponent.Disposed

        ''' <summary>
        ''' The collection is filled only here, at EndInit and on an explicit Reload, with all rows
        ''' at once; unlike XPCollection, it offers no Criteria or Sorting.
        ''' </summary>
        Public Sub Reload()
            RaiseListChangedEvents = False
            Clear()
            For Each item As Object In Session.Load(ObjectType)
                Add(item)
            Next
            RaiseListChangedEvents = True
            ResetBindings()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Reload()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RaiseEvent Disposed(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
