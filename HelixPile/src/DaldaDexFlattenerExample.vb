Imports System.IO

Public Class DaldaDexFlattenerExample

    ''' <summary>
    ''' Example usage of DaldaDex data flattener
    ''' </summary>
    ''' <param name="jsonFilePath">Path to DaldaDex JSON file</param>
    ''' <param name="outputDirectory">Directory to save CSV files</param>
    Public Shared Sub ProcessDaldaDexJSONFile(jsonFilePath As String, outputDirectory As String)
        ' Any failure, such as a missing file, bad JSON or a write error, is only printed here;
        ' the caller gets no exception or return value to detect it.
        Try
            ' Read JSON content from file
            Dim jsonContent As String = File.ReadAllText(jsonFilePath)

            ' Process JSON content
            Dim flattener As New DaldaDexDataFlattener()
            Dim tables As Dictionary(Of String, DataTable) = DaldaDexDataFlattener.FlattenDaldaDexJSON(jsonContent)

            ' Ensure output directory exists
            If Not Directory.Exists(outputDirectory) Then
                ' Parent folders that are missing are created too, so the CSV export does not
                ' fail.
                Directory.CreateDirectory(outputDirectory)
            End If

            ' Export tables to CSV
            DaldaDexDataFlattener.ExportTablesToCSV(tables, outputDirectory)

            ' Print summary
            Console.WriteLine($"Flattened data exported to: {outputDirectory}")
            ' This runs only after the export has finished without an exception.
            For Each kvp As KeyValuePair(Of String, DataTable) In tables
                Console.WriteLine($"- {kvp.Key}: {kvp.Value.Rows.Count} rows")
            Next

        Catch ex As Exception
            Console.WriteLine($"Error processing file: {ex.Message}")
        End Try
    End Sub

End Class
