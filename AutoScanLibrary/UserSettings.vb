Imports System.Configuration

''' <summary>
''' Settings whose Save keeps every value under Mono, which writes a setting that was not set since it
''' was loaded as an empty value: each one is set again before saving.
''' </summary>
Public MustInherit Class UserSettings
    Inherits ApplicationSettingsBase

    Public Overrides Sub Save()
        For Each value As SettingsPropertyValue In PropertyValues
            value.PropertyValue = value.PropertyValue
        Next
        MyBase.Save()
    End Sub

End Class
