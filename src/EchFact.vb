'''<summary>
''' Echéances de paiement des factures
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.EchFact")> _
Public Class EchFact

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer

    ''' <summary>
    ''' Id of the FactureAvoir this instalment belongs to. No association is mapped on it, so the
    ''' link lives in this value alone and loading an EchFact brings no invoice with it.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Int NOT NULL")> _
    Public Property idFact() As Integer

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Date NOT NULL")> _
    Public Property dateEch() As Date

    <Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal
End Class
