' Applies the same sign-based text colouring as MyColorColumn but keeps the brushes the grid
' supplies. The row's value is read, and for a non-null cell the foreground becomes blue, red or
' black by sign before the base class paints.
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class MyDataGridTextBoxColumn
    Inherits DataGridTextBoxColumn

    Protected Overloads Overrides Sub Paint( _
        ByVal g As System.Drawing.Graphics, _
        ByVal bounds As System.Drawing.Rectangle, _
        ByVal source As System.Windows.Forms.CurrencyManager, _
        ByVal rowNum As Integer, _
        ByVal backBrush As System.Drawing.Brush, _
        ByVal foreBrush As System.Drawing.Brush, _
        ByVal alignToRight As Boolean)

        Dim o As Object = Me.GetColumnValueAtRow(source, rowNum)
        ' Null and DBNull cells keep the passed-in foreBrush, and a value CDec cannot convert
        ' throws.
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
    End Sub

End Class
