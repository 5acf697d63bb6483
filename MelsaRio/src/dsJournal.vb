''' <summary>
''' Typed data set of the journal: its events and the sections they belong to.
''' </summary>
<Serializable()> _
Public Class dsJournal
    Inherits DataSet

    ''' <summary>
    ''' Typed references to the two tables, so callers need not look them up by name in Tables.
    ''' </summary>
    Private _tblEvenements As EvenementsDataTable
    Private _tblSections As SectionsDataTable

    Public Sub New()
        DataSetName = "dsJournal"
        _tblEvenements = New EvenementsDataTable
        _tblSections = New SectionsDataTable
        ' Added in this order, so Tables(0) is Evenements and Tables(1) is Sections.
        Tables.Add(_tblEvenements)
        Tables.Add(_tblSections)
    End Sub

    Public ReadOnly Property Evenements As EvenementsDataTable
        Get
            Return _tblEvenements
        End Get
    End Property

    Public ReadOnly Property Sections As SectionsDataTable
        Get
            Return _tblSections
        End Get
    End Property

    Public Class EvenementsDataTable
        Inherits TypedTableBase(Of EvenementsRow)

        Public Sub New()
            TableName = "Evenements"
            ' The table numbers Id itself. It starts at 1 and steps by the default of 1, so the
            ' first three rows added get 1, 2 and 3, and callers leave Id unset.
            Dim colId As DataColumn = Columns.Add("Id", GetType(Integer))
            colId.AutoIncrement = True
            colId.AutoIncrementSeed = 1
            Columns.Add("Id_Section", GetType(Integer))
            Columns.Add("Id_Categorie", GetType(Integer))
            Columns.Add("Niveau", GetType(Integer))
            Columns.Add("Origine", GetType(String))
            Columns.Add("Description", GetType(String))
            Columns.Add("Code", GetType(String))
            Columns.Add("DateHeure", GetType(Date))
            Columns.Add("Premiere_ligne", GetType(String))
            ' As the primary key, Id must stay unique; adding a row with a repeated Id raises a
            ' ConstraintException.
            PrimaryKey = {colId}
        End Sub

        Public Function NewEvenementsRow() As EvenementsRow
            ' The cast holds because NewRowFromBuilder makes NewRow build an EvenementsRow.
            Return CType(NewRow(), EvenementsRow)
        End Function

        Public Sub AddEvenementsRow(ByVal p_Row As EvenementsRow)
            Rows.Add(p_Row)
        End Sub

        ''' <summary>
        ''' Makes every row the table creates, whether through NewRow, filling or copying, an
        ''' instance of the typed row class instead of a plain DataRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New EvenementsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(EvenementsRow)
        End Function

        ''' <summary>
        ''' Used when the table is cloned or copied, so the copy keeps its typed columns and rows.
        ''' </summary>
        Protected Overrides Function CreateInstance() As DataTable
            Return New EvenementsDataTable
        End Function
    End Class

    Public Class EvenementsRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so rows come only from the table's own row creation.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' The non-text columns have no null check. Reading Id_Section, Id_Categorie, Niveau or
        ''' DateHeure on a row where that column was never set throws an InvalidCastException on
        ''' DBNull.
        ''' </summary>
        Public Property Id_Section As Integer
            Get
                Return CInt(Me("Id_Section"))
            End Get
            Set(ByVal value As Integer)
                Me("Id_Section") = value
            End Set
        End Property

        Public Property Id_Categorie As Integer
            Get
                Return CInt(Me("Id_Categorie"))
            End Get
            Set(ByVal value As Integer)
                Me("Id_Categorie") = value
            End Set
        End Property

        Public Property Niveau As e_NiveauLog
            Get
                ' Stored in a plain Integer column and cast to the enum on each read.
                Return CType(Me("Niveau"), e_NiveauLog)
            End Get
            Set(ByVal value As e_NiveauLog)
                Me("Niveau") = CInt(value)
            End Set
        End Property

        Public Property Origine As String
            Get
                ' Null text columns read as an empty string, so callers need not test for DBNull.
                Return If(IsNull("Origine"), "", CStr(Me("Origine")))
            End Get
            Set(ByVal value As String)
                Me("Origine") = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return If(IsNull("Description"), "", CStr(Me("Description")))
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property

        Public Property Code As String
            Get
                Return If(IsNull("Code"), "", CStr(Me("Code")))
            End Get
            Set(ByVal value As String)
                Me("Code") = value
            End Set
        End Property

        Public Property DateHeure As Date
            Get
                Return CDate(Me("DateHeure"))
            End Get
            Set(ByVal value As Date)
                Me("DateHeure") = value
            End Set
        End Property

        Public Property Premiere_ligne As String
            Get
                Return If(IsNull("Premiere_ligne"), "", CStr(Me("Premiere_ligne")))
            End Get
            Set(ByVal value As String)
                Me("Premiere_ligne") = value
            End Set
        End Property
    End Class

    Public Class SectionsDataTable
        Inherits TypedTableBase(Of SectionsRow)

        Public Sub New()
            TableName = "Sections"
            ' Columns.Add returns the new column, which becomes the key directly. Unlike in
            ' Evenements, Id is not numbered automatically, so each row needs a distinct Id before
            ' it is added.
            PrimaryKey = {Columns.Add("Id", GetType(Short))}
            Columns.Add("Nom", GetType(String))
            Columns.Add("Nom_court", GetType(String))
            Columns.Add("Ordre", GetType(Short))
        End Sub

        ''' <summary>
        ''' There is no typed NewSectionsRow method. NewRow still returns a SectionsRow because of
        ''' NewRowFromBuilder, and it must be cast before its properties are set.
        ''' </summary>
        Public Sub AddSectionsRow(ByVal p_Row As SectionsRow)
            Rows.Add(p_Row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SectionsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(SectionsRow)
        End Function

        Protected Overrides Function CreateInstance() As DataTable
            Return New SectionsDataTable
        End Function
    End Class

    Public Class SectionsRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Id As Short
            Get
                Return CShort(Me("Id"))
            End Get
            Set(ByVal value As Short)
                Me("Id") = value
            End Set
        End Property

        Public Property Nom As String
            Get
                ' Unlike the event rows, null text here is not turned into an empty string: CStr
                ' on DBNull throws.
                Return CStr(Me("Nom"))
            End Get
            Set(ByVal value As String)
                Me("Nom") = value
            End Set
        End Property

        Public Property Nom_court As String
            Get
                Return CStr(Me("Nom_court"))
            End Get
            Set(ByVal value As String)
                Me("Nom_court") = value
            End Set
        End Property

        Public Property Ordre As Short
            Get
                Return CShort(Me("Ordre"))
            End Get
            Set(ByVal value As Short)
                Me("Ordre") = value
            End Set
        End Property
    End Class

End Class
