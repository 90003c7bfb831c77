Imports System.Drawing
''' <summary>
''' DataGridView that can handle drag and drop across containers
''' </summary>
Public Class DD_DataGridView
    Inherits System.Windows.Forms.DataGridView

    Private _AllowMultiRowDrag As Boolean
    Public Sub New()
        MyBase.New()
        AllowMultiRowDrag = False

    End Sub

    Public Property AllowMultiRowDrag() As Boolean
        Get
            Return _AllowMultiRowDrag
        End Get
        Set(ByVal Value As Boolean)
            _AllowMultiRowDrag = Value
        End Set
    End Property

    Private dragBoxFromMouseDown As Rectangle
    Private rowIndexFromMouseDown As Integer
    Private lastLeftMouseDownArgs As MouseEventArgs = Nothing

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Get the index of the item the mouse is below.
        If (e.Button And Windows.Forms.MouseButtons.Left) = MouseButtons.Left Then
            ' RowIndex is -1 when the press lands on a header or empty area.
            rowIndexFromMouseDown = Me.HitTest(e.X, e.Y).RowIndex
            If rowIndexFromMouseDown <> -1 Then
                ' Remember the point where the mouse down occurred.
                ' The DragSize indicates the size that the mouse can move
                ' before a drag event should be started.                
                Dim dragSize As Size = SystemInformation.DragSize

                ' Create a rectangle using the DragSize, with the mouse position being
                ' at the center of the rectangle.
                dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width / 2), e.Y - (dragSize.Height / 2)), dragSize)
                ' The box is centred on the press: with a 4x4 drag size, a press at (100, 50)
                ' gives a box from (98, 48) to (102, 52).
                lastLeftMouseDownArgs = e
                ' In multi-row mode the base press is held back so the current selection survives
                ' the start of a drag. It is replayed on release.
                If AllowMultiRowDrag Then Return
            Else
                ' Reset the rectangle if the mouse is not over an item in the DataGridView.
                dragBoxFromMouseDown = Rectangle.Empty
                ' With no stored press, mouse moves and the release replay are both skipped.
                lastLeftMouseDownArgs = Nothing
            End If
        End If
        MyBase.OnMouseDown(e)

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If Me.lastLeftMouseDownArgs IsNot Nothing AndAlso _
        (e.Button And Windows.Forms.MouseButtons.Left) = MouseButtons.Left AndAlso AllowMultiRowDrag Then

            ' The held-back press is replayed before the release so the grid still sees a full
            ' click.
            MyBase.OnMouseDown(Me.lastLeftMouseDownArgs)
        End If
        MyBase.OnMouseUp(e)

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        ' While the left button is held on a row, mouse moves reach the base grid and MouseMove
        ' listeners only once the pointer leaves the drag box.
        If Me.lastLeftMouseDownArgs IsNot Nothing AndAlso _
            (e.Button And Windows.Forms.MouseButtons.Left) = MouseButtons.Left AndAlso _
            (dragBoxFromMouseDown <> Rectangle.Empty AndAlso Not dragBoxFromMouseDown.Contains(e.X, e.Y)) Then
            ' The pressed row is marked selected before MouseMove is raised, so listeners find it
            ' among the selected rows.
            Me.Rows(rowIndexFromMouseDown).Selected = True
            MyBase.OnMouseMove(e)

        ElseIf Me.lastLeftMouseDownArgs Is Nothing OrElse _
            (e.Button And Windows.Forms.MouseButtons.Left) <> MouseButtons.Left Then
            ' Listeners start a row drag only in multi-row mode, so the mode is off while moves that
            ' did not start on a row, such as hovering or resizing a column, reach them.
            Dim multiRowDrag As Boolean = AllowMultiRowDrag
            AllowMultiRowDrag = False
            MyBase.OnMouseMove(e)
            AllowMultiRowDrag = multiRowDrag
        End If

    End Sub

    ''' <summary>
    ''' Mono's grid makes no column for a Byte() field when it binds, where .NET makes an image
    ''' column, so the type icon column is added here at its place in the table.
    ''' </summary>
    Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
        MyBase.OnDataSourceChanged(e)
        Dim view As DataView = TryCast(DataSource, DataView)
        If view Is Nothing Then Return
        For Each col As DataColumn In view.Table.Columns
            If col.DataType Is GetType(Byte()) AndAlso Columns(col.ColumnName) Is Nothing Then
                Columns.Insert(col.Ordinal, New DataGridViewImageColumn With {.Name = col.ColumnName, .DataPropertyName = col.ColumnName})
            End If
        Next
    End Sub
End Class
