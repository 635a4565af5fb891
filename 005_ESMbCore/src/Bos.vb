' Keeps an ordered list of objects plus up to two Hashtable indexes that map each element's key
' (IBoHasKey) or name (IBoHasName) to its zero-based position in that list. Each index is on only
' if its flag was set in the constructor. Add appends and records the new position directly.
' Insert, Remove, RemoveByKey and ChangeIndex shift positions, so each of them rebuilds the
' indexes from the list afterwards. Elements are cast to IBoHasKey or IBoHasName only while the
' matching flag is on, so T must implement whichever interface is enabled.
Imports ESCommon
Imports CoDBCommonLib

#Region "列表基本功能-Bos类:接口=IEnumerable, iBoHasKey,IBoHasName"
'适用于一个有Key，可按行号访问的列表
Public MustInherit Class Bos(Of T)
    Inherits Bo
    ''' <summary>
    ''' When False, FindByKey and RemoveByKey throw, ChangeIndex returns False, and containsKey
    ''' reports False whatever the list holds.
    ''' </summary>
    Protected m_bCanFindByKey As Boolean = False
    Protected m_bCanFindByName As Boolean = False
    ''' <summary>
    ''' The list alone holds the order; the two Hashtables only store positions into it, so they go
    ''' stale whenever an element shifts unless RefreshIndexInHash runs.
    ''' </summary>
    Protected m_oList As New List(Of T) '键,行号
    Private m_hKey As New Hashtable
    Private m_hName As New Hashtable
    Public Sub New(Optional ByVal canFindByKey As Boolean = False, _
                        Optional ByVal canFindByName As Boolean = False)
        MyBase.New()
        m_bCanFindByKey = canFindByKey
        m_bCanFindByName = canFindByName
    End Sub
    Public Sub New(ByVal connState As CESType_ConnState, _
            Optional ByVal otherDb As String = "", _
            Optional ByVal canFindByKey As Boolean = False, _
            Optional ByVal canFindByName As Boolean = False)
        MyBase.New(connState, otherDb)
        m_bCanFindByKey = canFindByKey
        m_bCanFindByName = canFindByName
    End Sub
    Public ReadOnly Property count() As Integer
        Get
            count = m_oList.Count
        End Get
    End Property
    Default Public ReadOnly Property item(ByVal idxBaseZero As Integer) As T
        Get
            ' Zero-based; an index outside 0 to count-1 makes List(Of T) throw
            ' ArgumentOutOfRangeException.
            item = m_oList.Item(idxBaseZero)
        End Get
    End Property
    Public ReadOnly Property containsKey(ByVal key As Object) As Boolean
        Get
            containsKey = m_bCanFindByKey AndAlso m_hKey.Contains(key)
        End Get
    End Property
    Public ReadOnly Property list() As List(Of T)
        Get
            ' Returns the inner list itself, so changes made through it bypass the key and name
            ' indexes.
            list = m_oList
        End Get
    End Property

    Public Function FindByKey(ByVal key As Object, Optional ByRef index As Integer = -1) As T
        If Not m_bCanFindByKey Then
            Throw New Exception(ResourceExternal.loadResString("R1055"))
        End If
        ' A missing key leaves index as passed (-1 by default) and returns the default value of T.
        If m_hKey.Contains(key) Then
            Dim i As Integer = m_hKey.Item(key)
            index = i
            FindByKey = m_oList(i)
        End If
    End Function
    Public Function FindByName(ByVal name As Object, Optional ByRef index As Integer = -1) As T
        If Not m_bCanFindByName Then
            Throw New Exception(ResourceExternal.loadResString("R1056"))
        End If
        If m_hName.Contains(name) Then
            Dim i As Integer = m_hName.Item(name)
            index = i
            FindByName = m_oList(i)
        End If
    End Function
    Public Sub Add(ByVal o As T)
        If m_bCanFindByKey Then
            Dim k As Object = CType(o, IBoHasKey).key
            ' The stored position is the count before appending: with three elements already held,
            ' the new key maps to 3, which is where m_oList.Add then puts it. Hashtable.Add throws
            ' on a duplicate key before the element reaches the list.
            m_hKey.Add(k, m_oList.Count)
        End If
        If m_bCanFindByName Then
            m_hName.Add(CType(o, IBoHasName).name, m_oList.Count)
        End If
        m_oList.Add(o)
    End Sub
    '插入到指定位置
    Public Sub Insert(ByVal o As T, ByVal idxBasedZero As Integer)
        m_oList.Insert(idxBasedZero, o)
        ' Every element after the insertion point moves up by one, so all stored positions are
        ' rebuilt rather than patched.
        RefreshIndexInHash()
    End Sub
    Public Sub Remove(ByVal idxBaseZero As Integer)
        Dim o As T = m_oList.Item(idxBaseZero)
        '删除时，可能不在hashTable中有索引值，也可能没有
        If m_bCanFindByKey Then
            Dim k As Object = CType(o, IBoHasKey).key
            m_hKey.Remove(k)
        End If
        '删除时，可能不在hashTable中有索引值，也可能没有
        If m_bCanFindByName Then
            m_hName.Remove(CType(o, IBoHasName).name)
        End If
        m_oList.RemoveAt(idxBaseZero)
        ' The rebuild clears both tables and re-adds every remaining element with its new
        ' position.
        RefreshIndexInHash()
    End Sub
    Public Sub RemoveByKey(ByVal key As Object)
        If Not m_bCanFindByKey Then
            Throw New Exception(ResourceExternal.loadResString("R1055"))
        End If
        If Not m_hKey.Contains(key) Then
            Exit Sub
        End If
        Dim i As Integer = m_hKey.Item(key)
        ' Only the list entry is removed here; the rebuild that follows drops the stale key and
        ' name entries.
        m_oList.RemoveAt(i)
        RefreshIndexInHash()
    End Sub
    Public Sub Clear()
        m_oList.Clear()
        ' A disabled table is never filled by Add or the rebuild, so it is already empty and needs
        ' no clearing.
        If m_bCanFindByKey Then m_hKey.Clear()
        If m_bCanFindByName Then m_hName.Clear()
    End Sub

    '对m_oList中的顺序进行更改 
    '参数moveStep：为正，向尾移动；为负，向头移动
    Public Function ChangeIndex(ByVal key As Object, ByVal moveStep As Integer) As Boolean
        Try
            m_err.Reset()
            ' An empty list counts as success even when the key is absent.
            If list Is Nothing OrElse list.Count() = 0 Then Return True
            Dim iFind, idxStart, idxEnd As Integer
            ' FindByKey throws when key lookup is disabled; the Catch below turns that into error
            ' 10009 and a False result.
            Dim o As T = Me.FindByKey(key, iFind)
            If Not m_hKey.Contains(key) Then Return False
            Dim idxMove As Integer = iFind + moveStep
            ' Example: in a five-element list, moving the element at position 1 by +2 gives
            ' idxMove 3, which is accepted; moving it by -2 gives -1 and the list is left
            ' unchanged.
            If idxMove < 0 OrElse idxMove > list.Count - 1 Then Return False
            list.RemoveAt(iFind)
            ' After RemoveAt the list is one shorter, yet inserting at idxMove still lands the
            ' element at final position idxMove: from 1 to 3 in five elements ends with it at
            ' index 3.
            list.Insert(idxMove, o)
            idxStart = Math.Min(iFind, idxMove)
            idxEnd = Math.Max(iFind, idxMove)
            '刷新所有hashTable中于m_oList的索引
            Me.RefreshIndexInHash()
            Return True
        Catch ex As System.Exception
            m_err.SetError(10009, ex.Message, "")
        End Try
        Return False
    End Function

    '重新填索引表
    Private Sub RefreshIndexInHash()
        ' Rebuilds from scratch in list order, so each stored value is again the element's current
        ' position.
        If m_bCanFindByKey Then m_hKey.Clear()
        If m_bCanFindByName Then m_hName.Clear()
        Dim idx As Integer = 0
        For Each o As T In m_oList
            If m_bCanFindByKey Then
                Dim k As Object = CType(o, IBoHasKey).key
                m_hKey.Add(k, idx)
            End If
            If m_bCanFindByName Then
                m_hName.Add(CType(o, IBoHasName).name, idx)
            End If
            idx = idx + 1
        Next
    End Sub
End Class
#End Region
