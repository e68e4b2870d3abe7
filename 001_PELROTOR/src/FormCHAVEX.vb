Imports ZwSoft.ZwCAD.DatabaseServices

''' <summary>
''' Modal window: the user types a drive letter and is shown the key that VALNEROINFOCHAVEX gives
''' for it.
''' </summary>
Public Class FormCHAVEX
    Inherits Form

    Private WithEvents TXTLETRA As New TextBox With {.Name = "TXTLETRA", .MaxLength = 1}
    Private WithEvents BTNCHAVE As New Button With {.Name = "BTNCHAVE", .Text = "Chave", .Top = 30}
    Private LBLCHAVE As New Label With {.Name = "LBLCHAVE", .Top = 60}

    Public Sub New()
        Text = "Chave"
        Controls.AddRange(New Control() {TXTLETRA, BTNCHAVE, LBLCHAVE})
        AcceptButton = BTNCHAVE
    End Sub

    Private Sub BTNCHAVE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNCHAVE.Click
        Dim rb As ResultBuffer = New PELROTOR().VALNEROINFOCHAVEX(New ResultBuffer( _
            New TypedValue(CType(LispDataType.Text, Integer), TXTLETRA.Text)))
        LBLCHAVE.Text = CType(rb.AsArray(0), TypedValue).Value
    End Sub

End Class
