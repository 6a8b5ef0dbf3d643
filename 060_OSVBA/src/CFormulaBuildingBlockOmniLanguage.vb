Imports System.Reflection

''' <summary>
''' The script language's own words as building blocks of the IDE: the script directives and the signal words
''' a system or stop sets, under the category "OmniLanguage".
''' </summary>
Public Class CFormulaBuildingBlockOmniLanguage
    Private Const CATEGORY As String = "OmniLanguage"

    Private Shared ReadOnly masWords() As String = {"#Indicator", "#System", "#Stop", "#Param", "#Description", "#ShortName",
                                                    "Signal", "LongSignal", "ShortSignal", "ExitSignal", "Bar", "NumRec", "Return"}

    ''' <summary>Adds the words to the control's blocks and shows its category again.</summary>
    Public Shared Sub AddOmniLanguage(ByVal ctlBlocks As ctlFormulaBuildingBlocks)
        For Each sWord As String In masWords
            Dim oBlock As New CFormulaBuildingBlock(CATEGORY, sWord, sWord, sWord, sWord, Editor.CProperty.enuLongsShorts.Both, "", "", True, "", MemberTypes.Custom)
            ctlBlocks.BuildingBlocksMgr.AddBuildingBlock(oBlock)
        Next
        ctlBlocks.LoadControl(ctlBlocks.Category)
    End Sub
End Class
