' Plays a sound file through one SoundPlayer kept per instance; load or play failures are shown in
' a message box.
Imports System.Media
Public Class clsSonido
    Dim player As Object = New SoundPlayer
    Public Sub sonido(ByVal sArchivo As String)
        Try
            With player
                .SoundLocation = sArchivo
                .LoadAsync()
                .play()
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
