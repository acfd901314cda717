Imports System.IO
Imports System.Xml.Linq

Namespace pRoMiSeLanguage
    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage

        ' Texts of one section of a page in file order; itemID -1 gives every item.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal path As String) As List(Of Language_Data)
            Dim result As New List(Of Language_Data)
            Dim doc As XDocument
            ' The file is read in full on every call and closed before the elements are walked.
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
                doc = XDocument.Load(fs)
            End Using
            ' IDs are compared as strings, so an attribute written as "01" does not match page 1.
            For Each page As XElement In doc.Root.Elements("Page").Where(Function(p) p.@ID = pageID.ToString())
                For Each section As XElement In page.Elements("Section").Where(Function(s) s.@ID = sectionID.ToString())
                    For Each item As XElement In section.Elements("Item")
                        If itemID = -1 Or item.@ID = itemID.ToString() Then
                            ' The text comes from the attribute named L plus the language number,
                            ' for example L2 for langID 2. An item lacking that attribute still
                            ' adds "", so the list keeps one entry per matched item.
                            Dim text As XAttribute = item.Attribute("L" & langID)
                            result.Add(New Language_Data With {.Lang = If(text Is Nothing, "", text.Value)})
                        End If
                    Next
                Next
            Next
            Return result
        End Function

    End Class
End Namespace
