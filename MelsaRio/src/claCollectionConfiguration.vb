' Keeps configurations in a SortedList keyed by their identifier and exposes them through IList
' and ITypedList, so a list control can bind to them with one column per browsable
' claConfiguration property. The constructor can load one configuration per matching XML file in
' the common application data folder. Add also keeps a second list of display names, indexed by
' identifier, that NomConfiguration reads. Slot 0 of that list holds the product name. Index-based
' members (Item, RemoveAt, IndexOf, CopyTo) work on the sorted position, not on the identifier,
' and all removals and Insert change only the sorted list, never the names.
Imports System.ComponentModel
Imports CalreVo.Kernel

Public Class claCollectionConfiguration
    Implements IList
    Implements ITypedList

    Private _oConfigs As SortedList(Of Integer, claConfiguration)
    Private _strTabNomConfiguration As List(Of String)

    ''' <summary>
    ''' With p_blnChargement False the collection starts empty and its name list holds only the
    ''' product name; Filtre_Active uses this to build a subset without reading any files.
    ''' </summary>
    Public Sub New(Optional p_blnChargement As Boolean = True)
        Me._oConfigs = New SortedList(Of Integer, claConfiguration)
        Me._strTabNomConfiguration = New List(Of String)
        Me._strTabNomConfiguration.Add(System.Windows.Forms.Application.ProductName)
        Dim oConfig As claConfiguration

        If p_blnChargement Then
            For Each strFile As String In FileIO.FileSystem.GetFiles(claXmlIniManager.Get_CommonAppData_Path)
                ' Only files named MelsaRio* with an .xml extension in any case are
                ' loaded; 8 is the length of that prefix.
                If Left$(IO.Path.GetFileName(strFile), 8) = "MelsaRio" _
                    And IO.Path.GetExtension(strFile).ToUpper = ".XML" Then
                    oConfig = New claConfiguration(IO.Path.GetFileName(strFile))
                    ' Add also puts the name at the index of its identifier.
                    Me.Add(oConfig)
                End If
            Next
            ' A configuration built from an empty file name is added only after loading, so a
            ' loaded collection always holds at least one entry.
            If Me.Count = 0 Then Me.Add(New claConfiguration(""))
        End If
    End Sub

    ''' <summary>
    ''' Looks up by identifier, not position: IndexOfKey gives the sorted position and Item reads
    ''' Values at that position. With keys 1, 3 and 7, Key(3) finds position 1 and returns the
    ''' second value. An unknown identifier returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Key(ByVal p_Key As Integer) As claConfiguration
        Get
            If Me._oConfigs.IndexOfKey(p_Key) <> -1 Then
                Return CType(Me.Item(Me._oConfigs.IndexOfKey(p_Key)), claConfiguration)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Index 0 gives the product name, a gap gives its "Deleted" placeholder, and an identifier
    ''' past the end of the list gives an empty string.
    ''' </summary>
    Public ReadOnly Property NomConfiguration(ByVal p_Id As Integer) As String
        Get
            If p_Id < Me._strTabNomConfiguration.Count Then
                Return Me._strTabNomConfiguration(p_Id)
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only configurations with an identifier above zero are kept. If p_blnActive is True, each one
    ''' must also have Planification_Active; if it is False, every positive identifier passes. The
    ''' new collection builds its own name list through Add.
    ''' </summary>
    Public Function Filtre_Active(Optional p_blnActive As Boolean = True) As claCollectionConfiguration
        Dim col As claCollectionConfiguration

        col = New claCollectionConfiguration(False)
        For Each oConfig As claConfiguration In Me._oConfigs.Values
            If (oConfig.Identifiant > 0) And (oConfig.Planification_Active Or Not p_blnActive) Then
                col.Add(oConfig)
            End If
        Next
        Return col
    End Function


#Region "IList"

    ''' <summary>
    ''' Only the exact type claConfiguration is accepted; anything else, subclasses included,
    ''' returns -1 and is not stored. SortedList.Add throws on a duplicate identifier. The return
    ''' value is the new count, not the index. An identifier of 0 or below is stored but gets no
    ''' name.
    ''' </summary>
    Public Function Add(ByVal value As Object) As Integer Implements IList.Add
        If value.GetType Is GetType(claConfiguration) Then
            Dim oConfiguration As claConfiguration
            oConfiguration = CType(value, claConfiguration)
            Me._oConfigs.Add(oConfiguration.Identifiant, oConfiguration)
            If oConfiguration.Identifiant > 0 Then
                ' Pads the gaps with placeholders so a name sits at the index of its identifier.
                ' For example, with 2 names and identifier 5, this adds --02-- to --05--, then
                ' 05 takes the place of --05--, as it does when loaded after a higher identifier.
                While Me._strTabNomConfiguration.Count <= oConfiguration.Identifiant
                    Me._strTabNomConfiguration.Add("--" & Format(Me._strTabNomConfiguration.Count, "00") & "-- : Deleted")
                End While
                Me._strTabNomConfiguration(oConfiguration.Identifiant) = Format(oConfiguration.Identifiant, "00") & " : " & oConfiguration.Description
            End If
            Return Me._oConfigs.Count
        Else
            Return -1
        End If
    End Function

    Public Sub Clear() Implements IList.Clear
        Me._oConfigs.Clear()
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        Return Me._oConfigs.Values.Contains(CType(value, claConfiguration))
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
        Return Me._oConfigs.Values.IndexOf(CType(value, claConfiguration))
    End Function

    ''' <summary>
    ''' The index is ignored, because the sorted list places the item by its identifier. The name
    ''' list is not updated, unlike in Add.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
        If value.GetType Is GetType(claConfiguration) Then
            Dim oConfiguration As claConfiguration
            oConfiguration = CType(value, claConfiguration)
            Me._oConfigs.Add(oConfiguration.Identifiant, oConfiguration)
        End If
    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the value under the key found at that position, so the entry keeps its
    ''' old key even if the new configuration's identifier differs.
    ''' </summary>
    Public Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return Me._oConfigs.Values(index)
        End Get
        Set(ByVal value As Object)
            If value.GetType Is GetType(claConfiguration) Then
                Me._oConfigs(Me._oConfigs.Keys(index)) = CType(value, claConfiguration)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes whatever entry has the same identifier as the given object, whether or not it is the
    ''' same instance.
    ''' </summary>
    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        If value.GetType Is GetType(claConfiguration) Then
            Dim oConfiguration As claConfiguration
            oConfiguration = CType(value, claConfiguration)
            Me._oConfigs.Remove(oConfiguration.Identifiant)
        End If
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        Me._oConfigs.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' The target must be a claConfiguration array; the cast fails for any other array type.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
        Me._oConfigs.Values.CopyTo(CType(array, claConfiguration()), index)
    End Sub
#End Region

#Region "ITypedList"

    ''' <summary>
    ''' Ignores listAccessors and always describes claConfiguration's browsable properties.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        Return System.ComponentModel.TypeDescriptor.GetProperties(GetType(claConfiguration), New System.Attribute() {New BrowsableAttribute(True)})
    End Function

    Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
        Return GetType(claConfiguration).Name
    End Function

#End Region

#Region "ICollection"

    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return Me._oConfigs.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Enumerates the configurations in ascending identifier order.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me._oConfigs.Values.GetEnumerator()
    End Function
#End Region
End Class
