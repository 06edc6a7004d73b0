'''<summary>
''' Référentiel des modes de réglement possibles pour un client
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ModeReglClient")> _
Public Class ModeReglClient
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' One shared PropertyChangingEventArgs with an empty property name is reused for every change,
    ''' so no new args object is made per change. It also means PropertyChanging listeners cannot
    ''' tell which property is about to change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As System.ComponentModel.PropertyChangingEventArgs = New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    'Identifiant unique du mode de réglement
    Private _id As Integer
    'Nom du mode de réglement
    Private _nom As String
    'shortcut utilisé pour entrer rapidement le mode de réglement
    Private _shortcut As System.Nullable(Of Char)

    ''' <summary>
    ''' Parameterless constructor, which LINQ to SQL needs to create entity instances when it
    ''' materializes rows.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The database fills id as an IDENTITY column. AutoSync.OnInsert makes LINQ to SQL copy the
    ''' generated value back into _id after an insert, so a new, unsaved instance holds the Integer
    ''' default of 0.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            ' Both events fire only when the value really differs. Setting id from 5 to 5 raises
            ' nothing.
            If ((Me._id = value)  _
                        = false) Then
                ' Changing is raised before the field is written so that a change tracker can
                ' capture the old state first. Writing the field first would expose the new value
                ' as the original.
                Me.SendPropertyChanging
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The mapping declares a non-null column of at most 25 characters. The setter checks neither
    ''' length nor Nothing, so these limits are left to the database.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_nom", DbType:="VarChar(25) NOT NULL", CanBeNull:=false)> _
    Public Property nom() As String
        Get
            Return Me._nom
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals overload accepts Nothing on either side, so assigning the
            ' first name to a still-empty field compares without throwing.
            If (String.Equals(Me._nom, value) = false) Then
                Me.SendPropertyChanging
                Me._nom = value
                Me.SendPropertyChanged("nom")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps to a nullable one-character column, so the value is either a single character or
    ''' Nothing when no shortcut is set.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_shortcut", DbType:="Char(1)")> _
    Public Property shortcut() As System.Nullable(Of Char)
        Get
            Return Me._shortcut
        End Get
        Set(ByVal value As System.Nullable(Of Char))
            ' Nullable Equals compares HasValue and then the value. Nothing against Nothing is
            ' equal, so clearing an already empty shortcut raises no events. Nothing against "A"c
            ' is not equal.
            If (Me._shortcut.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._shortcut = value
                Me.SendPropertyChanged("shortcut")
            End If
        End Set
    End Property

    Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Unlike PropertyChanging, each call builds new args that carry the changed property's name.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
