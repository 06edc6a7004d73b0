'''<summary>
''' Référentiel des pays autorisés pour les adresses des clients
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Pays")> _
Public Class Pays
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Shared args with an empty name, reused by every PropertyChanging notification, including
    ''' those raised from the client callbacks.
    ''' </summary>
    Private Shared emptyChangingEventArgs As System.ComponentModel.PropertyChangingEventArgs = New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    'identifiant unique du pays
    Private _id As Integer
    'Nom du pays
    Private _nom As String

    ''' <summary>
    ''' Holds the Client entities whose idPays refers to this country, which makes this the one side
    ''' of a one-to-many link.
    ''' </summary>
    Private _Client As Global.System.Data.Linq.EntitySet(Of Client)

    Public Sub New()
        MyBase.New()

        ' The EntitySet calls attach_Client when a Client is added to the set and detach_Client
        ' when one is removed. This keeps each Client's Pays reference in step with this
        ' collection.
        Me._Client = New Global.System.Data.Linq.EntitySet(Of Client)(AddressOf Me.attach_Client, AddressOf Me.detach_Client)
    End Sub

    ''' <summary>
    ''' Database-generated key, read back after insert. Clients link to it through idPays.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            If ((Me._id = value) = false) Then
                Me.SendPropertyChanging
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_nom", DbType:="VarChar(25) NOT NULL", CanBeNull:=false)> _
    Public Property nom() As String
        Get
            Return Me._nom
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._nom, value) = false) Then
                Me.SendPropertyChanging
                Me._nom = value
                Me.SendPropertyChanged("nom")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Joins this country's id to Client.idPays. Loading and tracking of the set are driven by this
    ''' association.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Pays_Client", Storage:="_Client", ThisKey:="id", OtherKey:="idPays")> _
    Public Property Client() As Global.System.Data.Linq.EntitySet(Of Client)
        Get
            Return Me._Client
        End Get
        Set(ByVal value As Global.System.Data.Linq.EntitySet(Of Client))
            ' Assign refills the existing EntitySet instead of replacing the field, so the attach
            ' and detach callbacks wired in the constructor stay in place.
            Me._Client.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Signals a change on this country, then points the added client back to it so both sides of
    ''' the association agree.
    ''' </summary>
    Private Sub attach_Client(ByVal entity As Client)
        Me.SendPropertyChanging
        entity.Pays = Me
    End Sub

    ''' <summary>
    ''' Signals a change, then sets the removed client's Pays to Nothing so the client no longer
    ''' refers to this country.
    ''' </summary>
    Private Sub detach_Client(ByVal entity As Client)
        Me.SendPropertyChanging
        entity.Pays = Nothing
    End Sub
End Class
