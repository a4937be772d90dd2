' Prepares settings when constructed, upgrading earlier saved values once and making sure
' LastFiles is never Nothing.
Namespace My

    Partial Friend NotInheritable Class MySettings

        Public Sub New()
            If Me.Update Then
                Me.Upgrade()
                ' Clearing the flag and saving stops the upgrade from running again.
                Me.Update = False
                Me.Save()
            End If
            If Me.LastFiles Is Nothing Then
                Me.LastFiles = New System.Collections.Specialized.StringCollection
            End If
        End Sub

    End Class

End Namespace
