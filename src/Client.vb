'''<summary>
''' Données client d'un tiers: mode de réglement et mandat de prélèvement
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Client")> _
Public Class Client

    Private _Pays As Global.System.Data.Linq.EntityRef(Of Pays)

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer

    'mode de réglement: "id|nom" du ModeReglClient
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(50)")> _
    Public Property modeRegl() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Date")> _
    Public Property dateMandat() As System.Nullable(Of Date)

    'type de mandat: 0 pour un prélèvement récurrent (RCUR), sinon le premier (FRST)
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property typeMandat() As Integer

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(20)")> _
    Public Property numClient() As String

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int")> _
    Public Property idPays() As System.Nullable(Of Integer)

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Pays_Client", Storage:="_Pays", ThisKey:="idPays", OtherKey:="id", IsForeignKey:=true)> _
    Public Property Pays() As Pays
        Get
            Return Me._Pays.Entity
        End Get
        Set(ByVal value As Pays)
            Dim previousValue As Pays = Me._Pays.Entity
            If ((Object.Equals(previousValue, value) = false) OrElse (Me._Pays.HasLoadedOrAssignedValue = false)) Then
                ' As in LigneLivr.LivraisonRetour: the reference changes before each set is touched.
                If (Not (previousValue) Is Nothing) Then
                    Me._Pays.Entity = Nothing
                    previousValue.Client.Remove(Me)
                End If
                Me._Pays.Entity = value
                If (Not (value) Is Nothing) Then
                    value.Client.Add(Me)
                    Me._idPays = value.id
                Else
                    Me._idPays = CType(Nothing, System.Nullable(Of Integer))
                End If
            End If
        End Set
    End Property
End Class
