Imports System.Data.Sql

''' <summary>
''' The list is filled once, at construction; instances that appear on the network later are not
''' seen.
''' </summary>
Public Class claCollectionSQLSERVER

    Private _ListInstances As SortedList(Of String, claInstanceSQLSERVER)

    'Constructeur par défaut
    Sub New()
        If _ListInstances Is Nothing Then
            _ListInstances = New SortedList(Of String, claInstanceSQLSERVER)
            f_GetListeInstances()
        End If
    End Sub

    'Retourner la liste sous la forme d'une liste (pas sortedlist)
    Public ReadOnly Property Instances As List(Of claInstanceSQLSERVER)
        Get
            ' Values come out in key order (server\instance), not in Id order, as a new list on
            ' each call.
            Dim oColl As List(Of claInstanceSQLSERVER) = New List(Of claInstanceSQLSERVER)
            For Each oInstance As claInstanceSQLSERVER In _ListInstances.Values
                oColl.Add(oInstance)
            Next
            Return oColl
        End Get
    End Property

    'Retourne une instance a partir de son Id
    Public Function getInstance(p_Identifiant As Integer) As claInstanceSQLSERVER
        Dim oInst As claInstanceSQLSERVER
        ' Returns Nothing when no instance carries that Id.
        For Each inst In Instances

            If inst.Id = p_Identifiant Then
                oInst = inst
                Exit For
            End If
        Next

        Return oInst
    End Function

    'Retourne une instance a partir de son nom et nom du serveur
    Public Function getInstance(p_nomServeur As String, p_Instance As String) As claInstanceSQLSERVER
        Dim oInst As claInstanceSQLSERVER
        For Each inst In Instances
            ' Returns Nothing when no instance matches both names.
            If inst.NomServeur = p_nomServeur And inst.NomInstance = p_Instance Then
                oInst = inst
                Exit For
            End If
        Next
        Return oInst
    End Function

    'Ajoute une instance à la collection
    Public Sub AddInstance(ByRef p_Instance As claInstanceSQLSERVER)
        ' The key is Serveur_Instance; adding a key already present throws.
        _ListInstances.Add(p_Instance.Serveur_Instance, p_Instance)
    End Sub

    'Peuple la liste des instances disponibles
    Private Sub f_GetListeInstances()
        'get the sql server enumerator instance
        Dim oEnumerateur As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance

        ' An entry with Id 0 and empty names is added first, so discovered instances are numbered
        ' from 1.
        Dim oInst As claInstanceSQLSERVER
        oInst = New claInstanceSQLSERVER
        oInst.Id = 0
        _ListInstances.Add(oInst.Serveur_Instance, oInst)

        For Each oLigne As DataRow In oEnumerateur.GetDataSources.Rows
            oInst = New claInstanceSQLSERVER
            oInst.NomServeur = CType(oLigne.Item("ServerName"), String) 'Ajout du nom du serveur

            'si le nom de l'instance est nulle
            oInst.NomInstance = IIf(IsDBNull(oLigne.Item("InstanceName")), String.Empty, oLigne.Item("InstanceName"))

            'si l'instance est un cluster
            If Not IsDBNull(oLigne.Item("IsClustered")) Then
                ' Any value other than "No" counts as a cluster; a null leaves the default False.
                oInst.EstCluster = IIf(oLigne.Item("IsClustered") = "No", False, True)
            End If

            oInst.NumeroVersion = IIf(IsDBNull(oLigne.Item("Version")), String.Empty, oLigne.Item("Version"))
            ' Count is read before the add: the first row gets 1, the second 2, and so on.
            oInst.Id = _ListInstances.Count
            ' Two rows with the same server\instance make Add throw, which aborts the constructor.
            _ListInstances.Add(oInst.Serveur_Instance, oInst)
        Next
    End Sub
End Class
