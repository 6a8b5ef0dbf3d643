' Stand-in for CrystalDecisions.Windows.Forms.CrystalReportViewer: shows the report it is given as text
' (its parameter values and bound tables), there being no renderer for report layouts here.
Imports CrystalDecisions.CrystalReports.Engine

Namespace Windows.Forms

    Public Class CrystalReportViewer
        Inherits Global.System.Windows.Forms.UserControl

        Private ReadOnly moText As New Global.System.Windows.Forms.TextBox
        Private moSource As Object

        Public Sub New()
            moText.Multiline = True
            moText.ReadOnly = True
            moText.ScrollBars = Global.System.Windows.Forms.ScrollBars.Both
            moText.WordWrap = False
            moText.Dock = Global.System.Windows.Forms.DockStyle.Fill
            Controls.Add(moText)
        End Sub

        Public Property ReportSource() As Object
            Get
                Return moSource
            End Get
            Set(ByVal value As Object)
                moSource = value
                If TypeOf value Is ReportDocument Then
                    moText.Text = DirectCast(value, ReportDocument).ToText().Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf)
                Else
                    moText.Text = String.Empty
                End If
            End Set
        End Property

        ''' <summary>The text shown.</summary>
        Public ReadOnly Property ReportText() As String
            Get
                Return moText.Text
            End Get
        End Property

        ''' <summary>
        ''' These are only stored and change nothing that is shown, whereas the real viewer uses
        ''' them for its view, group tree, toolbar buttons, drill-down and record selection.
        ''' </summary>
        Public Property ActiveViewIndex() As Integer
        Public Property DisplayGroupTree() As Boolean
        Public Property DisplayBackgroundEdge() As Boolean
        Public Property SelectionFormula() As String
        Public Property ViewTimeSelectionFormula() As String
        Public Property ShowGroupTreeButton() As Boolean
        Public Property ShowRefreshButton() As Boolean
        Public Property EnableDrillDown() As Boolean
    End Class

End Namespace
