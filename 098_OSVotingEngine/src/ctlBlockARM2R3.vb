' Holds three tabbed lists of ARM2 networks, one each for stocks, futures and funds. Initialize
' must run first. It restores the last selected tab from an ini store keyed by path and ID, keeps
' both for Terminate, and fills each list according to the user's authorization. Terminate writes
' the current tab index back so the next Initialize reopens that tab.
Option Strict On
Option Explicit On

Imports EldeLin.modLocalize

Friend Class ctlBlockARM2R3
    Inherits EldeLin.ctlBase

    Private msPath As String
    Private msUniqueID As String

    Protected Overrides Sub TranslateForm()
        lblStocks.Text = TL("Available Networks")
        lblFunds.Text = TL("Available Networks")
        lblFutures.Text = TL("Available Networks")

        tabStocks.Text = TL("Stocks")
        TabFutures.Text = TL("Futures")
        TabFunds.Text = TL("Funds")

        ToolTip1.SetToolTip(lstNetworksStocks, TL("List of available stocks networks."))
        ToolTip1.SetToolTip(lstNetworksFutures, TL("List of available futures networks."))
        ToolTip1.SetToolTip(lstNetworksFunds, TL("List of available funds networks."))
    End Sub

    Friend Sub Terminate()
        ' Len of an unset string is 0, so nothing is saved if this runs before Initialize, or
        ' after Initialize with an empty path or ID.
        If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
            With New OSUtility.CIni(msPath, msUniqueID)
                .SaveData("General", "LastARM2TabDisplayed", tabSymbolType.SelectedIndex)
                .Dispose()
            End With
        End If
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal colStocks As ArrayList, ByVal colFutures As ArrayList, ByVal colFunds As ArrayList)
        Dim oIni As New OSUtility.CIni(sPath, sUniqueID)

        msPath = sPath
        msUniqueID = sUniqueID

        ' get the last tab displayed.
        tabSymbolType.SelectedIndex = oIni.LoadData("General", "LastARM2TabDisplayed", 0)
        oIni.Dispose()

        ' Each category follows the same pattern: clear the list, then do one of three things. If
        ' authorized, it shows the networks, or a "No networks found!" line when the collection is
        ' empty. If not authorized, it disables the tab and adds a not-authorized line. The
        ' collection is read only when authorized.
        lstNetworksStocks.Items.Clear()
        If goSecurity.AuthorizedARM2Stocks Then
            If colStocks.Count = 0 Then
                lstNetworksStocks.Items.Add(TL("No networks found!"))
            Else
                lstNetworksStocks.Items.AddRange(colStocks.ToArray)
            End If
        Else
            tabStocks.Enabled = False
            lstNetworksStocks.Items.Add(TL("Not authorized for Stocks!"))
        End If

        lstNetworksFutures.Items.Clear()
        If goSecurity.AuthorizedARM2Futures Then
            If colFutures.Count = 0 Then
                lstNetworksFutures.Items.Add(TL("No networks found!"))
            Else
                lstNetworksFutures.Items.AddRange(colFutures.ToArray)
            End If
        Else
            TabFutures.Enabled = False
            lstNetworksFutures.Items.Add(TL("Not authorized for Futures!"))
        End If

        lstNetworksFunds.Items.Clear()
        If goSecurity.AuthorizedARM2Funds Then
            If colFunds.Count = 0 Then
                lstNetworksFunds.Items.Add(TL("No networks found!"))
            Else
                lstNetworksFunds.Items.AddRange(colFunds.ToArray)
            End If
        Else
            TabFunds.Enabled = False
            lstNetworksFunds.Items.Add(TL("Not authorized for Funds!"))
        End If
    End Sub

    Friend Sub GetValues()
    End Sub

    Friend Function ValidateInput() As Boolean
        Return True
    End Function
End Class
