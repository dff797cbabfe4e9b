' Pairs a source and a target Vault property definition; both stay Nothing until assigned.
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class CopyProperty

#Region "Constructor"

        Sub New()

        End Sub

#End Region

#Region "Properties"

        Property FromPropertyDefinition As PropDef
        Property ToPropertyDefinition As PropDef

#End Region

    End Class
End Namespace
