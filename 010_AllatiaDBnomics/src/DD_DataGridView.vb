Imports System.Windows.Forms

Public Class DD_DataGridView
    Inherits DataGridView


#Region "Drag and Drop Section"

    Public Property AllowMultiRowDrag As Boolean = False

    Private dragBoxFromMouseDown As Rectangle
    ' Store the index of the row in the DataGridView from where the row being dragged originated, 
    ' so that the drop queries can be assigned to that selected query and also delete that entry, 
    ' when drag-drop goes off the DataGridView
    Private rowIndexFromMouseDown As Integer
    Private lastLeftMouseDownArgs As MouseEventArgs


    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then

            ' Get the index of the item the mouse is below.
            rowIndexFromMouseDown = Me.HitTest(e.X, e.Y).RowIndex


            ' HitTest returns -1 over headers or empty space, and no drag starts there.
            If rowIndexFromMouseDown <> -1 Then

                ' Remember the point where the mouse down occurred. 
                ' The DragSize indicates the size that the mouse can move 
                ' before a drag event should be started.                
                Dim dragSize As Size = SystemInformation.DragSize

                ' Create a rectangle using the DragSize, with the mouse 
                ' position being at the center of the rectangle.
                dragBoxFromMouseDown = New Rectangle(New Point(CInt(e.X - (dragSize.Width / 2)), CInt(e.Y - (dragSize.Height / 2))), dragSize)

                lastLeftMouseDownArgs = e

                ' With several rows selected, the base press is skipped so it does not collapse
                ' the selection to the clicked row. The press is replayed on mouse up.
                If Me.SelectedRows.Count > 1 Then
                    Me.AllowMultiRowDrag = True
                End If

                If Me.AllowMultiRowDrag Then
                    Exit Sub
                End If

            Else
                ' Reset the rectangle if the mouse is not over a row.
                dragBoxFromMouseDown = Rectangle.Empty
                lastLeftMouseDownArgs = Nothing
            End If
        End If

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)

        If lastLeftMouseDownArgs IsNot Nothing _
            AndAlso (e.Button And MouseButtons.Left) = MouseButtons.Left _
            AndAlso Me.AllowMultiRowDrag = True Then
            ' A press that did not turn into a drag still selects normally on release.
            MyBase.OnMouseDown(lastLeftMouseDownArgs) ' let the DataGrid have another attempt at initiating an OnMouseDown event by calling it again.   The dataGrid select the rows during OnMousDown, which is essential for the drag/drop event to fire.

        End If

        MyBase.OnMouseUp(e)
    End Sub


    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If lastLeftMouseDownArgs IsNot Nothing AndAlso (e.Button And MouseButtons.Left) = MouseButtons.Left Then

            ' If the mouse moves outside the rectangle, start the drag.
            If dragBoxFromMouseDown <> Rectangle.Empty AndAlso Not dragBoxFromMouseDown.Contains(e.X, e.Y) Then
                AllowMultiRowDrag = True
                ' This index is valid here because lastLeftMouseDownArgs is set only when a row
                ' was hit.
                Me.Rows(rowIndexFromMouseDown).Selected = True ' Ensure the row being dragged is selected.
                ' Moves inside the drag box never reach the base grid while the button is held.
                MyBase.OnMouseMove(e)
            End If
        Else
            ' Any move without the left button resets the flag, so the next press starts in
            ' single-row mode.
            AllowMultiRowDrag = False
            MyBase.OnMouseMove(e)
        End If
    End Sub


#End Region


End Class
