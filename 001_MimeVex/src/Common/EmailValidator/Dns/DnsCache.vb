' Keeps DNS results in one list that holds two kinds of entries: single Resource objects, which
' replace an equal entry when added again, and CacheRecord entries keyed by name and type, which
' are the only ones lookup searches.
Namespace Common.EmailValidator.Dns
Friend Class DnsCache

    Private cache As New ArrayList

    Public Sub add(ByVal resource As Resource)

        ' Update a cached resource if the record is updated and bump down the
        ' prority.
        For i As Integer = 0 To cache.Count - 1

            If TypeOf cache(i) Is Resource AndAlso resource.Equals(CType(cache(i), Resource)) = True Then
                cache(i) = resource
                Return
            End If

        Next

        cache.Add(resource)

    End Sub

    Public Sub add(ByVal name As String, ByVal type As DnsTypes, _
     ByVal r As ArrayList)

        Dim cachedRecord As New CacheRecord

        cachedRecord.name = name
        cachedRecord.type = type
        cachedRecord.resources = r

        ' Appended without a duplicate check, so lookup returns the earliest entry for a name and
        ' type.
        cache.Add(cachedRecord)

    End Sub

    Public Function lookup(ByVal name As String, ByVal type As DnsTypes) As ArrayList

        For i As Integer = 0 To cache.Count - 1

            If Not TypeOf cache(i) Is CacheRecord Then Continue For

            Dim cachedRecord As CacheRecord = CType(cache(i), CacheRecord)

            ' Names compare case-insensitively, so Example.COM matches example.com.
            If cachedRecord.name.ToLower = name.ToLower AndAlso _
             cachedRecord.type = type Then

                Return cachedRecord.resources

            End If

        Next

        ' A miss returns a new empty list rather than Nothing.
        Return New ArrayList    ' Empty

    End Function

End Class
End Namespace
