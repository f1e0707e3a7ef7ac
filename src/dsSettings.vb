''' <summary>
''' Typed DataSet for ClassSettings: the table Settings with the text columns Key and Value.
''' </summary>
Public Class dsSettings
    Inherits DataSet

    ''' <summary>
    ''' The table and its two text columns are built in code here, not read from a schema.
    ''' </summary>
    Public Class SettingsDataTable
        Inherits TypedTableBase(Of SettingsRow)

        Public Sub New()
            TableName = "Settings"
            Columns.Add("Key", GetType(String))
            Columns.Add("Value", GetType(String))
        End Sub

        Public Function NewSettingsRow() As SettingsRow
            ' NewRow goes through NewRowFromBuilder below, which is why this cast to SettingsRow
            ' holds.
            Return CType(NewRow(), SettingsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New SettingsRow(builder)
        End Function

        ''' <summary>
        ''' Must name the same class that NewRowFromBuilder makes, since the base class uses it to
        ''' type its row arrays.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(SettingsRow)
        End Function
    End Class

    Public Class SettingsRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Key As String
            Get
                ' NVL turns DBNull into Nothing, so an empty column reads as Nothing rather than
                ' failing the conversion to String.
                Return NVL(Me("Key"), Nothing)
            End Get
            Set(value As String)
                Me("Key") = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return NVL(Me("Value"), Nothing)
            End Get
            Set(value As String)
                Me("Value") = value
            End Set
        End Property
    End Class
End Class
