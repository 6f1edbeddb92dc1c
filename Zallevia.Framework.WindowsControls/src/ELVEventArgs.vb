' Non-cancelable event data that wraps a C1FlexGrid Row in an ELVRowInfo for handlers.
Imports C1.Win.C1FlexGrid

Public Class ELVEventArgs
    Inherits EventArgs

    Private mobjRow As ELVRowInfo

    Friend Sub New(ByVal fgRow As Row)
        mobjRow = New ELVRowInfo(fgRow)
    End Sub

    Public ReadOnly Property RowInfo() As ELVRowInfo
        Get
            Return mobjRow
        End Get
    End Property
End Class
