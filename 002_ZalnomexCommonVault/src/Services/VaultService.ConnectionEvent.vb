Imports System.IO
Imports Zalnomex.Common.Vault.Enums
Imports Autodesk.Connectivity.WebServices
Imports System.Drawing.Imaging
Imports Zalnomex.Common.Vault.Extensions
Imports Zalnomex.Common.Vault.Models
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections

Namespace Services
    Partial Public Class VaultService

        ''' <summary>
        ''' Add a Connection Watcher , to update DefaultConnection when Vault connection changes
        ''' </summary>
        Private Sub AddConnectionEvent()
            ' The fields are Shared, so this guard attaches the handlers only once for all
            ' instances. Without it, each call would add another pair of handlers and every login
            ' or logout would raise OnVaultConnetionChanged several times.
            If Not _connectionChangedEventHandled Then
                AddHandler Autodesk.DataManagement.Client.Framework.Vault.Library.ConnectionManager.ConnectionEstablished,
                    Sub(sender, e)
                        ' The field is updated before the event is raised, so handlers reading
                        ' _connection already see the new login.
                        _connection = e.Connection
                        RaiseEvent OnVaultConnetionChanged(sender, e, VaultConnectionChange.LogIn)
                    End Sub
                AddHandler Autodesk.DataManagement.Client.Framework.Vault.Library.ConnectionManager.ConnectionReleased,
                    Sub(sender, e)
                        ' Cached state is reset before the connection field changes and before
                        ' listeners hear of the logout, so no handler sees stale data.
                        ResetEnvironment()
                        ' The released connection is no longer valid, so the field is set to
                        ' Nothing here.
                        _connection = Nothing
                        RaiseEvent OnVaultConnetionChanged(sender, e, VaultConnectionChange.LogOut)
                    End Sub
                _connectionChangedEventHandled = True
                ' _instance is set only on the first call, together with the handlers.
                _instance = Me
            End If
        End Sub

        ''' <summary>
        ''' set the properties to the given value.
        ''' </summary>
        ''' <param name="ent">The given <see cref="IEntity">entity</see>.</param>
        ''' <param name="pVals">The given <see cref="Dictionary(Of PropDef, Object)">properties and values</see></param>
        ''' <returns><see cref="IEnumerable(Of IEntity)">Entities</see></returns>
        Public Function SetPropertyValue(ByRef ent As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, pVals As Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object)) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            Dim ents As New Dictionary(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object))
            ' A one-entry map lets the single-entity overloads reuse the batch path of
            ' SetPropertyValues.
            ents.Add(ent, pVals)
            Return SetPropertyValues(ents)
        End Function

        ''' <summary>
        ''' set the properties to the given value.
        ''' </summary>
        ''' <param name="ent">The given <see cref="IEntity">entity</see>.</param>
        ''' <param name="pName">The name of the properties to set the given <paramref name="val">value</paramref>.</param>
        ''' <param name="val">The property value.</param>
        ''' <returns><see cref="IEnumerable(Of IEntity)">Entities</see></returns>
        Public Function SetPropertyValue(ByRef ent As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, pName As String, val As Object) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            ' The property is matched by SysName, not display name. First throws if no property of
            ' this entity class has that SysName.
            Dim pVals As New Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object) From {{Me(ent.EntityClass.ServerId).First(Function(p) p.SysName = pName), val}}
            Dim ents As New Dictionary(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object))
            ents.Add(ent, pVals)
            Return SetPropertyValues(ents)
        End Function

        ''' <summary>
        ''' set the properties to the given value.
        ''' </summary>
        ''' <param name="ent">The given <see cref="IEntity">entity</see>.</param>
        ''' <param name="pVals">The given <see cref="Dictionary(Of PropDef, Object)">properties and values</see></param>
        ''' <returns><see cref="IEnumerable(Of IEntity)">Entities</see></returns>
        Public Function SetPropertyValue(ByRef ent As Autodesk.Connectivity.WebServices.File, pVals As Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object)) As IEnumerable(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            Dim ents As New Dictionary(Of Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object))
            ' The web-service File is wrapped in a FileIteration on the current Connection, so a
            ' connection must exist before this call.
            ents.Add(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(Connection, ent), pVals)
            Return SetPropertyValues(ents)
        End Function
    End Class
End Namespace
