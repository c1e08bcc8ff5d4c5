Namespace pRoMiSeLanguage

    Public Class Language_Data
        ''' <summary>
        ''' One localized text; ListLangInfo returns these in a list, so position carries the
        ''' meaning.
        ''' </summary>
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage

        ' Texts of one form and group for one language, in item order (itemID -1: all items)
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Dim result As New List(Of Language_Data)
            Dim items As New List(Of KeyValuePair(Of Integer, String))
            ' The whole XML file is loaded again on every call, and a missing or malformed file
            ' throws.
            Dim doc = System.Xml.Linq.XDocument.Load(fileName)

            For Each t As System.Xml.Linq.XElement In doc.Root.Elements("Text")
                ' FormID, GroupID and LangID must be present and numeric on every Text element: a
                ' missing attribute gives a null reference and a non-number makes CInt throw.
                If CInt(t.Attribute("FormID").Value) = formID AndAlso CInt(t.Attribute("GroupID").Value) = groupID AndAlso CInt(t.Attribute("LangID").Value) = langID Then
                    Dim item As Integer = CInt(t.Attribute("ItemID").Value)
                    ' An itemID of -1 keeps every item of the form, group and language; any other
                    ' value keeps only that item.
                    If itemID = -1 OrElse item = itemID Then
                        items.Add(New KeyValuePair(Of Integer, String)(item, t.Value))
                    End If
                End If
            Next

            ' Sorting by ItemID makes the result follow item order, so texts found as items 3, 1,
            ' 2 come back as the texts of items 1, 2, 3. List.Sort is not stable, so texts sharing
            ' an ItemID have no fixed order.
            items.Sort(Function(a, b) a.Key.CompareTo(b.Key))
            ' Only the text is kept, not the ItemID, so callers pick texts by index in the sorted
            ' list.
            For i = 0 To items.Count - 1
                Dim data As New Language_Data
                data.Lang = items(i).Value
                result.Add(data)
            Next
            Return result
        End Function

    End Class

End Namespace
