''' <summary>
''' Holds a full file path split at its last backslash into a folder and a name, and shows the name
''' as its text. Two instances are equal when their rejoined paths match.
''' </summary>
Public Class RecentFile

    Private myFilePath As String
    Private myFileName As String

    Public Sub New(ByVal fileFullPath As String)
        ' For "C:\Data\pile.hp", this gives folder "C:\Data" and name "pile.hp". With no
        ' backslash, LastIndexOf returns -1 and Substring throws.
        myFilePath = fileFullPath.Substring(0, fileFullPath.LastIndexOf("\"))
        myFileName = fileFullPath.Substring(fileFullPath.LastIndexOf("\") + 1)
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return myFilePath
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return myFileName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return myFileName
    End Function

    Public Function GetFullPath() As String
        ' Rejoins with one backslash, giving back the path passed to New.
        Return myFilePath & "\" & myFileName
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Nothing or any other type fails the TypeOf test and gives False.
        If TypeOf obj Is RecentFile AndAlso CType(obj, RecentFile).GetFullPath() = GetFullPath() Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
