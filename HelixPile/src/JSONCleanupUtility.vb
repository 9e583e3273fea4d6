Imports System.IO
Imports System.Text.RegularExpressions

Public Class JSONCleanupUtility

    ''' <summary>
    ''' Cleans up Human-generated JSON file to make it parseable
    ''' </summary>
    Public Shared Function CleanupJSONFile(inputFilePath As String, outputFilePath As String) As Boolean
        Try
            Console.WriteLine($"Cleaning up: {Path.GetFileName(inputFilePath)}")

            Dim originalContent As String = File.ReadAllText(inputFilePath)
            Dim cleanedContent As String = CleanupJSONContent(originalContent)

            ' An existing output file is overwritten.
            File.WriteAllText(outputFilePath, cleanedContent)
            Console.WriteLine($"Cleaned file saved: {Path.GetFileName(outputFilePath)}")

            Return True
        Catch ex As Exception
            ' Any read, cleanup or write failure is reported as False, not rethrown.
            Console.WriteLine($"Error cleaning {Path.GetFileName(inputFilePath)}: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Main cleanup method that fixes common JSON issues
    ''' </summary>
    Public Shared Function CleanupJSONContent(jsonContent As String) As String
        Dim cleaned As String = jsonContent

        ' Step 1: Fix trailing commas
        cleaned = FixTrailingCommas(cleaned)

        ' Step 2: Fix missing opening braces after array declarations
        cleaned = FixMissingBraces(cleaned)

        ' Step 3: Fix overall structural issues
        cleaned = FixStructuralIssues(cleaned)

        ' Step 4: Normalize whitespace and line endings
        cleaned = NormalizeWhitespace(cleaned)

        Return cleaned
    End Function

    ''' <summary>
    ''' Removes trailing commas before closing brackets and braces
    ''' </summary>
    Private Shared Function FixTrailingCommas(content As String) As String
        ' Pattern to find trailing commas before closing braces/brackets
        ' Handles cases like: ",   }" or ",   ]" with whitespace between
        Dim trailingCommaPattern As String = ",(\s*})"
        ' $1 keeps the whitespace and the brace. For example, ",\n  }" becomes "\n  }".
        content = Regex.Replace(content, trailingCommaPattern, "$1")

        ' Also handle comma before closing bracket
        Dim trailingBracketPattern As String = ",(\s*])"
        content = Regex.Replace(content, trailingBracketPattern, "$1")

        Return content
    End Function

    ''' <summary>
    ''' Fixes missing opening braces after array declarations
    ''' </summary>
    Private Shared Function FixMissingBraces(content As String) As String
        ' Fix the piles array - missing opening brace after "piles": [
        Dim pattern As String = """piles"":\s*\[\s*(""case_id"")"
        content = Regex.Replace(content, pattern, """piles"": [ { $1")

        ' Fix stages and design_sections arrays - missing opening brace
        For Each pattern In {"""stages"":\s*\[\s*(""Stage"")", """design_sections"":\s*\[\s*(""design_section_index"")"}
            ' The match holds exactly one "[", so only that bracket gains the brace. For example,
            ' "stages": [ "Stage" becomes "stages": [ { "Stage".
            content = Regex.Replace(content, pattern, Function(m) m.Value.Replace("[", "[ {"))
        Next

        Return content
    End Function

    ''' <summary>
    ''' Fixes overall structural JSON issues
    ''' </summary>
    Private Shared Function FixStructuralIssues(content As String) As String
        ' Split into lines for better processing
        Dim lines As String() = content.Split({Environment.NewLine, vbLf, vbCr}, StringSplitOptions.None)
        Dim fixedLines As New List(Of String)

        For i As Integer = 0 To lines.Length - 1
            ' Tests use this trimmed copy, but lines(i) is what gets emitted, so the original
            ' indentation survives.
            Dim line As String = lines(i).Trim()

            ' Keep empty lines as they are
            If String.IsNullOrWhiteSpace(line) Then
                ' Whitespace-only lines are stored empty because line is trimmed.
                fixedLines.Add(line)
                Continue For
            End If

            ' Check for array declarations that are missing opening brace
            If ShouldHaveOpeningBrace(line, i, lines) Then
                If Not line.TrimStart().StartsWith("{") Then
                    Dim indentation As String = GetIndentation(lines(i))
                    ' A line holding only "{" goes above the field, indented to match it.
                    fixedLines.Add(indentation & "{")
                    fixedLines.Add(lines(i)) ' Add the original line with original indentation
                Else
                    fixedLines.Add(lines(i))
                End If
            Else
                fixedLines.Add(lines(i))
            End If

            ' Add missing closing braces before array closing brackets
            If NeedsClosingBrace(line, i, lines) Then
                Dim indentation As String = GetIndentation(lines(i))
                fixedLines.Add(indentation & "}")
            End If
        Next

        ' All line endings come out as Environment.NewLine, whatever the input used.
        Return String.Join(Environment.NewLine, fixedLines)
    End Function

    Private Shared Function ShouldHaveOpeningBrace(line As String, index As Integer, lines As String()) As Boolean
        ' Check if this line is a field that should be inside an object but might be missing its opening brace
        If line.Contains(":") AndAlso line.StartsWith("""") Then
            ' Only the first field straight after the array's "[" can be missing its brace.
            ' This cheap test runs first, so the backward walk of GetArrayContext is rare.
            Dim prevIndex As Integer = index - 1
            While prevIndex >= 0 AndAlso String.IsNullOrWhiteSpace(lines(prevIndex))
                prevIndex -= 1
            End While
            If Not (prevIndex >= 0 AndAlso lines(prevIndex).Trim().EndsWith("[")) Then Return False
            Dim sectionType As String = GetArrayContext(index, lines)
            Return sectionType = "piles" OrElse sectionType = "stages" OrElse sectionType = "design_sections"
        End If
        Return False
    End Function

    Private Shared Function NeedsClosingBrace(line As String, index As Integer, lines As String()) As Boolean
        ' This is a simplified check - in practice you might need more sophisticated logic
        Return False
    End Function

    Private Shared Function GetArrayContext(index As Integer, lines As String()) As String
        ' Look backwards to find which array context we're in
        For i As Integer = index - 1 To 0 Step -1
            Dim prevLine As String = lines(i).Trim()
            If prevLine.Contains("""piles"":") AndAlso prevLine.Contains("[") Then
                Return "piles"
            ElseIf prevLine.Contains("""stages"":") AndAlso prevLine.Contains("[") Then
                Return "stages"
            ElseIf prevLine.Contains("""design_sections"":") AndAlso prevLine.Contains("[") Then
                Return "design_sections"
            ElseIf prevLine.Contains("]") Then
                Exit For ' We've gone past the current array
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Only leading spaces and tabs are counted, so an unindented line gives "".
    ''' </summary>
    Private Shared Function GetIndentation(line As String) As String
        Dim indentation As String = ""
        For Each c As Char In line
            If c = " "c OrElse c = vbTab Then
                indentation &= c
            Else
                Exit For
            End If
        Next
        Return indentation
    End Function

    ''' <summary>
    ''' Normalizes whitespace and ensures consistent line endings
    ''' </summary>
    Private Shared Function NormalizeWhitespace(content As String) As String
        ' Remove trailing whitespace from lines
        Dim lines As String() = content.Split({Environment.NewLine, vbLf, vbCr}, StringSplitOptions.None)
        Dim cleanedLines As New List(Of String)

        For Each line As String In lines
            ' Remove trailing whitespace but preserve leading indentation
            Dim cleanedLine As String = line.TrimEnd()
            cleanedLines.Add(cleanedLine)
        Next

        Return String.Join(Environment.NewLine, cleanedLines)
    End Function

    ''' <summary>
    ''' Cleans up all JSON files in a directory
    ''' </summary>
    Public Shared Sub CleanupJSONDirectory(inputDirectory As String, outputDirectory As String)
        Try
            ' Ensure output directory exists
            If Not Directory.Exists(outputDirectory) Then
                Directory.CreateDirectory(outputDirectory)
            End If

            ' Get all JSON files in input directory
            Dim jsonFiles As String() = Directory.GetFiles(inputDirectory, "*.json")

            Console.WriteLine($"Found {jsonFiles.Length} JSON files to clean up...")

            Dim successCount As Integer = 0
            Dim errorCount As Integer = 0

            For Each jsonFile As String In jsonFiles
                ' The "cleaned_" prefix keeps originals intact when both folders are the same.
                Dim outputFile As String = Path.Combine(outputDirectory, $"cleaned_{Path.GetFileName(jsonFile)}")

                ' CleanupJSONFile catches its own errors, so one bad file is counted and the loop
                ' continues.
                If CleanupJSONFile(jsonFile, outputFile) Then
                    successCount += 1
                Else
                    errorCount += 1
                End If
            Next

            Console.WriteLine($"Cleanup complete: {successCount} successful, {errorCount} errors")

        Catch ex As Exception
            Console.WriteLine($"Error in batch cleanup: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Provides advanced cleanup for complex JSON structures
    ''' </summary>
    Public Shared Function AdvancedCleanup(jsonContent As String) As String
        Try
            ' First do basic cleanup
            Dim cleaned As String = CleanupJSONContent(jsonContent)

            ' Additional advanced cleanup for specific issues in the DaldaDex format
            cleaned = FixDaldaDexSpecificIssues(cleaned)

            Return cleaned
        Catch ex As Exception
            Console.WriteLine($"Advanced cleanup failed: {ex.Message}")
            ' This fallback runs outside the Try, so an exception here reaches the caller.
            Return CleanupJSONContent(jsonContent)
        End Try
    End Function

    Private Shared Function FixDaldaDexSpecificIssues(content As String) As String
        ' Fix the specific issue where piles array is missing the opening brace
        Dim pilesFix As String = """piles"":\s*\[\s*(""case_id""[^]]+)\]"
        content = Regex.Replace(content, pilesFix,
                              Function(m) $"""piles"": [ {{ {m.Groups(1).Value} }} ]",
                              RegexOptions.Singleline)

        Return content

    End Function
End Class
