' Declares shared cost-module state: an integer stage value and a cost-items switch that is on by
' default.
Imports System.Net.WebRequestMethods
Imports System.Numerics
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports HelixPile.C_PhysicalCalculation


Partial Module MOD_COST

    ''' <summary>
    ''' Starts at zero until assigned, because Visual Basic zero-initializes integer fields.
    ''' </summary>
    Public C_REF_Stage As Integer
    Public EnableCostItems As Boolean = True

End Module
