' Replacement for the Zenvitor.CommUtilities library (not served): the current language and the
' texts in the Lang/<language name>.xml files beside the program.
Imports System.Globalization
Imports System.Xml

Public Class Lang

    ''' <summary>
    ''' Set from the app info's Language at CommInfo.Init.
    ''' </summary>
    Public Shared Property CurrentLanguageName As String = "English"

    ''' <summary>
    ''' The two-letter code of the language of that English name, whatever follows it in brackets:
    ''' "Chinese" gives "zh" from "Chinese (Simplified)"; "en" when .NET knows no such language.
    ''' </summary>
    Public Shared Function GetLangCode(languageName As String) As String
        Dim culture = CultureInfo.GetCultures(CultureTypes.NeutralCultures).FirstOrDefault(Function(c) c.EnglishName.Split("("c)(0).Trim() = languageName)
        Return If(culture Is Nothing, "en", culture.TwoLetterISOLanguageName)
    End Function

    ''' <summary>
    ''' The text of the item named key in the current language's file, else in English.xml, else
    ''' the key itself.
    ''' </summary>
    Public Shared Function GetComm(key As String) As String
        For Each name In {CurrentLanguageName, "English"}
            Dim doc As XmlDocument = Nothing
            If Not m_files.TryGetValue(name, doc) Then
                Dim file = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lang", name & ".xml")
                If IO.File.Exists(file) Then
                    doc = New XmlDocument
                    doc.Load(file)
                End If
                m_files(name) = doc
            End If
            Dim node = doc?.SelectSingleNode($"/Zenvitor/item[@name='{key}']")
            If node IsNot Nothing Then Return node.InnerText
        Next
        Return key
    End Function

    ''' <summary>
    ''' Each language's file, read on first use; Nothing where there is none.
    ''' </summary>
    Private Shared ReadOnly m_files As New Dictionary(Of String, XmlDocument)
End Class
