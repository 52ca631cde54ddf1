' Exposes a combo box's settings, item list and data binding by forwarding every property and
' method to the DropDownComboBox held in MyCombo, which Attach sets. The wrapper keeps no state of
' its own beyond that reference. Attach must run before any other member, because until then
' MyCombo is Nothing and each call throws NullReferenceException. FindItem is the only member with
' its own logic: it searches the wrapped list through the indexer and ListCount.
Imports System.ComponentModel

Public Class ComboBox

    ''' <summary>
    ''' Set only by Attach and read by every member, so replacing it re-points the whole wrapper at
    ''' another control.
    ''' </summary>
    Dim MyCombo As DropDownComboBox

    ''' <summary>
    ''' T is typed Object, so the assignment converts at run time and throws InvalidCastException if
    ''' T is not a DropDownComboBox. ByRef has no effect here because T is only read.
    ''' </summary>
    Friend Sub Attach(ByRef T As Object)
        MyCombo = T
    End Sub

    Public Property AutoComplete As Boolean
        Get
            Return MyCombo.AutoComplete
        End Get
        Set(value As Boolean)
            MyCombo.AutoComplete = value
        End Set
    End Property

    Public Property DropDownStyle As DropDownStyle
        Get
            Return MyCombo.DropDownStyle
        End Get
        Set(value As DropDownStyle)
            MyCombo.DropDownStyle = value
        End Set
    End Property

    Public Property DroppedDown As Boolean
        Get
            Return MyCombo.DroppedDown
        End Get
        Set(value As Boolean)
            MyCombo.DroppedDown = value
        End Set
    End Property

    Public Property Sorted As Boolean
        Get
            Return MyCombo.Sorted
        End Get
        Set(value As Boolean)
            MyCombo.Sorted = value
        End Set
    End Property

    Public Property MaxDropDownItems As Integer
        Get
            Return MyCombo.MaxDropDownItems
        End Get
        Set(value As Integer)
            MyCombo.MaxDropDownItems = value
        End Set
    End Property

    Public Property DropDownWidth As Integer
        Get
            Return MyCombo.DropDownWidth
        End Get
        Set(value As Integer)
            MyCombo.DropDownWidth = value
        End Set
    End Property

    Public Property ItemHeight As Integer
        Get
            Return MyCombo.ItemHeight
        End Get
        Set(value As Integer)
            MyCombo.ItemHeight = value
        End Set
    End Property

    ''' <summary>
    ''' As the Default property, it lets a caller write combo(2) instead of combo.List(2). The index
    ''' goes to the wrapped control unchanged, with no range check here.
    ''' </summary>
    Default Public Property List(ByVal Index As Integer) As String
        Get
            Return MyCombo(Index)
        End Get
        Set(value As String)
            MyCombo(Index) = value
        End Set
    End Property

    Public Property ListIndex As Integer
        Get
            Return MyCombo.ListIndex
        End Get
        Set(value As Integer)
            MyCombo.ListIndex = value
        End Set
    End Property

    Public ReadOnly Property ListCount As Integer
        Get
            Return MyCombo.ListCount
        End Get
    End Property

    Public Sub Clear()
        MyCombo.Clear()
    End Sub

    ''' <summary>
    ''' The default -1 is forwarded as is, and this wrapper neither interprets nor checks Index.
    ''' </summary>
    Public Sub AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1)
        MyCombo.AddItem(Item, Index)
    End Sub

    Public Sub AddItemWithImage(ByVal Item As String, ByVal ImageIndex As Integer, Optional ByVal Index As Integer = -1)
        MyCombo.AddItemWithImage(Item, ImageIndex, Index)
    End Sub

    Public Sub RemoveItem(ByVal Index As Integer)
        MyCombo.RemoveItem(Index)
    End Sub

    ''' <summary>
    ''' Scans linearly from index 0 and returns the first match. It returns -1 when nothing matches
    ''' or when the list is empty, since the loop 0 To -1 runs zero times. Example: with items Apple
    ''' and apple, FindItem("APPLE") gives 0 and FindItem("apple", True) gives 1.
    ''' </summary>
    Public Function FindItem(ByVal Item As String, Optional ByVal MatchCase As Boolean = False) As Integer
        Dim ret As Integer = -1

        If MatchCase Then
            For i As Integer = 0 To MyCombo.ListCount - 1
                ' Plain = follows the project's Option Compare setting, so this branch is
                ' case-sensitive only under Option Compare Binary.
                If Item = MyCombo(i) Then
                    ret = i
                    Exit For
                End If
            Next
        Else
            For i As Integer = 0 To MyCombo.ListCount - 1
                ' Upper-casing both sides ignores case whatever Option Compare says.
                If UCase(Item) = UCase(MyCombo(i)) Then
                    ret = i
                    Exit For
                End If
            Next
        End If

        Return ret
    End Function

    Public Property ImageList() As ImageList
        Get
            Return MyCombo.ImageList
        End Get
        Set(ByVal value As ImageList)
            MyCombo.ImageList = value
        End Set
    End Property

    Public Property DataSource() As Object
        Get
            Return MyCombo.DataSource
        End Get
        Set(ByVal value As Object)
            MyCombo.DataSource = value
        End Set
    End Property

    Public Property DisplayMember() As String
        Get
            Return MyCombo.DisplayMember
        End Get
        Set(ByVal value As String)
            MyCombo.DisplayMember = value
        End Set
    End Property

    Public Property ValueMember() As String
        Get
            Return MyCombo.ValueMember
        End Get
        Set(ByVal value As String)
            MyCombo.ValueMember = value
        End Set
    End Property

End Class
