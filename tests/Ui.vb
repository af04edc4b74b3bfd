Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms as a user does, on a fresh data file: answers every message box
''' (Yes, or the answer set) and keeps its text, keeps the exceptions raised in the message loop,
''' and hands every other open form to OnForm.
''' </summary>
Public Class Ui
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)
    Public Answer As DialogResult = DialogResult.Yes
    Public OnForm As Action(Of Form)
    Private WithEvents Ticker As New Timer With {.Interval = 20}

    Public Sub New()
        IO.File.Delete(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "kabu.mdb"))
        AddHandler Application.ThreadException, AddressOf OnThreadException
        Ticker.Start()
    End Sub

    ''' <summary>An exception that an event handler raised inside the message loop.</summary>
    Private Sub OnThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        Errors.Add(e.Exception)
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.GetType().Name = "MessageBoxForm" Then
                Dim text As String = f.Text & vbLf
                For Each field As FieldInfo In f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                    If field.FieldType Is GetType(String) Then text &= CStr(field.GetValue(f)) & vbLf
                Next
                Messages.Add(text)
                f.DialogResult = Answer
            ElseIf OnForm IsNot Nothing Then
                OnForm(f)
            End If
        Next
    End Sub

    ''' <summary>Shows a new form of the type and lets its Load run.</summary>
    Public Function Open(Of T As {Form, New})() As T
        Dim f As New T
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>
    ''' Moves to the cell (CurrentCellChanged runs) and sets its value, as a user types it.
    ''' </summary>
    Public Shared Sub SetCell(ByVal grid As DataGrid, ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
        grid.Focus()
        grid.CurrentCell = New DataGridCell(row, col)
        Pump()
        grid(row, col) = value
        Pump()
    End Sub

    ''' <summary>Moves to the cell, so that the one left is computed.</summary>
    Public Shared Sub MoveTo(ByVal grid As DataGrid, ByVal row As Integer, ByVal col As Integer)
        grid.CurrentCell = New DataGridCell(row, col)
        Pump()
    End Sub

    ''' <summary>
    ''' Types each text (or none) into the grid's current cell and presses Tab, as keys sent to the
    ''' cell's edit box, so that the grid takes them and moves as it does for a user.
    ''' </summary>
    Public Shared Sub TypeInCells(ByVal grid As DataGrid, ByVal ParamArray texts As String())
        For Each text As String In texts
            CType(grid.TableStyles(0).GridColumnStyles(grid.CurrentCell.ColumnNumber), DataGridTextBoxColumn).TextBox.Focus()
            Pump()
            SendKeys.SendWait(text)
            Pump()
            SendKeys.SendWait("{TAB}")
            Pump()
        Next
    End Sub

    ''' <summary>A key pressed on the control, passed on as the message loop does.</summary>
    Public Shared Sub PressKey(ByVal c As Control, ByVal key As Keys)
        Dim msg As Message = Message.Create(c.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        If Not c.PreProcessMessage(msg) Then
            GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {msg})
        End If
        Pump()
    End Sub

    ''' <summary>Types the text into the box and leaves it, so that it is validated.</summary>
    Public Shared Sub TypeText(ByVal box As TextBox, ByVal text As String)
        box.Focus()
        box.Text = text
        box.FindForm().SelectNextControl(box, True, True, True, True)
        Pump()
    End Sub

    ''' <summary>Selects the grid's row, as a click on its row header does, and presses Delete.</summary>
    Public Shared Sub DeleteRow(ByVal grid As DataGrid, ByVal row As Integer)
        grid.Focus()
        grid.CurrentCell = New DataGridCell(row, 0)
        grid.Select(row)
        PressKey(grid, Keys.Delete)
    End Sub

    ''' <summary>A click, or with a button a mouse press, on the control, as the control raises it.</summary>
    Public Shared Sub Click(ByVal c As Control, Optional ByVal button As MouseButtons = MouseButtons.None)
        If button = MouseButtons.None Then
            GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {EventArgs.Empty})
        Else
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {New MouseEventArgs(button, 1, 1, 1, 0)})
        End If
        Pump()
    End Sub

    Public Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>The rows of a table of the data file in key order, read through the program's own data access.</summary>
    Public Shared Function Table(ByVal name As String) As DataTable
        Dim dt As DataTable = selectBySQL("SELECT * FROM " & name, name).Tables(name)
        dt.DefaultView.Sort = dt.Columns(0).ColumnName
        Return dt.DefaultView.ToTable()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In New ArrayList(Application.OpenForms)
            f.Dispose()
        Next
        Ticker.Dispose()
        RemoveHandler Application.ThreadException, AddressOf OnThreadException
    End Sub

End Class
