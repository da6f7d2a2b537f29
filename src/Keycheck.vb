''' <summary>
''' Forces typed characters to upper case when called in Characters mode.
''' </summary>
Module Keycheck
    Enum KeyModes
        Characters = 1
    End Enum

    Public Sub KeyPress(ByVal Mode As KeyModes, ByRef e As System.Windows.Forms.KeyPressEventArgs)
        If Mode = KeyModes.Characters Then
            e.KeyChar = UCase(e.KeyChar)
        End If
    End Sub

End Module
