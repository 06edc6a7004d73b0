'''<summary>
''' Bons de livraison ou de retour
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.LivraisonRetour")> _
Public Class LivraisonRetour

    ''' <summary>
    ''' The client of the bill, reached through idFourn.
    ''' </summary>
    Private _FournMag1 As Global.System.Data.Linq.EntityRef(Of FournMag)

    Private _LigneLivrs As Global.System.Data.Linq.EntitySet(Of LigneLivr)

    Public Sub New()
        MyBase.New()
        ' Adding a line to this set points its LivraisonRetour here, and removing it sets it to
        ' Nothing.
        Me._LigneLivrs = New Global.System.Data.Linq.EntitySet(Of LigneLivr)(AddressOf Me.attach_LigneLivrs, AddressOf Me.detach_LigneLivrs)
    End Sub

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer

    'facture du bon, Nothing tant qu'il n'est pas facturé
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int")> _
    Public Property idFact() As System.Nullable(Of Integer)

    'type de bon (7: bon modèle)
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property type() As Integer

    'dépôt
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property idMag() As Integer

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="DateTime NOT NULL")> _
    Public Property dateLivr() As Date

    'client du bon
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int")> _
    Public Property idFourn() As System.Nullable(Of Integer)

    ''' <summary>
    ''' Four decimals here, against two for remise and for the amounts of FactureAvoir.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,4) NOT NULL")> _
    Public Property comRetro() As Decimal

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property remise() As Decimal

    ''' <summary>
    ''' The setter only swaps the entity: idFourn is not updated and no set on FournMag is touched,
    ''' unlike the paired handling of LigneLivrs below.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FournMag_LivraisonRetour1", Storage:="_FournMag1", ThisKey:="idFourn", OtherKey:="id", IsForeignKey:=true)> _
    Public Property FournMag1() As FournMag
        Get
            Return Me._FournMag1.Entity
        End Get
        Set(ByVal value As FournMag)
            Me._FournMag1.Entity = value
        End Set
    End Property

    ''' <summary>
    ''' Holds each LigneLivr whose idLivr equals this id.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="LivraisonRetour_LigneLivr", Storage:="_LigneLivrs", ThisKey:="id", OtherKey:="idLivr")> _
    Public Property LigneLivrs() As Global.System.Data.Linq.EntitySet(Of LigneLivr)
        Get
            Return Me._LigneLivrs
        End Get
        Set(ByVal value As Global.System.Data.Linq.EntitySet(Of LigneLivr))
            ' Assign copies value's items into the set created in New, so that set and its attach
            ' and detach handlers stay in place for later changes.
            Me._LigneLivrs.Assign(value)
        End Set
    End Property

    ''' <summary>
    ''' This runs the line's LivraisonRetour setter, which in turn adds the line to this set; per
    ''' the note in Client.Pays that setter stores the new reference first, so the second call finds
    ''' nothing changed and the two sides stop calling each other.
    ''' </summary>
    Private Sub attach_LigneLivrs(ByVal entity As LigneLivr)
        entity.LivraisonRetour = Me
    End Sub

    ''' <summary>
    ''' Clearing the reference leaves the line with no bill; nothing here deletes the line row
    ''' itself.
    ''' </summary>
    Private Sub detach_LigneLivrs(ByVal entity As LigneLivr)
        entity.LivraisonRetour = Nothing
    End Sub
End Class
