Imports System.Data.SqlClient
Namespace Common
Public Class SQLPKFill
    ''' <summary>
    ''' Reads the highest fixed-width number after the prefix zdybm in fieldname, adds one, and
    ''' left-pads it with zeros to xhws digits.
    ''' </summary>
    Public Shared Function GetBm(ByVal fieldname As String, ByVal tablename As String, ByVal zdybm As String, ByVal xhws As Integer, ByVal conString As String) As String
        Dim sqlcon As New SqlConnection(conString)
        Dim sqlcmd As New SqlCommand
        Dim sqldr As SqlDataReader = Nothing
        Dim returnstr, subreturnstr As String
        Dim kjzws, index, returnindex As Integer
        sqlcmd.Connection = sqlcon
        ' The substring starts just after the prefix and is xhws characters long; LIKE with a
        ' trailing wildcard matches only rows with that prefix.
        sqlcmd.CommandText = "select max(substring(" & fieldname & "," & (zdybm.Length + 1).ToString & "," & CType(xhws, String) & ")) from " & tablename & " where " & fieldname & " like @zdybm"
        sqlcmd.Parameters.AddWithValue("@zdybm", zdybm & "%")
        Try
        sqlcon.Open()
        sqldr = sqlcmd.ExecuteReader

        returnstr = ""
        If sqldr.Read Then
            If Not (sqldr(0).ToString Is Nothing) Then
                subreturnstr = sqldr(0).ToString
                ' When no row matches, MAX gives DBNull, whose ToString is empty, so numbering
                ' starts at 1.
                If subreturnstr.Trim.Equals(String.Empty) Then
                    index = 0
                Else
                    index = Convert.ToInt32(subreturnstr)
                End If
                index += 1
                kjzws = index.ToString.Length
                returnstr = ""
                ' Example: prefix "AB", xhws 4, max "0041" gives 42 and two zeros, so "AB0042"; a
                ' number longer than xhws gets no padding.
                For returnindex = 1 To xhws - kjzws
                    returnstr += "0"
                Next
                returnstr += index.ToString
            Else
                index = 1
                Do While index < xhws
                    returnstr += "0"
                    index += 1
                Loop
                returnstr += "1"
            End If
        End If
        Finally
            ' Runs even when the query or Convert.ToInt32 throws.
            If sqldr IsNot Nothing Then sqldr.Close()
            sqlcon.Close()
        End Try
        ' If Read finds no row, only the prefix is returned.
        Return zdybm + returnstr
    End Function
End Class
End Namespace
