''' <summary>
''' An owner-drawn list control with fixed 18-pixel rows over a list object that raises added,
''' removed and cleared events. The vertical scrollbar holds the scroll position, and each paint
''' derives the first and last visible rows from it, then draws them. Two independent selections
''' exist: the primary one is drawn dark blue or light grey and the secondary one yellow. Mouse
''' clicks and arrow keys move the primary selection, and Delete or Clear removes the selected item.
''' Painting and the input handlers all run inside one mutex shared by every instance.
''' </summary>
Public Class ListBox
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Only OnPaint writes the first and last rows, and the constructor and Resize write the count,
    ''' so between paints they describe the last drawn state.
    ''' </summary>
    Protected _FirstVisibleItem As Integer
    Protected _LastVisibleItem As Integer
    Protected _VisibleItemsCount As Integer

    Private _items As List

    ''' <summary>
    ''' All geometry rests on this value: the visible row count, each row's y offset, and click
    ''' hit-testing.
    ''' </summary>
    Private Const RowHeight As Integer = 18


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetStyle(Windows.Forms.ControlStyles.UserPaint Or _
            Windows.Forms.ControlStyles.AllPaintingInWmPaint Or _
            Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)

        ' Assigning through the property attaches the list event handlers. _items is still Nothing
        ' here, so the detach branch is skipped.
        Me.Items = New List()
        Me.BackColor = Color.White

        ' Only whole rows count. For example, a height of 100 gives 100 / 18 = 5.55, truncated to
        ' 5.
        Me._VisibleItemsCount = CInt(Fix(Me.Height / ListBox.RowHeight))
    End Sub


    Public ReadOnly Property FirstVisibleItem() As Integer
        Get
            Return Me._FirstVisibleItem
        End Get
    End Property

    Public ReadOnly Property LastVisibleItem() As Integer
        Get
            Return Me._LastVisibleItem
        End Get
    End Property

    Public ReadOnly Property VisibleItemsCount() As Integer
        Get
            Return Me._VisibleItemsCount
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 both for an empty list and for one item, so callers that need to tell these apart
    ''' must check Count.
    ''' </summary>
    Public ReadOnly Property LastItem() As Integer
        Get
            Return Math.Max(0, Me._items.Count - 1)
        End Get
    End Property


    Public Property TopIndex() As Integer
        Get
            Return Me._FirstVisibleItem
        End Get
        Set(ByVal Value As Integer)
            ' Only the scrollbar is moved, clamped to its range. The next paint turns it into the
            ' real first row and may pull it lower so the last page stays full, so the getter lags
            ' until that paint.
            Me.VScrollBar1.Value = Math.Min(Me.VScrollBar1.Maximum, Math.Max(Me.VScrollBar1.Minimum, Value))
            Me.Invalidate()
        End Set
    End Property

    Public Property BottomIndex() As Integer
        Get
            Return Me._LastVisibleItem
        End Get
        Set(ByVal Value As Integer)
            ' Scrolls so that Value is the bottom row, with top = Value - count + 1. With 5
            ' visible rows and Value 12, the scrollbar goes to 8 and rows 8 to 12 are shown.
            Me.VScrollBar1.Value = Math.Min(Me.VScrollBar1.Maximum, Math.Max(Me.VScrollBar1.Minimum, Value - Me._VisibleItemsCount + 1))
            Me.Invalidate()
        End Set
    End Property

    Public Property Items() As List
        Get
            Return Me._items
        End Get
        Set(ByVal Value As List)
            ' Nothing empties the current list but keeps the same instance and its handlers.
            If Value Is Nothing Then
                Me._items.Clear()
            Else
                ' Detaching from the old list stops its later changes from repainting or raising
                ' events on this control.
                If Not Me._items Is Nothing Then
                    RemoveHandler Me._items.ItemsAdded, AddressOf Dispatch_ItemsAdded
                    RemoveHandler Me._items.ItemsRemoved, AddressOf Dispatch_ItemsRemoved
                    RemoveHandler Me._items.ItemsCleared, AddressOf Dispatch_ItemsCleared
                End If

                Me._items = Value

                AddHandler Me._items.ItemsAdded, AddressOf Dispatch_ItemsAdded
                AddHandler Me._items.ItemsRemoved, AddressOf Dispatch_ItemsRemoved
                AddHandler Me._items.ItemsCleared, AddressOf Dispatch_ItemsCleared
            End If

            Me.Invalidate()
        End Set
    End Property

    Protected _SelectedIndexVisible As Boolean = True
    Public Property SelectedIndexVisible() As Boolean
        Get
            Return Me._SelectedIndexVisible
        End Get
        Set(ByVal Value As Boolean)
            If Me._SelectedIndexVisible <> Value Then
                Me._SelectedIndexVisible = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    Protected _SelectedIndex2Visible As Boolean = True
    Public Property SelectedIndex2Visible() As Boolean
        Get
            Return Me._SelectedIndex2Visible
        End Get
        Set(ByVal Value As Boolean)
            If Me._SelectedIndex2Visible <> Value Then
                Me._SelectedIndex2Visible = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    Protected _SelectedIndex As Integer = -1
    Public Property SelectedIndex() As Integer
        Get
            ' Pulls a stale index back to the last item after items were removed, or to -1 when
            ' none is left.
            If Me._SelectedIndex >= Me._items.Count Then
                Me._SelectedIndex = Me._items.Count - 1
            End If
            If Me._SelectedIndex < -1 Then
                Me._SelectedIndex = -1
            End If
            Return Me._SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ' On an empty list the assignment is ignored. Otherwise the value is clamped to
            ' 0..LastItem, so -1 can never be set here. Pressing Up at index 0 gives -1, which is
            ' clamped to 0, equals the current index, and raises no event.
            If Me._items.Count = 0 Then
                Exit Property
            End If

            Dim i As Integer
            i = Value
            i = Math.Max(0, i)
            i = Math.Min(Me.LastItem, i)
            If Me._SelectedIndex = i Then
                Exit Property
            End If
            Me._SelectedIndex = i

            ' Scroll to the item if it is not visible
            If Me._SelectedIndex < Me._FirstVisibleItem Or Me._SelectedIndex > Me._LastVisibleItem Then
                ' The selected item becomes the top row, judged against the range from the last
                ' paint.
                Me.TopIndex = Me._SelectedIndex
            End If

            Me.Invalidate()
            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
        End Set
    End Property


    Protected _SelectedIndex2 As Integer = -1
    Public Property SelectedIndex2() As Integer
        Get
            ' Unlike the primary selection, an out-of-range secondary index resets to -1 rather
            ' than to the last item.
            If Me._SelectedIndex2 >= Me._items.Count Or Me._SelectedIndex2 < -1 Then
                Me._SelectedIndex2 = -1
            End If
            Return Me._SelectedIndex2
        End Get
        Set(ByVal Value As Integer)
            If Me._items.Count = 0 Then
                Exit Property
            End If

            Dim i As Integer
            i = Value
            i = Math.Max(0, i)
            i = Math.Min(Me.LastItem, i)
            If Me._SelectedIndex2 = i Then
                Exit Property
            End If
            Me._SelectedIndex2 = i

            ' Scroll to the item if it is not visible
            If Me._SelectedIndex2 < Me._FirstVisibleItem Or Me._SelectedIndex2 > Me._LastVisibleItem Then
                Me.TopIndex = Me._SelectedIndex2
            End If

            Me.Invalidate()
            RaiseEvent SelectedIndex2Changed(Me, New EventArgs)
        End Set
    End Property


    ''' <summary>
    ''' A Mutex is owned per thread, so nested waits on the same thread do not block as long as each
    ''' wait is matched by a release.
    ''' </summary>
    Private Shared m As New System.Threading.Mutex

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim i As Integer
        Dim y As Single

        m.WaitOne()
        Try
            e.Graphics.Clear(Color.White)

            If Me._items.Count = 0 Then
                Exit Sub
            End If

            ' Maximum is LastItem and LargeChange is one page. A scrollbar's user-reachable value
            ' is Maximum - LargeChange + 1, so with 20 items and 5 rows the user can reach 15 and
            ' see rows 15 to 19.
            Me.VScrollBar1.Maximum = Me.LastItem
            Me.VScrollBar1.LargeChange = Me._VisibleItemsCount
            Me.VScrollBar1.SmallChange = 1

            'Set _LastVisibleItem that DrawItem draws a proper Scrollbar
            Me._FirstVisibleItem = 0
            Me._LastVisibleItem = Me._FirstVisibleItem + Me._VisibleItemsCount - 1

            ' The bar is hidden when every item fits, but its value still feeds the clamp below.
            If Me._VisibleItemsCount >= Me._items.Count Then
                Me.VScrollBar1.Visible = False
            Else
                Me.VScrollBar1.Visible = True
            End If

            ' Set _FirstVisibleItem and _LastVisibleItem to the value according to the user input on the VScrollBar
            Me._FirstVisibleItem = Math.Min(Me.VScrollBar1.Value, Me.LastItem)
            Me._FirstVisibleItem = Math.Max(0, Me._FirstVisibleItem)

            Me._FirstVisibleItem = Math.Min(Me.LastItem - Me._VisibleItemsCount + 1, Me._FirstVisibleItem)
            Me._FirstVisibleItem = Math.Max(0, Me._FirstVisibleItem)

            Me._LastVisibleItem = Me._FirstVisibleItem + Me._VisibleItemsCount - 1
            ' When the list is shorter than the view, the last row stops at the final item instead
            ' of running past it.
            Me._LastVisibleItem = Math.Min(Me._items.Count - 1, Me._LastVisibleItem)

            y = 0
            For i = Me._FirstVisibleItem To Me.LastVisibleItem
                DrawItem(e.Graphics, y, i)
                y += ListBox.RowHeight
            Next

        Catch ex As System.Exception

            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Brush choice is layered: plain white, then the primary selection (dark blue when focused,
    ''' grey otherwise), then the secondary selection's yellow, which wins when both selections mark
    ''' the same row. It returns the row height.
    ''' </summary>
    Protected Function DrawItem(ByVal g As Graphics, ByVal y As Single, ByVal itemIndex As Integer) As Integer
        Dim fillBrush As System.Drawing.Brush
        Dim writeBrush As System.Drawing.Brush

        Dim isSelected As Boolean = False
        If itemIndex = Me.SelectedIndex Then
            isSelected = True
        End If

        Dim isSelected2 As Boolean = False
        If itemIndex = Me.SelectedIndex2 Then
            isSelected2 = True
        End If

        ' An item whose ToString returns Nothing is drawn as an empty grey row.
        Dim txt As String = Me._items(itemIndex).ToString()
        If txt Is Nothing Then
            fillBrush = New SolidBrush(Color.LightGray)
        Else
            fillBrush = New SolidBrush(Color.White)
        End If
        writeBrush = New SolidBrush(Color.Black)

        If isSelected And Me._SelectedIndexVisible = True Then
            If Me.Focused Then
                fillBrush = New SolidBrush(Color.DarkBlue)
                writeBrush = New SolidBrush(Color.White)
            Else
                fillBrush = New SolidBrush(Color.LightGray)
                writeBrush = New SolidBrush(Color.Black)
            End If
        End If

        If isSelected2 And Me._SelectedIndex2Visible = True Then
            writeBrush = New SolidBrush(Color.Black)
            fillBrush = New SolidBrush(Color.Yellow)
        End If

        Dim r As New System.Drawing.Rectangle(0, CInt(y), Width, ListBox.RowHeight)
        g.FillRectangle(fillBrush, r)
        If txt Is Nothing Then
            Return ListBox.RowHeight
        End If

        ' The text is inset 5 pixels and clipped to the row's rectangle.
        g.DrawString(txt, New Font("Arial", 10, FontStyle.Regular), writeBrush, New RectangleF(5, y, Me.Width - 5, ListBox.RowHeight))
        Return ListBox.RowHeight
    End Function

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SelectedIndex2Changed(ByVal sender As Object, ByVal e As EventArgs)


    ''' <summary>
    ''' Any scroll triggers a repaint, and that paint reads the new scrollbar value.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        Me.Invalidate()
    End Sub

    Private Sub ListBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        m.WaitOne()
        Try
            ' The arrow keys rely on the SelectedIndex clamp, so moving past either end has no
            ' effect.
            If e.KeyCode = Keys.Down Then
                Me.SelectedIndex = Me.SelectedIndex + 1
                Me.Invalidate()
            End If
            If e.KeyCode = Keys.Up Then
                Me.SelectedIndex = Me.SelectedIndex - 1
                Me.Invalidate()
            End If
        Catch ex As System.Exception

            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    Private Sub ListBox_Focus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, Me.LostFocus
        Me.Invalidate()
    End Sub

    Private Sub ListBox_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        m.WaitOne()
        Try
            ' Marking the arrows as input keys routes them to KeyDown instead of letting them move
            ' focus away.
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                e.IsInputKey = True
            End If
        Catch ex As System.Exception

            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    Private Sub ListBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        m.WaitOne()
        Try
            ' Removing the item fires the list's ItemsRemoved event, and the handler for that
            ' event clamps the selection.
            If e.KeyCode = Keys.Clear Or e.KeyCode = Keys.Delete Then
                If Me._items.Count > 0 AndAlso _
                    (Me.SelectedIndex >= 0 And Me._items.Count > Me.SelectedIndex) Then
                    Me._items.RemoveAt(Me.SelectedIndex)
                    Me.Invalidate()
                End If
            End If
        Catch ex As System.Exception

            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    Private Sub ListBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        m.WaitOne()
        Try
            ' The row count is recomputed on every resize, and the repaint then re-clamps the
            ' visible range.
            Me._VisibleItemsCount = CInt(Fix(Me.Height / ListBox.RowHeight))
            Me.Invalidate()

        Catch ex As System.Exception

            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        m.WaitOne()
        Try
            ' Fix truncates toward zero. For example, a click at Y = 40 gives row 2, and with
            ' first visible row 10 it selects item 12. A click below the last item is clamped to
            ' that item by the setter.
            Dim i As Integer = CInt(Fix(e.Y / ListBox.RowHeight))
            i = i + Me._FirstVisibleItem
            Me.SelectedIndex = i
        Catch ex As System.Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' The list's events are forwarded with the list, not this control, as sender.
    ''' </summary>
    Private Sub Dispatch_ItemsAdded(ByVal sender As Object, ByVal e As ListEventArgs)
        Me.Invalidate()
        RaiseEvent ItemsAdded(sender, e)
    End Sub

    Private Sub Dispatch_ItemsRemoved(ByVal sender As Object, ByVal e As ListEventArgs)
        ' Clamped now: an empty list paints no row, so the getter would not run before an item is
        ' added and that item would show the stale selection.
        Me._SelectedIndex = Me.SelectedIndex
        Me.Invalidate()
        RaiseEvent ItemsRemoved(sender, e)
    End Sub

    ''' <summary>
    ''' The selection is not cleared here; the SelectedIndex getter clamps it when it is next read.
    ''' </summary>
    Private Sub Dispatch_ItemsCleared(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Invalidate()
        RaiseEvent ItemsCleared(sender, e)
    End Sub

    Public Event ItemsAdded(ByVal sender As Object, ByVal e As ListEventArgs)
    Public Event ItemsRemoved(ByVal sender As Object, ByVal e As ListEventArgs)
    Public Event ItemsCleared(ByVal sender As Object, ByVal e As System.EventArgs)
End Class
