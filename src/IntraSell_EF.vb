Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports MySql.Data.Entity

Namespace Global.IntraSell_EF
    ''' <summary>
    ''' Entity Framework context over the existing IntraSell tables; it never creates or changes
    ''' the schema.
    ''' </summary>
    <DbConfigurationType(GetType(MySqlEFConfiguration))>
    Public Class IntraSellContext
        Inherits DbContext

        ''' <summary>
        ''' The shared constructor runs once before the first context is made, so switching off the
        ''' initializer holds for every instance and EF never checks or builds tables.
        ''' </summary>
        Shared Sub New()
            Database.SetInitializer(Of IntraSellContext)(Nothing)
        End Sub

        Public Sub New(connString As String)
            ' DbContext takes this as a connection string or as the name of one in the
            ' configuration file.
            MyBase.New(connString)
        End Sub

        ''' <summary>
        ''' The property names need not match the tables; the Table attributes on the entity classes
        ''' name them.
        ''' </summary>
        Public Property Mitarbeiter As DbSet(Of Mitarbeiter)
        Public Property Artikeln As DbSet(Of Artikel)
        Public Property Vorgaenge As DbSet(Of Vorgang)
    End Class

    <Table("ofMitarbeiter")>
    Public Class Mitarbeiter
        <Key>
        Public Property IDNR As Integer
        Public Property Name As String
    End Class

    <Table("grArtikel")>
    Public Class Artikel
        <Key>
        Public Property ArtNr As Integer
        Public Property Bezeichnung As String
    End Class

    <Table("buchVorgang")>
    Public Class Vorgang
        ''' <summary>
        ''' Nummer and Typ together form the key; Column Order fixes their order, which is the order
        ''' Find expects, as Find(nummer, typ).
        ''' </summary>
        <Key, Column(Order:=0)>
        Public Property Nummer As Integer
        <Key, Column(Order:=1)>
        Public Property Typ As String
        ''' <summary>
        ''' Non-nullable Decimals: a row with NULL in these columns cannot be loaded into them.
        ''' </summary>
        Public Property Summe As Decimal
        Public Property SummeBrutto As Decimal
        Public Property SummeMWST As Decimal
    End Class
End Namespace
