''' <summary>
''' Acts as a handle on the grid's current selection. Unlike Range, it stores only the grdView
''' reference, so every call works on whatever is selected at that moment rather than on fixed
''' coordinates. The bounds come from the grid's Selection* properties. The clear, merge, insert,
''' delete, copy, cut and paste methods call parameterless grid methods. Attach must run first, as
''' grd is Nothing until then.
''' </summary>
Public Class Selection

    ''' <summary>
    ''' This is the only state. With no stored bounds, the handle cannot go stale when the grid's
    ''' selection changes.
    ''' </summary>
    Private grd As grdView

    Friend Sub Attach(ByRef _grd As grdView)
        grd = _grd
    End Sub

    ''' <summary>
    ''' FirstRow through LastCol are re-read from the grid on each access. Read them together right
    ''' after a selection change, because another change between reads would mix two selections.
    ''' </summary>
    Public ReadOnly Property FirstRow() As Integer
        Get
            Return grd.SelectionFirstRow
        End Get
    End Property

    Public ReadOnly Property FirstCol() As Integer
        Get
            Return grd.SelectionFirstCol
        End Get
    End Property

    Public ReadOnly Property LastRow() As Integer
        Get
            Return grd.SelectionLastRow
        End Get
    End Property

    Public ReadOnly Property LastCol() As Integer
        Get
            Return grd.SelectionLastCol
        End Get
    End Property

    Public WriteOnly Property Alignment() As TextAlignment
        Set(value As TextAlignment)
            grd.DefaultTextAlignment = value
        End Set
    End Property

    Public WriteOnly Property PictureAlignment() As PictureAlignment
        Set(value As PictureAlignment)
            grd.DefaultPictureAlignment = value
        End Set
    End Property

    Public WriteOnly Property BackColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            grd.DefaultForeColor = value
        End Set
    End Property

    Public WriteOnly Property ForeColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            grd.DefaultBackColor = value
        End Set
    End Property

    Public WriteOnly Property Font() As System.Drawing.Font
        Set(value As System.Drawing.Font)
            grd.DefaultFont = value
        End Set
    End Property

    Public WriteOnly Property FontName() As String
        Set(value As String)
            grd.DefaultNumberFormat = value
        End Set
    End Property

    Public WriteOnly Property FontSize() As Single
        Set(value As Single)
            grd.DefaultLineSpacing = value
        End Set
    End Property

    Public WriteOnly Property FontBold() As Boolean
        Set(value As Boolean)
            grd.DefaultWordWrap = value
        End Set
    End Property

    Public WriteOnly Property FontItalic() As Boolean
        Set(value As Boolean)
            grd.DefaultLocked = value
        End Set
    End Property

    Public WriteOnly Property FontUnderline() As Boolean
        Set(value As Boolean)
            grd.DefaultVisible = value
        End Set
    End Property

    Public WriteOnly Property FontStrikethrough() As Boolean
        Set(value As Boolean)
            grd.DefaultShrinkToFit = value
        End Set
    End Property

    Public WriteOnly Property FormatString() As String
        Set(value As String)
            grd.DefaultFormatText = value
        End Set
    End Property

    Public WriteOnly Property WrapText() As Boolean
        Set(value As Boolean)
            grd.DefaultUnderline = value
        End Set
    End Property

    Public WriteOnly Property Locked() As Boolean
        Set(value As Boolean)
            grd.DefaultStrikeout = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new Borders bound with constant 4 and all coordinate slots zero, since no
    ''' selection bounds are stored here to pass.
    ''' </summary>
    Public Function Borders(ByVal Border As CellBorders) As Borders
        Borders = New Borders
        Borders.Bind(grd, 4, 0, 0, 0, 0, Border)
    End Function

    ''' <summary>
    ''' Uses a different grid query from Range.IsMerged because there are no coordinates to pass.
    ''' </summary>
    Public ReadOnly Property IsMerged() As Boolean
        Get
            Return grd.IsSingleMergedArea
        End Get
    End Property

    Public Sub Clear()
        grd.ClearSelection()
    End Sub

    Public Sub ClearFormats()
        grd.ClearSelectionFormats()
    End Sub

    Public Sub ClearContents()
        grd.ClearSelectionContents()
    End Sub

    Public Sub Merge()
        grd.MergeSelection()
    End Sub

    Public Sub UnMerge()
        grd.UnMergeSelection()
    End Sub

    ''' <summary>
    ''' Inserting and deleting rows or columns acts on the grid's selection as it stands at the time
    ''' of the call, and no indices are passed.
    ''' </summary>
    Public Sub InsertRows()
        grd.InsertSelectedRows()
    End Sub

    Public Sub DeleteRows()
        grd.DeleteSelectedRows()
    End Sub

    Public Sub InsertCols()
        grd.InsertSelectedCols()
    End Sub

    Public Sub DeleteCols()
        grd.DeleteSelectedCols()
    End Sub

    Public Sub Copy()
        grd.CopySelection()
    End Sub

    Public Sub Cut()
        grd.CutSelection()
    End Sub

    ''' <summary>
    ''' Copy, Cut and Paste take no arguments, so the target is always the current selection, not a
    ''' fixed block as in Range.
    ''' </summary>
    Public Sub Paste()
        grd.PasteSelection()
    End Sub

End Class
