' Loads rm with lang_en resources when the language setting equals EN and with lang_sp otherwise,
' then saves the settings.
Imports System.Resources

Module lang
    Public rm As ResourceManager

    Public Sub changeLanguage()



        If My.Settings.language.Equals("EN") Then
            rm = My.Resources.lang_en.ResourceManager
        Else
            rm = My.Resources.lang_sp.ResourceManager
        End If

        My.Settings.Save()
    End Sub

End Module
