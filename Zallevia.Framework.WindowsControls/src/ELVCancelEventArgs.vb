' Cancelable event data for one grid row: the constructor wraps a C1FlexGrid Row in an ELVRowInfo,
' exposed through RowInfo.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

Public Class ELVCancelEventArgs
    Inherits CancelEventArgs

    Private mblnCancel As Boolean = False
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
