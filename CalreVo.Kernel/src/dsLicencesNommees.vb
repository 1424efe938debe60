''' <summary>
''' Licences nommées trouvées dans le répertoire du serveur (lic_licence, une ligne par fichier) et leurs produits (Lic_Produit).
''' </summary>
Public Class dsLicencesNommees
    Inherits DataSet

    ''' <summary>
    ''' Both tables are created once in the constructor and exposed read-only. Callers fill them but
    ''' never replace them.
    ''' </summary>
    Private m_lic_licence As lic_licenceDataTable
    Private m_Lic_Produit As Lic_ProduitDataTable

    Public Sub New()
        MyBase.New("dsLicencesNommees")
        m_Lic_Produit = New Lic_ProduitDataTable
        m_lic_licence = New lic_licenceDataTable
        ' Both tables must be in Tables before Relations.Add, because a relation can only link
        ' tables of the same DataSet.
        Tables.Add(m_Lic_Produit)
        Tables.Add(m_lic_licence)
        ' Relations.Add also creates a ForeignKeyConstraint on lic_licence.Cle_Produit. Adding a
        ' licence row whose non-null Cle_Produit has no Lic_Produit row throws. Deleting a product
        ' cascades to its licences.
        Relations.Add("Lic_Produit_lic_licence", m_Lic_Produit.Cle_ProduitColumn, m_lic_licence.Cle_ProduitColumn)
    End Sub

    Public ReadOnly Property lic_licence() As lic_licenceDataTable
        Get
            Return m_lic_licence
        End Get
    End Property

    Public ReadOnly Property Lic_Produit() As Lic_ProduitDataTable
        Get
            Return m_Lic_Produit
        End Get
    End Property

#Region " lic_licence "

    ''' <summary>
    ''' DataTable itself is not enumerable. Implementing IEnumerable lets For Each walk the rows
    ''' directly, each typed as lic_licenceRow.
    ''' </summary>
    Public Class lic_licenceDataTable
        Inherits DataTable
        Implements IEnumerable

        Public Sub New()
            MyBase.New("lic_licence")
            ' Every column allows DBNull. Only Path has a typed accessor on the row, so the other
            ' columns are read through the table's column properties.
            Columns.Add("Path", GetType(String))
            Columns.Add("Cle_Produit", GetType(String))
            Columns.Add("Id_Produit", GetType(Integer))
            Columns.Add("lic_numero", GetType(Integer))
            Columns.Add("IL", GetType(Integer))
            Columns.Add("VL", GetType(Integer))
            Columns.Add("NC", GetType(Integer))
            Columns.Add("CRCE", GetType(String))
            Columns.Add("Description_1ere_ligne", GetType(String))
            Columns.Add("str_Users_Perm", GetType(String))
            Columns.Add("str_Users_Temp", GetType(String))
            Columns.Add("DL_Date", GetType(Date))
        End Sub

        Public ReadOnly Property Cle_ProduitColumn() As DataColumn
            Get
                Return Columns("Cle_Produit")
            End Get
        End Property

        Public ReadOnly Property ILColumn() As DataColumn
            Get
                Return Columns("IL")
            End Get
        End Property

        Public ReadOnly Property VLColumn() As DataColumn
            Get
                Return Columns("VL")
            End Get
        End Property

        Public ReadOnly Property NCColumn() As DataColumn
            Get
                Return Columns("NC")
            End Get
        End Property

        Public ReadOnly Property CRCEColumn() As DataColumn
            Get
                Return Columns("CRCE")
            End Get
        End Property

        Public ReadOnly Property Description_1ere_ligneColumn() As DataColumn
            Get
                Return Columns("Description_1ere_ligne")
            End Get
        End Property

        Public ReadOnly Property str_Users_PermColumn() As DataColumn
            Get
                Return Columns("str_Users_Perm")
            End Get
        End Property

        Public ReadOnly Property str_Users_TempColumn() As DataColumn
            Get
                Return Columns("str_Users_Temp")
            End Get
        End Property

        Public ReadOnly Property DL_DateColumn() As DataColumn
            Get
                Return Columns("DL_Date")
            End Get
        End Property

        Public Function Newlic_licenceRow() As lic_licenceRow
            ' The cast succeeds because NewRowFromBuilder below makes NewRow build a
            ' lic_licenceRow.
            Return CType(NewRow(), lic_licenceRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' DataTable calls this for every row it creates, including NewRow and rows loaded by
            ' Merge or ReadXml, so every row in the table is a lic_licenceRow.
            Return New lic_licenceRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            ' DataTable uses this type when it builds row arrays, for example in Select.
            Return GetType(lic_licenceRow)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Rows still holds rows marked Deleted until AcceptChanges. Reading Path on such a row
            ' throws.
            Return Rows.GetEnumerator()
        End Function

    End Class

    Public Class lic_licenceRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>Chemin complet du fichier de licence</summary>
        Public Property Path() As String
            Get
                ' CStr on a DBNull value throws InvalidCastException, so a row must have Path set
                ' before it is read.
                Return CStr(Me("Path"))
            End Get
            Set(ByVal value As String)
                Me("Path") = value
            End Set
        End Property

    End Class

#End Region

#Region " Lic_Produit "

    Public Class Lic_ProduitDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Lic_Produit")
            Columns.Add("Cle_Produit", GetType(String))
            Columns.Add("Id_Produit", GetType(Integer))
            Columns.Add("Nom_Produit", GetType(String))
            ' The primary key makes Cle_Produit unique and non-null, and it is what Rows.Find
            ' searches. Adding a second product with the same key throws ConstraintException.
            PrimaryKey = New DataColumn() {Columns("Cle_Produit")}
        End Sub

        Public ReadOnly Property Cle_ProduitColumn() As DataColumn
            Get
                Return Columns("Cle_Produit")
            End Get
        End Property

        Public ReadOnly Property Nom_ProduitColumn() As DataColumn
            Get
                Return Columns("Nom_Produit")
            End Get
        End Property

        ''' <summary>Produit de clé p_Cle_Produit, Nothing s'il n'existe pas</summary>
        Public Function FindByCle_Produit(ByVal p_Cle_Produit As String) As Lic_ProduitRow
            ' This returns Nothing when no row matches. Keys compare by the table's CaseSensitive
            ' setting, false by default, so "ab" finds a product stored as "AB".
            Return CType(Rows.Find(p_Cle_Produit), Lic_ProduitRow)
        End Function

        Public Function NewLic_ProduitRow() As Lic_ProduitRow
            Return CType(NewRow(), Lic_ProduitRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New Lic_ProduitRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(Lic_ProduitRow)
        End Function

    End Class

    Public Class Lic_ProduitRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Nom_Produit() As String
            Get
                ' As with Path, a row whose Nom_Produit is DBNull throws on read.
                Return CStr(Me("Nom_Produit"))
            End Get
            Set(ByVal value As String)
                Me("Nom_Produit") = value
            End Set
        End Property

    End Class

#End Region

End Class
