' Looks up translated text in this assembly's "MinoLor.language" resources and falls back to the
' lookup key itself.
Imports System.Reflection
Imports System.Resources

Public Module TranslationHelper
    Private _rm As ResourceManager

    Public ReadOnly Property AppResourceManager As ResourceManager
        Get
            ' A new ResourceManager is built on every access.
            _rm = New ResourceManager("MinoLor.language", Assembly.GetExecutingAssembly())
            Return _rm
        End Get
    End Property

    Public Function Translate(originalStr As String) As String
        Dim translation As String
        translation = AppResourceManager.GetString(originalStr)

        ' With no entry, Translate("Save") returns "Save".
        If String.IsNullOrEmpty(translation) Then translation = originalStr
        Return translation
    End Function
End Module
