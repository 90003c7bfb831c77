' A DataGridView that keeps a multi-row selection intact while the user begins dragging it. A left
' press on a row stores the row, a drag box and the press itself. With several rows selected, the
' press is held back from the base grid. Moving outside the box with the button held enters drag
' mode, and releasing replays the held-back press before the release.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq

Public Class DD_DataGridView
    Inherits DataGridView

    ''' <summary>
    ''' Drag-mode flag, set by callers and by the mouse handlers, and cleared by any move without a
    ''' stored left press.
    ''' </summary>
    Private _AllowMultiRowDrag As Boolean = False
    Private dragBoxFromMouseDown As Rectangle
    Private rowIndexFromMouseDown As Integer
    Private lastLeftMouseDownArgs As MouseEventArgs

    Public Property AllowMultiRowDrag As Boolean
        Get
            Return Me._AllowMultiRowDrag
        End Get
        Set(value As Boolean)
            Me._AllowMultiRowDrag = value
        End Set
    End Property

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            Me.rowIndexFromMouseDown = Me.HitTest(e.X, e.Y).RowIndex

            If Me.rowIndexFromMouseDown <> -1 Then
                Dim dragSize As Size = SystemInformation.DragSize
                ' Box of the system drag size centred on the press; a 4 by 4 size and a press at
                ' (100, 50) give a box from (98, 48).
                Me.dragBoxFromMouseDown = New Rectangle(New Point(CInt(e.X - (dragSize.Width / 2)), CInt(e.Y - (dragSize.Height / 2))), dragSize)

                Me.lastLeftMouseDownArgs = e

                If Me.SelectedRows.Count > 1 Then
                    Me.AllowMultiRowDrag = True
                End If

                If Me.AllowMultiRowDrag Then
                    ' Skipping the base handler keeps the current selection from collapsing to the
                    ' clicked row.
                    Return
                End If
            Else
                Me.dragBoxFromMouseDown = Rectangle.Empty
                Me.lastLeftMouseDownArgs = Nothing
            End If
        End If

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If (Me.lastLeftMouseDownArgs IsNot Nothing) AndAlso ((e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left) Then
            If Me.AllowMultiRowDrag Then
                ' Replays the held-back press, so a click that never became a drag still selects
                ' normally.
                MyBase.OnMouseDown(Me.lastLeftMouseDownArgs)
            End If
        End If

        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If (Me.lastLeftMouseDownArgs IsNot Nothing) AndAlso ((e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left) Then
            ' Moves inside the box are swallowed, so a small jitter does not start a drag.
            If (Me.dragBoxFromMouseDown <> Rectangle.Empty) AndAlso (Not Me.dragBoxFromMouseDown.Contains(e.X, e.Y)) Then
                Me.AllowMultiRowDrag = True
                Me.Rows(Me.rowIndexFromMouseDown).Selected = True

                MyBase.OnMouseMove(e)
            End If
        Else
            Me.AllowMultiRowDrag = False
            MyBase.OnMouseMove(e)
        End If
    End Sub

End Class
