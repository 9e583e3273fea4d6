' Declares Form_Foundations with no members, importing Windows Forms and netDxf namespaces.
Imports System.Windows.Forms
Imports netDxf
Imports netDxf.Tables
Imports netDxf.Entities
Imports netDxf.Blocks
Imports netDxf.Header
Public Class Form_Foundations
End Class
