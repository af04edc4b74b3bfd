' Renders a DataGrid text column with its own background colour and a text colour chosen by the
' sign of the cell value. Positive values are drawn blue, negative red and zero black, while null
' and DBNull cells use the ColForeColor default.
Option Explicit On

Imports System
Imports System.Data.SqlClient

Public Class MyColorColumn
    Inherits DataGridTextBoxColumn

    Private _foreColor As Color = Color.Black
    Private _bkColor As Color = Color.White

    Protected Overloads Overrides Sub Paint( _
        ByVal g As System.Drawing.Graphics, _
        ByVal bounds As System.Drawing.Rectangle, _
        ByVal source As System.Windows.Forms.CurrencyManager, _
        ByVal rowNum As Integer, _
        ByVal backBrush As System.Drawing.Brush, _
        ByVal foreBrush As System.Drawing.Brush, _
        ByVal alignToRight As Boolean)

        ' New brushes replace the ones the grid passes in. Both are kept in ownBrushes so they can
        ' be disposed after painting even when foreBrush is later swapped for a shared
        ' System.Drawing.Brushes brush, which must not be disposed.
        foreBrush = New System.Drawing.SolidBrush(_foreColor)
        backBrush = New System.Drawing.SolidBrush(_bkColor)
        Dim ownBrushes As System.Drawing.Brush() = {foreBrush, backBrush}
        Dim o As Object = Me.GetColumnValueAtRow(source, rowNum)
        ' Every non-null cell must convert with CDec, so a non-numeric value throws here. For
        ' example, -150 paints red and 0 paints black.
        If Not o Is Nothing And Not IsDBNull(o) Then
            If CDec(o) = 0 Then
                foreBrush = System.Drawing.Brushes.Black
            End If

            If CDec(o) > 0 Then
                foreBrush = System.Drawing.Brushes.Blue
            End If

            If CDec(o) < 0 Then
                foreBrush = System.Drawing.Brushes.Red
            End If
        End If
        MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        For Each b As System.Drawing.Brush In ownBrushes
            b.Dispose()
        Next
    End Sub

    Public Property ColForeColor() As Color
        Get
            Return Me._foreColor
        End Get

        Set(ByVal value As Color)
            Me._foreColor = value
        End Set

    End Property

    Public Property ColBackColor() As Color
        Get
            Return Me._bkColor
        End Get

        Set(ByVal value As Color)
            Me._bkColor = value
        End Set

    End Property

End Class
