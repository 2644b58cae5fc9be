' Reads an XML file whose root holds Text elements, keeps those matching a page, group and
' language, and optionally one item, and returns their values sorted by item.
Imports System.IO

Namespace pRoMiSeLanguage
    Public Class Language_Data
        Public Property Lang As String
    End Class

    Public Class pRoMiSeLanguage
        ' The texts of one page and group in one language, in item order; itemID -1 takes every item.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal path As String) As List(Of Language_Data)
            Using reader As New StreamReader(path)
                ' CInt sorts ItemIDs as numbers, so 2, 10, 9 come back as 2, 9, 10.
                Return (From text In XDocument.Load(reader).Root.Elements("Text")
                        Where text.@PageID = pageID And text.@GroupID = groupID And (itemID = -1 Or text.@ItemID = itemID) And text.@LangID = langID
                        Order By CInt(text.@ItemID)
                        Select New Language_Data With {.Lang = text.Value}).ToList()
            End Using
        End Function
    End Class
End Namespace
