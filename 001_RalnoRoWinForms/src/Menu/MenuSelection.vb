Namespace Menu
    ''' <summary>
    ''' Which entries each menu shows, shared by the side and the top menu. Sub-sections without
    ''' an option to show, and sections with nothing to show, are left out.
    ''' </summary>
    Friend Module MenuSelection

        Friend Delegate Function EntryFilter(entry As MenuEntry) As Boolean

        ''' <summary>
        ''' The entries of a section to show, in order, with the options of each sub-section.
        ''' </summary>
        Friend Function GetShownEntries(section As MenuSection, isShown As EntryFilter) As List(Of KeyValuePair(Of MenuEntry, List(Of MenuOption)))
            Dim result As New List(Of KeyValuePair(Of MenuEntry, List(Of MenuOption)))
            If Not isShown(section) Then Return result

            For Each entry As MenuEntry In section.Entries
                If Not isShown(entry) Then Continue For

                If TypeOf entry Is MenuSubSection Then
                    Dim options As List(Of MenuOption) = CType(entry, MenuSubSection).MenuOptions.Where(Function(o) isShown(o)).ToList()
                    If options.Count > 0 Then result.Add(New KeyValuePair(Of MenuEntry, List(Of MenuOption))(entry, options))
                Else
                    result.Add(New KeyValuePair(Of MenuEntry, List(Of MenuOption))(entry, Nothing))
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' The side menu's caption: LeftCaption, or else the top caption without its access-key
        ''' marks.
        ''' </summary>
        Friend Function GetLeftCaption(entry As MenuEntry) As String
            If Not String.IsNullOrEmpty(entry.LeftCaption) Then Return entry.LeftCaption
            If entry.TopCaption Is Nothing Then Return entry.Name
            Return entry.TopCaption.Replace("&&", ChrW(0)).Replace("&", "").Replace(ChrW(0), "&")
        End Function

    End Module
End Namespace
