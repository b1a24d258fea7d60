Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp

    ''' <summary>
    ''' Turns LIST output lines in Unix or MS-DOS form into directory list items.
    ''' </summary>
    Public Class DirectoryListParser

        ''' <summary>
        ''' Unix form: permissions, links, owner, group, size, month, day, time or year, name.
        ''' The name is the rest of the line, inner spaces kept.
        ''' </summary>
        Private Shared ReadOnly unixLine As New Regex( _
            "^(?<permissions>[-dlbcpsDLBCPS][-rwxsStTlL]{9}\S*)\s+(?<inodes>\d+)\s+(?<owner>\S+)\s+(?<group>\S+)\s+" & _
            "(?<size>\d+)\s+(?<month>[A-Za-z]{3})\s+(?<day>\d{1,2})\s+(?:(?<time>\d{1,2}:\d{2})|(?<year>\d{4}))\s(?<name>.+)$")

        ''' <summary>
        ''' MS-DOS form: date, time, &lt;DIR&gt; or size, name.
        ''' </summary>
        Private Shared ReadOnly msdosLine As New Regex( _
            "^(?<date>\d{1,2}-\d{1,2}-\d{2,4})\s+(?<time>\d{1,2}:\d{2}\s*[AaPp][Mm])\s+(?:(?<dir><DIR>)|(?<size>\d+))\s+(?<name>.+)$")

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Parses every entry line; blank lines, "total N", "." and ".." are skipped, and lines in
        ''' neither form are traced and skipped.
        ''' </summary>
        Public Shared Function ParseDirectoryList(ByVal lines() As String) As DirectoryListItem()
            Dim items As New List(Of DirectoryListItem)
            If lines Is Nothing Then Return items.ToArray()

            For Each line As String In lines
                Dim item As DirectoryListItem = ParseLine(line)
                If item IsNot Nothing AndAlso item.Name <> "." AndAlso item.Name <> ".." Then
                    items.Add(item)
                End If
            Next
            Return items.ToArray()
        End Function

        ''' <summary>
        ''' Parses the first entry of a LIST output, which may hold several lines; Nothing when
        ''' no line parses.
        ''' </summary>
        Public Shared Function ParseDirectoryListItem(ByVal text As String) As DirectoryListItem
            If text Is Nothing Then Return Nothing

            For Each line As String In text.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim item As DirectoryListItem = ParseLine(line)
                If item IsNot Nothing Then Return item
            Next
            Return Nothing
        End Function

        Private Shared Function ParseLine(ByVal line As String) As DirectoryListItem
            If line Is Nothing Then Return Nothing
            line = line.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            If line.Trim().Length = 0 OrElse line.StartsWith("total ") Then Return Nothing

            Dim match As Match = unixLine.Match(line)
            If match.Success Then
                Dim [date] As String = match.Groups("month").Value & " " & match.Groups("day").Value
                Dim time As String = match.Groups("time").Value
                If match.Groups("year").Success Then
                    [date] &= " " & match.Groups("year").Value
                End If
                Return New UnixDirectoryListItem( _
                    match.Groups("permissions").Value, _
                    Long.Parse(match.Groups("inodes").Value), _
                    match.Groups("owner").Value, _
                    match.Groups("group").Value, _
                    Long.Parse(match.Groups("size").Value), _
                    [date], _
                    time, _
                    match.Groups("name").Value)
            End If

            match = msdosLine.Match(line)
            If match.Success Then
                Dim isDirectory As Boolean = match.Groups("dir").Success
                Dim size As Long = 0
                If Not isDirectory Then size = Long.Parse(match.Groups("size").Value)
                Return New MSDOSDirectoryListItem( _
                    match.Groups("date").Value, _
                    match.Groups("time").Value.Replace(" ", ""), _
                    isDirectory, _
                    size, _
                    match.Groups("name").Value)
            End If

            Ftp.Trace("Unrecognized directory list line - " & line)
            Return Nothing
        End Function

    End Class

End Namespace
