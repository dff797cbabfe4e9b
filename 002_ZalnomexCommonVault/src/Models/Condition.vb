' Describes one test of a Vault property definition against a value, using a chosen condition
' operator.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Enums
Imports System.ComponentModel

Namespace Models
    Public Class Condition
        Implements INotifyPropertyChanged, ICloneable

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Value As Object
        Public Property PropertyDefinition As PropDef
        Public Property ValidationCondition As Enums.Condition

        ''' <summary>
        ''' Copies the three properties by assignment, so a reference-typed Value and the PropDef
        ''' object are shared between the original and the clone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim conditionClone = New Condition() With {.PropertyDefinition = PropertyDefinition,
                                    .ValidationCondition = ValidationCondition,
                                    .Value = Value}
            Return conditionClone
        End Function

    End Class
End Namespace
