''' <summary>Nodal results of one pile of the pile-group finite-element analysis.</summary>
Public Class ResultNodes
End Class
