Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono writes every setting that still holds its default value as an empty value, so each
        ''' one is set to its own value before saving.
        ''' </summary>
        Public Overrides Sub Save()
            For Each lvProperty As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(lvProperty.Name) = Me(lvProperty.Name)
            Next
            MyBase.Save()
        End Sub

    End Class

End Namespace
