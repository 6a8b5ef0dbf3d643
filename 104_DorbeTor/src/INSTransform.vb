''' <summary>
''' Receives four scaling multipliers, for height, radius, roof colour and body colour, in one call.
''' </summary>
<Runtime.InteropServices.Guid("B5EFFCBB-9480-4094-9D84-A2DE2F1AAF7A")> _
Public Interface INSTransform

    Sub MultiplierChanged(ByVal fHeightMultiplier As Single, ByVal fRadiusMultiplier As Single, ByVal fRoofColorMultiplier As Single, ByVal fBodyColorMultiplier As Single)

End Interface
