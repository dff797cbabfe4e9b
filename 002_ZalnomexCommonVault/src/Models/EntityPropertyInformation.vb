' Works out, for one Vault entity, its property instances and definitions, and which of the given
' definitions it lacks or already has. Each public property is computed lazily on first read and
' then cached, so later changes to the inputs are not seen. PropertyDefintionsToAdd reads
' PropertyInstances, and PropertyDefintionsToRemove reads PropertyDefintions, which in turn reads
' PropertyInstances.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services

Namespace Models
    Public Class EntityPropertyInformation

        ''' <summary>
        ''' propInsts may be Nothing, which makes PropertyInstances query the server. The two
        ''' definition lists are used with Where, so each must be non-Nothing before its matching
        ''' property is read.
        ''' </summary>
        Public Sub New(entity As IEntity, propInsts As IEnumerable(Of PropInst), addPropdefs As IEnumerable(Of PropDef), removePropDefs As IEnumerable(Of PropDef))
            Me.Entity = entity
            Me._pInsts = propInsts
            Me._pdefsToAdd = addPropdefs
            Me._pdefsToRemove = removePropDefs
        End Sub

        Property Entity As IEntity
        Property VaultService As VaultService = VaultService.Instance

        Private ReadOnly _pdefsToAdd As IEnumerable(Of PropDef)
        Private ReadOnly _pdefsToRemove As IEnumerable(Of PropDef)
        Private ReadOnly _pInsts As IEnumerable(Of PropInst)

        Private Property _propertyInstances As IEnumerable(Of PropInst) = Nothing
        Public ReadOnly Property PropertyInstances As IEnumerable(Of PropInst)
            Get
                ' An empty result is not Nothing, so it stays cached too.
                If _propertyInstances Is Nothing Then
                    If Me._pInsts IsNot Nothing Then
                        ' Keeps only this entity's instances, so one batch fetched for many
                        ' entities can be shared between objects.
                        _propertyInstances = Me._pInsts.Where(Function(pi) pi.EntityId = Entity.EntityIterationId).ToArray()

                    Else
                        ' Without a supplied batch, makes a single server call for this entity's
                        ' iteration.
                        _propertyInstances = VaultService.Connection.
                            WebServiceManager.
                            PropertyService.
                            GetPropertiesByEntityIds(Entity.EntityClass.ServerId, New Long() {Entity.EntityIterationId})
                    End If
                End If
                Return _propertyInstances
            End Get
        End Property

        Private _propertyDefintions As IEnumerable(Of PropDef) = Nothing
        Public ReadOnly Property PropertyDefintions As IEnumerable(Of PropDef)
            Get
                If _propertyDefintions Is Nothing Then
                    Dim propInsts As IEnumerable(Of PropInst)
                    ' When PropertyInstances is empty, the server is asked again for this entity.
                    If (PropertyInstances.Any()) Then
                        propInsts = PropertyInstances.Where(Function(pi) pi.EntityId = Entity.EntityIterationId).ToArray()
                    Else
                        propInsts = VaultService.Connection.
                            WebServiceManager.
                            PropertyService.
                            GetPropertiesByEntityIds(Entity.EntityClass.ServerId, New Long() {Entity.EntityIterationId})
                    End If
                    ' Maps each instance to its definition from the list VaultService indexes by
                    ' the entity class server id. Order follows the instances, and First throws if
                    ' a PropDefId is not found.
                    _propertyDefintions = propInsts.Select(Function(prop) VaultService(Entity.EntityClass.ServerId).First(Function(pd) pd.Id = prop.PropDefId)).ToArray()
                End If
                Return _propertyDefintions
            End Get
        End Property

        Private Property _propertyDefintionsToAdd As IEnumerable(Of PropDef) = Nothing
        Public ReadOnly Property PropertyDefintionsToAdd As IEnumerable(Of PropDef)
            Get
                If _propertyDefintionsToAdd Is Nothing Then
                    ' Keeps definitions with no instance on this entity, e.g. add {A,B} with an
                    ' instance for A gives {B}.
                    _propertyDefintionsToAdd = _pdefsToAdd.Where(Function(addPropDefId) Me.PropertyInstances.Any(Function(pi) addPropDefId.Id = pi.PropDefId AndAlso pi.EntityId = Me.Entity.EntityIterationId) = False).ToArray()
                End If
                Return _propertyDefintionsToAdd
            End Get
        End Property

        Private Property _propertyDefintionsToRemove As IEnumerable(Of PropDef) = Nothing
        Public ReadOnly Property PropertyDefintionsToRemove As IEnumerable(Of PropDef)
            Get
                If _propertyDefintionsToRemove Is Nothing Then
                    ' Keeps removal definitions the entity already has, by Id, e.g. remove {A,C}
                    ' on an entity with A and B gives {A}.
                    _propertyDefintionsToRemove = _pdefsToRemove.Where(Function(removePropDefId) PropertyDefintions.Any(Function(pi) removePropDefId.Id = pi.Id)).ToArray()
                End If
                Return _propertyDefintionsToRemove
            End Get
        End Property

    End Class
End Namespace
