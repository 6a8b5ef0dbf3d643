Imports OSUtility.modStringAPI
Imports C1.Win.C1TrueDBGrid
Imports OSINDICATORSLib.AFL
Imports OSUtility

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase


#Region "Event Handlers"

#End Region
#Region "Private Variables"

#End Region

End Class
