''' <summary>
''' Returns a new list, in store order, of those GroupStore groups whose PublicGroup flag is set; an
''' empty store gives an empty list.
''' </summary>
Public NotInheritable Class GroupDirectory
    Public _store As New GroupStore

    Public Sub New()

    End Sub

    Public Function GetPublicGroups() As List(Of Group)
        Dim tmpList As New List(Of Group)
        Dim iGroup As Group

        If Me._store.GetGroups.Count > 0 Then
            For Each iGroup In Me._store.GetGroups
                If iGroup.PublicGroup Then
                    tmpList.Add(iGroup)
                End If
            Next
        End If

        Return tmpList
    End Function

End Class
