''' <summary>
''' The typed data set that the designers place on frmInputBai and frmToriHistory. Neither reads a
''' table from it.
''' </summary>
Public Class dsKabu
    Inherits DataSet
End Class
