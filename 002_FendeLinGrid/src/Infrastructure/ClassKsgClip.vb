' Keeps name/value settings in an in-memory DataSet table and builds an XML file path next to the
' running program. SetEnv inserts or updates a row, and GetEnv reads one and stores the default
' when it is missing. FilePathName fills an empty FilePath or FileName before joining them.
Imports System.IO
Imports System.Reflection
Imports System.Text

Namespace Infrastructure
Friend Class ClassKsgClip
    ''' <summary>
    ''' Created in the constructor with one table, Env01, holding EnvName and Value columns; SetEnv
    ''' and GetEnv both look rows up in it.
    ''' </summary>
    Private dataSet As DataSet

    Friend FilePath As String
    Friend FileName As String

    Friend Sub New()
        dataSet = New DataSet("Ks102")

        dataSet.Tables.Add("Env01")
        Dim envTable = dataSet.Tables("Env01")
        envTable.Columns.Add("EnvName")
        envTable.Columns.Add("Value")
    End Sub

    Friend Function FilePathName() As String
        Dim sb As New StringBuilder
        If String.IsNullOrEmpty(FilePath) Then
            FilePath = Environment.CurrentDirectory
        End If
        If String.IsNullOrEmpty(FileName) Then
            ' Example: an entry assembly named App.exe gives App_exe, so the path ends in
            ' App_exe_Ks102.xml.
            FileName = Path.GetFileName(Assembly.GetEntryAssembly.Location)
            FileName = FileName.Replace(".", "_")
        End If

        sb.Clear()
        sb.Append(FilePath)
        ' FilePath is never empty here because it was filled above, so Last has a character to
        ' check.
        If FilePath.Last <> Path.DirectorySeparatorChar Then
            sb.Append(Path.DirectorySeparatorChar)
        End If
        sb.Append(FileName)
        sb.Append("_Ks102.xml")

        Return sb.ToString
    End Function

    Friend Sub SetEnv(ByVal envName As String, ByVal value As String)
        Dim determine = False
        For Each table As DataTable In dataSet.Tables
            If table.TableName = "Env01" Then
                determine = True
                Exit For
            End If
        Next
        Dim envTable = dataSet.Tables("Env01")
        Dim dataView = envTable.DefaultView
        ' Doubling quotes keeps a name like O'Neil a valid filter literal; the filter remains set
        ' on the shared DefaultView afterwards.
        dataView.RowFilter = "EnvName = '" & Replace(envName, "'", "''") & "'"

        Dim dataRow As DataRow
        If dataView.Count = 0 Then
            dataRow = envTable.NewRow
            dataRow.Item("EnvName") = envName
            dataRow.Item("Value") = value
            envTable.Rows.Add(dataRow)
        Else
            dataView(0).Item("Value") = value
        End If
    End Sub

    Friend Function GetEnv(ByVal envName As String, ByVal defaultValue As String) As String
        Dim envTable = dataSet.Tables("Env01")
        Dim dataView = envTable.DefaultView
        dataView.RowFilter = "EnvName = '" & Replace(envName, "'", "''") & "'"

        ' A missing name is stored with defaultValue, so later calls return it; the new row
        ' matches the active filter, so dataView(0) finds it.
        If dataView.Count = 0 Then
            Dim dataRow = envTable.NewRow
            dataRow.Item("EnvName") = envName
            dataRow.Item("Value") = defaultValue
            envTable.Rows.Add(dataRow)
        End If

        Return dataView(0).Item("Value").ToString
    End Function

End Class
End Namespace
